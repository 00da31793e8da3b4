Imports Ionic.Zip
Imports priroRoArrangementTool
Imports priroRoArrangementTool.BelvoRo.VB

''' <summary>
''' Program 002's folder tree of settings files and what its menus do with the files.
''' </summary>
Public Class ToolTreeTests

    <Fact>
    Public Sub FolderTreeListsNestedSettingsFilesAndKeepsItsExpansion()
        Dim vTop As String = NestedSettings()
        Dim vMissing As String = Path.Combine(NewFolder(), "gone")
        Dim vTyped As String = NewFolder()
        Dim vForm As FormMain = StartTool()
        ' Folders may be split by CRLF or by a bare LF.
        Configure(vTop & vbCrLf & vMissing & vbLf & vTyped)
        vForm.Show()
        ' Two fixed root nodes come first, then one node per configured folder in order, including
        ' a folder that cannot be read.
        Assert.Equal({"priroRoArrangement2", "priroRoArrangement", vTop, vMissing, vTyped}, vForm.tvIniFileList.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        ' A file node's Tag holds its file name.
        Assert.Equal("priroRoArrangement.ini", TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini").Tag)
        Assert.Equal("priroRoArrangement2.db", TreeNodeAt(vForm, vTop, "sub", "deeper", "priroRoArrangement2.db").Tag)
        ' A folder that cannot be read is reported in the log list.
        Assert.Contains("設定ファイルで指定されたフォルダ(" & vMissing & ")が読み込めません。", LogTexts(vForm))

        TreeNodeAt(vForm, vTop, "sub").Expand()
        vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, vTop, "sub", "deeper")
        ' The expanded nodes and the selected node are saved on exit and restored by the next
        ' FormMain.
        vForm.menuExit.PerformClick()
        Using vNext As New FormMain
            vNext.Show()
            Assert.True(TreeNodeAt(vNext, vTop, "sub").IsExpanded)
            Assert.Equal("deeper", vNext.tvIniFileList.SelectedNode.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SelectingNodesShowsFoldersAndOpensFilesOrSaysTheyAreGone()
        Dim vTop As String = NestedSettings()
        Using vForm As FormMain = StartTool()
            Configure(vTop)
            vForm.Show()
            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, vTop, "sub")
            ' Selecting a folder shows its path in the status bar.
            Assert.Equal(vTop & "\sub", vForm.StatusLabel1.Text)
            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini")
            Assert.True(vForm.panelIniFile.Visible)

            ' The folder is selected first so that selecting the file again is a real selection
            ' change, since setting a TreeView's SelectedNode to the node already selected does
            ' not raise AfterSelect.
            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, vTop, "sub")
            File.Delete(Path.Combine(vTop, "sub", "priroRoArrangement.ini"))
            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini")
            ' The file is deleted after the tree was built. The node remains, but opening the file
            ' reports that it is gone and keeps the panel hidden.
            Assert.Equal("ファイルが削除されています。(" & vTop & "\sub\priroRoArrangement.ini)", MessageBoxEx.LastMessage)
            Assert.False(vForm.panelIniFile.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub FileMenuCopiesPastesDumpsAndDeletesSettingsFiles()
        Dim vTop As String = NestedSettings()
        Using vForm As FormMain = StartTool()
            Configure(vTop)
            vForm.Show()
            Dim vIni As String = vTop & "\sub\priroRoArrangement.ini"
            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini"), "CopyIniFile")
            ' CopyIniFile puts the file's path on the clipboard as a file drop list.
            Assert.Equal({vIni}, Clipboard.GetFileDropList().Cast(Of String).ToArray())
            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub", "deeper"), "PasteIniFile")
            ' Pasting on a folder node copies the file there with the same name and content.
            Assert.Equal(File.ReadAllText(vIni), File.ReadAllText(Path.Combine(vTop, "sub", "deeper", "priroRoArrangement.ini")))

            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub", "deeper", "priroRoArrangement2.db"), "DbToText")
            ' DbToText writes a .txt file with the same base name beside the .db.
            Assert.Contains("請求書仕分け", File.ReadAllText(Path.Combine(vTop, "sub", "deeper", "priroRoArrangement2.txt")))

            MessageBoxEx.Answers.Enqueue(DialogResult.Yes)
            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini"), "DeleteIniFile")
            Assert.False(File.Exists(vIni))
            ' Deleting the ini file, once the prompt is answered Yes, also removes the
            ' priroRoArrTool.db next to it and the file's node.
            Assert.False(File.Exists(Path.Combine(vTop, "sub", "priroRoArrTool.db")))
            Assert.DoesNotContain("priroRoArrangement.ini", TreeNodeAt(vForm, vTop, "sub").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        End Using
    End Sub

    <Fact>
    Public Sub FolderMenuCreatesRenamesAndExpandsFolders()
        Dim vTop As String = NestedSettings()
        Using vForm As FormMain = StartTool()
            Configure(vTop)
            vForm.Show()
            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub"), "CreateFolder")
            ' Creating a folder a second time gets a unique name instead of failing.
            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub"), "CreateFolder")
            Assert.True(Directory.Exists(Path.Combine(vTop, "sub", "新しいフォルダ")))
            Assert.True(Directory.Exists(Path.Combine(vTop, "sub", "新しいフォルダ (2)")))

            Dim vRename As MethodInfoCaller = New MethodInfoCaller(vForm.tvIniFileList, "OnAfterLabelEdit")
            vRename.Invoke(New NodeLabelEditEventArgs(TreeNodeAt(vForm, vTop, "sub", "deeper"), "renamed"))
            ' Finishing a label edit on a folder node renames the folder on disk.
            Assert.True(Directory.Exists(Path.Combine(vTop, "sub", "renamed")))
            ' The node's key is the new name, which reloading the folder finds on disk.
            Assert.Equal("renamed", TreeNodeAt(vForm, vTop, "sub", "deeper").Name)
            Dim vEmpty As New NodeLabelEditEventArgs(TreeNodeAt(vForm, vTop, "sub", "新しいフォルダ"), "")
            vRename.Invoke(vEmpty)
            ' An empty label is refused with CancelEdit.
            Assert.True(vEmpty.CancelEdit)

            Dim vSub As TreeNode = TreeNodeAt(vForm, vTop, "sub")
            vSub.Collapse(False)
            ClickMenu(vForm, vSub, "ExpandAllIni")
            ' ExpandAllIni opens the folders below the node that have contents. The empty new
            ' folder does not show as expanded.
            Assert.True(TreeNodeAt(vForm, vTop, "sub", "deeper").IsExpanded)
            Assert.False(TreeNodeAt(vForm, vTop, "sub", "新しいフォルダ").IsExpanded)
            ClickMenu(vForm, vSub, "CollapseAll")
            Assert.False(vSub.IsExpanded)
        End Using
    End Sub

    ''' <summary>
    ''' A click on empty space of a settings or global data tree selects nothing, so the node
    ''' selected before and its menu stay, and no error comes.
    ''' </summary>
    <Fact>
    Public Sub ARightClickOnEmptySpaceKeepsEachTreesSelection()
        Dim vTop As String = NestedSettings()
        Using vForm As FormMain = StartTool()
            Configure(vTop)
            vForm.Show()
            ' The ini file opens in tvSettingList and the .db file opens in tvSettingList2.
            ' tvGlobalData is checked for both.
            For Each vOpen As String() In {({"priroRoArrangement.ini"}), ({"deeper", "priroRoArrangement2.db"})}
                vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, {vTop, "sub"}.Concat(vOpen).ToArray())
                For Each vTree As TreeView In {If(vOpen.Length = 1, vForm.tvSettingList, vForm.tvSettingList2), vForm.tvGlobalData}
                    vTree.SelectedNode = vTree.Nodes(0)
                    Dim vMenu As ContextMenuStrip = vTree.ContextMenuStrip
                    ' The click point is near the bottom of the tree's client area, below its
                    ' nodes.
                    Dim vClick As New MouseEventArgs(MouseButtons.Right, 1, 2, vTree.ClientSize.Height - 2, 0)
                    ' The click goes through the tree's own OnMouseClick, and it must not open any
                    ' dialog.
                    Assert.False(OpensADialog(Sub() Call New MethodInfoCaller(vTree, "OnMouseClick").Invoke(vClick)))
                    Assert.Same(vTree.Nodes(0), vTree.SelectedNode)
                    Assert.Same(vMenu, vTree.ContextMenuStrip)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ApplyingAFileBacksUpAndOverwritesTheUsersFile()
        Dim vTop As String = NestedSettings()
        Dim vBackup As String = NewFolder()
        Using vForm As FormMain = StartTool()
            Configure(vTop, vBackup)
            ' This is the user's own settings file, which the apply action overwrites.
            Dim vUsers As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BelvoRo", "priroRoArrangement", "priroRoArrangement.ini")
            Directory.CreateDirectory(Path.GetDirectoryName(vUsers))
            File.WriteAllText(vUsers, "[BasicSet]" & vbCrLf & "USERS旧")
            vForm.Show()
            ' Applying copies the selected file over the user's file. The old content is zipped
            ' first into the backup folder.
            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini"), "UpdateIniFile")
            Assert.Equal(File.ReadAllText(Path.Combine(vTop, "sub", "priroRoArrangement.ini")), File.ReadAllText(vUsers))
            ' Exactly one backup zip exists, with a name that starts with priroRoArrangement_.
            Dim vZip As String = Directory.GetFiles(vBackup, "priroRoArrangement_*.zip").Single()
            Using vRead As ZipFile = ZipFile.Read(vZip)
                Assert.Equal({"priroRoArrangement.ini"}, vRead.EntryFileNames.ToArray())
                Using vText As New StreamReader(vRead(0).OpenReader())
                    ' The zip's single entry holds the user's file as it was before it was
                    ' overwritten.
                    Assert.Equal("[BasicSet]" & vbCrLf & "USERS旧", vText.ReadToEnd())
                End Using
            End Using

            Directory.Delete(vBackup, True)
            ClickMenu(vForm, TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini"), "UpdateIniFile")
            ' A missing backup folder is only reported in the log list.
            Assert.Contains("バックアップフォルダが見つからないため、バックアップは行いません。", LogTexts(vForm))
        End Using
    End Sub

    <Fact>
    Public Sub FileMenuSaysWhenABackupFolderIsMissing()
        Using vForm As FormMain = StartTool()
            vForm.Show()
            vForm.mnuOpenBackupFolder.PerformClick()
            ' Item 0 is the newest log message, because log messages are added to the top.
            Assert.Equal("バックアップフォルダ(ver.1)が設定されてません。", LogTexts(vForm)(0))
            Configure("", Path.Combine(NewFolder(), "gone"))
            vForm.mnuOpenBackupFolderV2.PerformClick()
            Assert.Equal("バックアップフォルダ(ver.2)が見つかりません。", LogTexts(vForm)(0))
        End Using
    End Sub

    <Fact>
    Public Sub UsersDbIsRefusedWhileAnotherHolderHasTheEditLock()
        Using vForm As FormMain = StartTool()
            UsersDb()
            Configure(NewFolder())
            vForm.Show()
            Dim vAllUsersDb As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "BelvoRo", "priroRoArrangement2", "priroRoArrangement2.db")
            ' The lock file lives in the all-users temp folder that AppCommonClass builds for the
            ' schedule folder of the all-users db.
            Dim vWatching As String = Path.Combine(priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool.AppCommonClass.CreateTempFolderInAllusers(priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool.AppCommonClass.TempFolderName.schedule, vAllUsersDb), "watching.db")
            Using vHolder As New LockDbClass(vWatching)
                Assert.True(vHolder.DoLock())
                ' While another holder has the lock, opening the Users db is refused with a log
                ' message, and the panel stays hidden.
                vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, "priroRoArrangement2", "Users", "priroRoArrangement2.db")
                Assert.StartsWith("priroRoArrangement2が設定を開いているか", LogTexts(vForm)(0))
                Assert.False(vForm.panelIniFile.Visible)
            End Using
        End Using
    End Sub
End Class

''' <summary>
''' Calls a protected method of a control, as the control itself would on user input.
''' </summary>
Public Class MethodInfoCaller
    Private ReadOnly mTarget As Object
    Private ReadOnly mName As String
    Public Sub New(target As Object, name As String)
        mTarget = target
        mName = name
    End Sub
    Public Sub Invoke(args As EventArgs)
        ' Finds the non-public instance method by name on the target's runtime type, including
        ' protected methods it inherits, and calls it with the one argument. An overloaded name
        ' makes GetMethod throw AmbiguousMatchException, and any exception from the method comes
        ' wrapped in a TargetInvocationException.
        mTarget.GetType().GetMethod(mName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(mTarget, {args})
    End Sub
End Class
