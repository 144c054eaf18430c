' Loads an IPC-2581 file into a PCB Investigator window and writes each ODB layer of the window's
' current step out as a Gerber file. Button1 must run first: it initializes automation, creates
' the window kept in mainWindowPCBI and prompts for the input file, passing tempDir to the filter.
' Button2 then converts into globalOutputDirectory and does nothing while no window exists.
Imports PCBI.Automation, PCBI_IPC2581

Public Class Form1
    Dim globalOutputDirectory As String = "C:\Tests\GerberFiles\"
    Dim tempDir As String = "C:\Tests\converterTemp\"

    'create  PCB Investigator Windows
    Dim mainWindowPCBI As IPCBIWindow

    Private Sub button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles button1.Click
        'you have to INIT each time
        IAutomation.IAutomationInit()

        'Create the Windows, if want to change the Startup-Layout, then set parameter2 = False and create the layout otherwise this can crash!!
        mainWindowPCBI = IAutomation.CreateNewPCBIWindow(True, False)

        LoadIPC2581Files(mainWindowPCBI)
    End Sub

    Private Sub button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles button2.Click
        'do the conversion
        If mainWindowPCBI IsNot Nothing Then
            ' The empty job path is only used when the window reports no loaded job, so conversion
            ' normally relies on the job loaded by button1.
            ClassConverter.ConvertODBToGerber("", globalOutputDirectory, mainWindowPCBI)
        End If
    End Sub

    Public Sub LoadIPC2581Files(ByVal window As IPCBIWindow)
        Dim filterIPC = New IFilterIPC2581(window)

        Using LoadDialog = New OpenFileDialog

            LoadDialog.Filter = "IPC2581 files (*.cvg)|*.cvg|All files (*.*)|*.*"
            LoadDialog.Title = "Select an IPC2581 File to convert it in gerber274x"

            'open File -Toggle Dialog
            If LoadDialog.ShowDialog() = DialogResult.OK Then
                'Call the IPC2581 Filter
                If Not filterIPC.Load(LoadDialog.FileName, tempDir, True) Then
                    ' Cancelling the dialog shows nothing; only a failed filter load shows this
                    ' message.
                    MessageBox.Show("Could not load " + LoadDialog.FileName + " as IPC2581 data.")
                End If
            End If
        End Using
    End Sub

    Public Class ClassConverter
        Public Sub SaveJobAsGerber(ByVal window As IPCBIWindow)
            Using browse As New FolderBrowserDialog
                browse.Description = "Select directroy for layerfiles as gerber274x."
                If browse.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' Passing the window's own job directory means a job that is not yet loaded is
                    ' loaded from where the window keeps it.
                    ConvertODBToGerber(window.GetODBJobDirectory, browse.SelectedPath, window)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Uses the loaded job, or else tries to load JobPath; without a current step nothing is
        ''' written.
        ''' </summary>
        Public Shared Sub ConvertODBToGerber(ByVal JobPath As String, ByVal GerberDirectory As String, ByVal window As IPCBIWindow)
            'take ODB++ data
            If window.JobIsLoaded OrElse window.LoadODBJob(JobPath) Then
                'check if job is correct loaded
                Dim currentStep As IStep = window.GetCurrentStep
                If currentStep IsNot Nothing Then
                    If Not IO.Directory.Exists(GerberDirectory) Then
                        IO.Directory.CreateDirectory(GerberDirectory)
                    End If
                    ' Each layer becomes GerberDirectory\name.ger, so layer "top" with directory
                    ' C:\out gives C:\out\top.ger. Layers that are not IODBLayer are skipped.
                    For Each layerName As String In currentStep.GetAllLayerNames(False)
                        Dim layer As ILayer = currentStep.GetLayer(layerName)
                        If TypeOf layer Is IODBLayer Then
                            CType(layer, IODBLayer).SaveLayerAsGerber(GerberDirectory + "\" + layerName + ".ger", 4, 6, False, False)
                        End If
                    Next
                End If
            End If
        End Sub
    End Class
End Class
