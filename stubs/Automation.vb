' Stand-in for the PCB viewer host's automation API, which can't be had here: no viewer, no UI.
' A window's job is an ODB++ job folder; only steps/<step>/layers/<layer>/features is read.
Namespace PCBI.Automation

    Public Class IAutomation
        Public Shared Sub IAutomationInit()
            ' The stand-in has no host to start.
        End Sub

        ''' <summary>
        ''' Both arguments are ignored here, and no window is ever shown or laid out, whereas the
        ''' host creates a visible viewer window when showWindow is true.
        ''' </summary>
        Public Shared Function CreateNewPCBIWindow(ByVal showWindow As Boolean, ByVal createLayout As Boolean) As IPCBIWindow
            Return New IPCBIWindow
        End Function
    End Class

    Public Class IPCBIWindow
        Dim jobDirectory As String

        Public ReadOnly Property JobIsLoaded As Boolean
            Get
                Return jobDirectory IsNot Nothing
            End Get
        End Property

        Public Function LoadODBJob(ByVal JobPath As String) As Boolean
            If JobPath = "" Then Return False
            Dim steps = Path.Combine(JobPath, "steps")
            If Not Directory.Exists(steps) OrElse Directory.GetDirectories(steps).Length = 0 Then Return False
            jobDirectory = JobPath
            Return True
        End Function

        Public Function GetODBJobDirectory() As String
            Return jobDirectory
        End Function

        Public Function GetCurrentStep() As IStep
            If jobDirectory Is Nothing Then Return Nothing
            Return New IStep(SortedFolders(Path.Combine(jobDirectory, "steps")).First())
        End Function

        Friend Shared Function SortedFolders(ByVal parent As String) As String()
            Dim folders = Directory.GetDirectories(parent)
            Array.Sort(folders, StringComparer.Ordinal)
            Return folders
        End Function
    End Class

    Public Class IStep
        Dim layersDirectory As String

        Friend Sub New(ByVal stepDirectory As String)
            layersDirectory = Path.Combine(stepDirectory, "layers")
        End Sub

        ''' <summary>
        ''' onlySelected is ignored here, so every layer folder of the step is listed in ordinal
        ''' name order, whereas in the host passing true limits the list to the layers selected in
        ''' the viewer.
        ''' </summary>
        Public Function GetAllLayerNames(ByVal onlySelected As Boolean) As List(Of String)
            Return IPCBIWindow.SortedFolders(layersDirectory).Select(Function(f) Path.GetFileName(f)).ToList()
        End Function

        Public Function GetLayer(ByVal layerName As String) As ILayer
            Return New IODBLayer(Path.Combine(layersDirectory, layerName, "features"))
        End Function
    End Class

    Public Class ILayer
    End Class

    Public Class IODBLayer
        Inherits ILayer

        Dim featuresFile As String

        Friend Sub New(ByVal featuresFile As String)
            Me.featuresFile = featuresFile
        End Sub

        ''' <summary>
        ''' Writes the layer as Gerber RS-274X; symbol $n becomes aperture D(n + 10), since D0 to D9 are reserved.
        ''' </summary>
        Public Sub SaveLayerAsGerber(ByVal fileName As String, ByVal integerDigits As Integer, ByVal decimalDigits As Integer, ByVal flag1 As Boolean, ByVal flag2 As Boolean)
            Dim format = integerDigits & decimalDigits
            Dim gerber As New List(Of String) From {"%FSLAX" & format & "Y" & format & "*%"}
            Dim scale = 10 ^ decimalDigits
            Dim XY = Function(x As String, y As String) "X" & CLng(Number(x) * scale) & "Y" & CLng(Number(y) * scale)
            For Each line In File.ReadAllLines(featuresFile)
                Dim f = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If line.StartsWith("UNITS=") Then
                    gerber.Add(If(line.Trim() = "UNITS=INCH", "%MOIN*%", "%MOMM*%"))
                    gerber.Add("G01*")
                ElseIf line.StartsWith("$") Then
                    gerber.Add("%ADD" & (CInt(f(0).Substring(1)) + 10) & Aperture(f(1)) & "*%")
                ElseIf line.StartsWith("P ") Then
                    gerber.Add("D" & (CInt(f(3)) + 10) & "*")
                    gerber.Add(XY(f(1), f(2)) & "D03*")
                ElseIf line.StartsWith("L ") Then
                    gerber.Add("D" & (CInt(f(5)) + 10) & "*")
                    gerber.Add(XY(f(1), f(2)) & "D02*")
                    gerber.Add(XY(f(3), f(4)) & "D01*")
                End If
            Next
            gerber.Add("M02*")
            File.WriteAllLines(fileName, gerber)
        End Sub

        Private Shared Function Aperture(ByVal symbol As String) As String
            If symbol.StartsWith("rect") Then
                Dim sides = symbol.Substring(4).Split("x"c)
                Return "R," & Size(sides(0)) & "X" & Size(sides(1))
            ElseIf symbol.StartsWith("s") Then
                Return "R," & Size(symbol.Substring(1)) & "X" & Size(symbol.Substring(1))
            End If
            Return "C," & Size(symbol.Substring(1))
        End Function

        ' Symbol sizes are in microns or mils, a thousandth of the job's unit.
        Private Shared Function Size(ByVal value As String) As String
            Return (Number(value) / 1000).ToString(CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Number(ByVal value As String) As Double
            Return Double.Parse(value, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
