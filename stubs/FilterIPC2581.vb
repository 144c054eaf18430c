' Stand-in for the viewer host's IPC-2581 import filter, which can't be had here.
' It writes the board's first step as an ODB++ job folder and loads that into the window.
Imports PCBI.Automation

Namespace PCBI_IPC2581

    Public Class IFilterIPC2581
        Dim window As IPCBIWindow

        Public Sub New(ByVal window As IPCBIWindow)
            Me.window = window
        End Sub

        Public Function Load(ByVal fileName As String, ByVal tempDir As String, ByVal flag As Boolean) As Boolean
            Dim board As XDocument
            Try
                board = XDocument.Load(fileName)
            Catch ex As Xml.XmlException
                Return False
            End Try
            Dim boardStep = Named(board, "CadData").SelectMany(Function(c) c.Elements()).FirstOrDefault(Function(e) e.Name.LocalName = "Step")
            If boardStep Is Nothing Then Return False

            Dim header = Named(board, "CadHeader").FirstOrDefault()
            Dim units = If(header IsNot Nothing AndAlso header.@units = "INCH", "UNITS=INCH", "UNITS=MM")
            Dim shapes As New Dictionary(Of String, String)
            For Each entry In Named(board, "EntryStandard")
                Dim circle = Named(entry, "Circle").FirstOrDefault()
                Dim rect = Named(entry, "RectCenter").FirstOrDefault()
                If circle IsNot Nothing Then
                    shapes(entry.@id) = "r" & Size(circle.@diameter)
                ElseIf rect IsNot Nothing Then
                    shapes(entry.@id) = "rect" & Size(rect.@width) & "x" & Size(rect.@height)
                End If
            Next

            Dim jobPath = Path.Combine(tempDir, Path.GetFileNameWithoutExtension(fileName))
            Dim stepPath = Path.Combine(jobPath, "steps", boardStep.@name.ToLowerInvariant())
            Directory.CreateDirectory(Path.Combine(stepPath, "layers"))
            For Each layer In Named(boardStep, "LayerFeature")
                Dim symbols As New List(Of String)
                Dim records As New List(Of String)
                Dim Symbol = Function(name As String)
                                 If Not symbols.Contains(name) Then symbols.Add(name)
                                 Return symbols.IndexOf(name)
                             End Function
                For Each feature In layer.Descendants()
                    Select Case feature.Name.LocalName
                        Case "Pad"
                            Dim location = Named(feature, "Location").First()
                            Dim shape As String = Nothing
                            If shapes.TryGetValue(Named(feature, "StandardPrimitiveRef").First().@id, shape) Then
                                records.Add("P " & location.@x & " " & location.@y & " " & Symbol(shape) & " P 0 0")
                            End If
                        Case "Line"
                            records.Add("L " & feature.@startX & " " & feature.@startY & " " & feature.@endX & " " & feature.@endY & " " &
                                        Symbol("r" & Size(Named(feature, "LineDesc").First().@lineWidth)) & " P 0")
                        Case "Polyline"
                            Dim width = Symbol("r" & Size(Named(feature, "LineDesc").First().@lineWidth))
                            Dim corners = Named(feature, "PolyBegin").Concat(Named(feature, "PolyStepSegment")).ToList()
                            For i = 1 To corners.Count - 1
                                records.Add("L " & corners(i - 1).@x & " " & corners(i - 1).@y & " " & corners(i).@x & " " & corners(i).@y & " " & width & " P 0")
                            Next
                    End Select
                Next
                Dim layerPath = Path.Combine(stepPath, "layers", layer.@layerRef.ToLowerInvariant())
                Directory.CreateDirectory(layerPath)
                File.WriteAllLines(Path.Combine(layerPath, "features"),
                                   {units}.Concat(symbols.Select(Function(s, n) "$" & n & " " & s)).Concat(records))
            Next
            Return window.LoadODBJob(jobPath)
        End Function

        Private Shared Function Named(ByVal parent As XContainer, ByVal localName As String) As IEnumerable(Of XElement)
            Return parent.Descendants().Where(Function(e) e.Name.LocalName = localName)
        End Function

        ' IPC-2581 sizes in millimetres or inches become microns or mils.
        Private Shared Function Size(ByVal value As String) As String
            Return (IODBLayer.Number(value) * 1000).ToString("0.###", CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
