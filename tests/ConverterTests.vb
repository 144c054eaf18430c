Imports System.IO
Imports PCBI.Automation, PCBI_IPC2581
Imports Xunit

' Form1 names each file GerberDirectory + "\" + layer + ".ger": under Linux a file beside that folder.
Public Class ConverterTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random folder under the temp path, and Dispose deletes it, so no test
    ''' sees files that another test wrote.
    ''' </summary>
    ReadOnly work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    ''' <summary>
    ''' The stub filter unpacks board.cvg from the test output folder as an ODB++ job under
    ''' work\temp. The load is asserted, so a bad board fails here and not inside the converter
    ''' checks.
    ''' </summary>
    Private Function LoadedWindow() As IPCBIWindow
        IAutomation.IAutomationInit()
        Dim window = IAutomation.CreateNewPCBIWindow(True, False)
        Assert.True(New IFilterIPC2581(window).Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "board.cvg"), Path.Combine(work, "temp"), True))
        Return window
    End Function

    <Fact>
    Public Sub ConvertButtonWritesEachLayerAsGerber()
        ' The header %FSLAX46Y46*% shows the converter asks for 4 integer and 6 decimal digits, so
        ' coordinates are scaled by 10^6: 2.5 mm becomes X2500000. Symbol $0 becomes aperture D10.
        Form1.ClassConverter.ConvertODBToGerber("", Path.Combine(work, "out"), LoadedWindow())
        Assert.Equal({"%FSLAX46Y46*%", "%MOMM*%", "G01*", "%ADD10R,2X1*%", "%ADD11C,0.25*%", "D10*", "X2500000Y3000000D03*",
                      "D11*", "X2500000Y3000000D02*", "X10000000Y3000000D01*", "M02*"}, File.ReadAllLines(Path.Combine(work, "out\top.ger")))
        Dim bottom = File.ReadAllLines(Path.Combine(work, "out\bottom.ger"))
        Assert.Contains("%ADD10C,1.2*%", bottom)
        Assert.Contains("X10000000Y3000000D03*", bottom)
        ' The stub repeats the aperture select before every line or pad record, so two D11* lines
        ' mean two records use symbol $1.
        Assert.Equal(2, bottom.Count(Function(line) line = "D11*"))
        Assert.Contains("X0Y-1500000D01*", bottom)
    End Sub

    <Fact>
    Public Sub SavedJobLoadsIntoAnEmptyWindow()
        Dim loaded = LoadedWindow()
        Form1.ClassConverter.ConvertODBToGerber("", Path.Combine(work, "a"), loaded)
        ' The second conversion starts from the job folder the first window loaded, using a new
        ' empty window. Its output must therefore match the first one exactly.
        Form1.ClassConverter.ConvertODBToGerber(loaded.GetODBJobDirectory, Path.Combine(work, "b"), IAutomation.CreateNewPCBIWindow(True, False))
        For Each layer In {"\top.ger", "\bottom.ger"}
            Assert.Equal(File.ReadAllText(Path.Combine(work, "a" & layer)), File.ReadAllText(Path.Combine(work, "b" & layer)))
        Next
    End Sub

    <Fact>
    Public Sub NothingIsWrittenWithoutABoard()
        Directory.CreateDirectory(work)
        File.WriteAllText(Path.Combine(work, "text.cvg"), "no XML")
        File.WriteAllText(Path.Combine(work, "empty.cvg"), "<IPC-2581><Ecad><CadData/></Ecad></IPC-2581>")
        Dim window = IAutomation.CreateNewPCBIWindow(True, False)
        ' text.cvg fails XML parsing, and empty.cvg has no Step. Both return False before anything
        ' is created under temp.
        For Each file In Directory.GetFiles(work)
            Assert.False(New IFilterIPC2581(window).Load(file, Path.Combine(work, "temp"), True))
        Next
        Form1.ClassConverter.ConvertODBToGerber("", Path.Combine(work, "out"), window)
        Form1.ClassConverter.ConvertODBToGerber(work, Path.Combine(work, "out"), window)
        ' Only the two .cvg files may remain. Neither failed load may leave a job folder, and
        ' neither conversion may create out, because the window is empty and work has no steps
        ' folder.
        Assert.Equal(2, Directory.GetFileSystemEntries(work).Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(work) Then Directory.Delete(work, True)
    End Sub
End Class
