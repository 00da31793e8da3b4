Imports priroRoArrangementTool
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

''' <summary>
''' Starts program 002 as ModuleMain joins it, for a new user of its own (application data in a
''' folder of its own), with message boxes suppressed.
''' </summary>
Public Module ToolFiles

    Public Function StartTool() As FormMain
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
        priroRoArrangementTool.BelvoRo.VB.MessageBoxEx.Suppress = True
        priroRoArrangementTool.BelvoRo.VB.MessageBoxEx.LastMessage = Nothing
        ModuleMain.gIni = New AppIniFileClass
        AppCommonClass.SetIniFile(ModuleMain.gIni, ModuleMain.gConfig, ModuleMain.gConfigInfo)
        ModuleMain.gFormMain = New FormMain
        Return ModuleMain.gFormMain
    End Function

    Public Function ToolDataFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BelvoRo", "priroRoArrangementTool")
    End Function

    ''' <summary>
    ''' The form's message control, as FormMain_Load registered it.
    ''' </summary>
    Public Function Messages(form As FormMain) As priroRoArrangementTool.BelvoRo.VB.MessageControlClass
        Return CType(GetType(FormMain).GetProperty("mMsg", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form), priroRoArrangementTool.BelvoRo.VB.MessageControlClass)
    End Function
End Module
