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

    ''' <summary>
    ''' Enters vFolders (one a line) and the backup folders in the tool settings, as FormConfig does.
    ''' </summary>
    Public Sub Configure(vFolders As String, Optional vBackup As String = "")
        With ModuleMain.gConfig.CreateThread("Setting")
            .CreateThread("txtIniFileFolder").AddData(vFolders, "Text")
            .CreateThread("txtBackupFolder").AddData(vBackup, "Text")
            .CreateThread("txtBackupFolderV2").AddData(vBackup, "Text")
        End With
    End Sub

    ''' <summary>
    ''' A folder holding sub\priroRoArrangement.ini and sub\deeper\priroRoArrangement2.db (the example's).
    ''' </summary>
    Public Function NestedSettings() As String
        Dim vTop As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(vTop, "sub", "deeper"))
        File.Copy(Path.Combine(ExampleFolder(), "priroRoArrangement.ini"), Path.Combine(vTop, "sub", "priroRoArrangement.ini"))
        RunSql(Path.Combine(vTop, "sub", "deeper", "priroRoArrangement2.db"), Path.Combine(ExampleFolder(), "priroRoArrangement2.sql"))
        Return vTop
    End Function

    ''' <summary>
    ''' The node at the path of texts vTexts below vNodes.
    ''' </summary>
    Public Function NodeAt(vNodes As TreeNodeCollection, ParamArray vTexts() As String) As TreeNode
        Dim vNode As TreeNode = Nothing
        For Each vText As String In vTexts
            vNode = vNodes.Cast(Of TreeNode).First(Function(n) n.Text = vText)
            vNodes = vNode.Nodes
        Next
        Return vNode
    End Function

    Public Function TreeNodeAt(form As FormMain, ParamArray vTexts() As String) As TreeNode
        Return NodeAt(form.tvIniFileList.Nodes, vTexts)
    End Function

    ''' <summary>
    ''' Makes the current user's priroRoArrangement2.db (the example's) and returns its path.
    ''' </summary>
    Public Function UsersDb() As String
        Dim vPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BelvoRo", "priroRoArrangement2", "priroRoArrangement2.db")
        Directory.CreateDirectory(Path.GetDirectoryName(vPath))
        RunSql(vPath, Path.Combine(ExampleFolder(), "priroRoArrangement2.sql"))
        Return vPath
    End Function

    ''' <summary>
    ''' Selects vNode and clicks the item tagged vTag of the menu the tree then has.
    ''' </summary>
    Public Sub ClickMenu(form As FormMain, vNode As TreeNode, vTag As String)
        form.tvIniFileList.SelectedNode = vNode
        form.tvIniFileList.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(i) CStr(i.Tag) = vTag).PerformClick()
    End Sub

    ''' <summary>
    ''' Selects vNode of the settings tree and clicks the item tagged vTag of its menu.
    ''' </summary>
    Public Sub ClickSettingMenu(form As FormMain, vNode As TreeNode, vTag As String)
        form.tvSettingList.SelectedNode = vNode
        form.tvSettingList.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(i) CStr(i.Tag) = vTag).PerformClick()
    End Sub

    ''' <summary>
    ''' The node of the settings tree at the path of texts below 設定一覧.
    ''' </summary>
    Public Function SettingNodeAt(form As FormMain, ParamArray vTexts() As String) As TreeNode
        Return If(vTexts.Length = 0, form.tvSettingList.Nodes(0), NodeAt(form.tvSettingList.Nodes(0).Nodes, vTexts))
    End Function

    Public Function Texts(vNodes As TreeNodeCollection) As String()
        Return vNodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    Public Function LogTexts(form As FormMain) As String()
        Return form.livLogList.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text).ToArray()
    End Function

    Public Function ToolDataFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BelvoRo", "priroRoArrangementTool")
    End Function

    ''' <summary>
    ''' Runs vAction and says whether it opened a modal dialog, such as the MsgBox of
    ''' ModuleMain.ErrorMessage, which is closed again so that the test goes on.
    ''' </summary>
    Public Function OpensADialog(vAction As Action) As Boolean
        Dim vOpened As Boolean = False
        Using vTimer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler vTimer.Tick, Sub()
                                        For Each vDialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
                                            vOpened = True
                                            vDialog.Close()
                                        Next
                                    End Sub
            vTimer.Start()
            vAction()
        End Using
        Return vOpened
    End Function

    ''' <summary>
    ''' The form's message control, as FormMain_Load registered it.
    ''' </summary>
    Public Function Messages(form As FormMain) As priroRoArrangementTool.BelvoRo.VB.MessageControlClass
        Return CType(GetType(FormMain).GetProperty("mMsg", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form), priroRoArrangementTool.BelvoRo.VB.MessageControlClass)
    End Function
End Module
