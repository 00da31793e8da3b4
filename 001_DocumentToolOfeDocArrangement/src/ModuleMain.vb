Friend Module ModuleMain

    ''' <summary>
    ''' With arguments the report is written from the command line and its exit code returned;
    ''' without, the window opens.
    ''' </summary>
    <STAThread>
    Public Function Main() As Integer
        If My.Application.CommandLineArgs.Count > 0 Then
            Return FormMain.RunCli(My.Application.CommandLineArgs)
        End If
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New FormMain)
        Return 0
    End Function

End Module
