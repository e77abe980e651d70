''' <summary>
''' The host's part: who is signed in, on which computer, in which language, where the resource
''' files are; then the MDI window.
''' </summary>
Module Program

    <STAThread>
    Sub Main(ByVal args() As String)
        clsGlobalVariables.gUserNo = "ADMIN"
        clsGlobalVariables.gUserName = "Administrator"
        clsGlobalVariables.gComputerName = Environment.MachineName
        clsGlobalVariables.gLanguageMode = "en"
        clsGlobalVariables.gAppPath = Application.StartupPath
        clsGlobalVariables.gEnableStyle = Array.IndexOf(args, "/style") >= 0
        Application.Run(New frmExampleMain)
    End Sub

End Module
