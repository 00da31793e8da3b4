Imports priroRoArrangementTool
Imports priroRoArrangementTool.BelvoRo.VB

''' <summary>
''' Program 002 on priroRoArrangement.ini files: open, edit the settings tree, save.
''' </summary>
Public Class ToolIniTests

    ''' <summary>
    ''' Settings top folder that OpenIni creates. IniPath and the saved-file checks build on it, so
    ''' each test that reads it must call OpenIni first.
    ''' </summary>
    Private mTop As String

    ''' <summary>
    ''' Starts the tool on a settings folder holding sub\priroRoArrangement.ini and opens that file.
    ''' </summary>
    Private Function OpenIni() As FormMain
        ' The folder exists and is configured before Show, so the folder tree that the form shows
        ' already holds mTop's nodes for TreeNodeAt to find.
        mTop = NestedSettings()
        Dim vForm As FormMain = StartTool()
        Configure(mTop)
        vForm.Show()
        ' Selecting the ini file's node is what opens the file. The tests then check panelIniFile
        ' and the settings trees.
        vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, mTop, "sub", "priroRoArrangement.ini")
        Return vForm
    End Function

    Private ReadOnly Property IniPath As String
        Get
            ' This is the fixed place of the file under mTop. Section reads it back from disk to
            ' see what the form actually wrote.
            Return Path.Combine(mTop, "sub", "priroRoArrangement.ini")
        End Get
    End Property

    ''' <summary>
    ''' Reads one named section of a file on disk into a new DataClass through DataSaveLoadClass.
    ''' The check then sees only saved data, not the form's sets in memory.
    ''' </summary>
    Public Shared Function Section(vPath As String, vName As String) As DataClass
        Dim vData As New DataClass
        Call New DataSaveLoadClass().Load(vData, vPath, vName)
        Return vData
    End Function

    Private Shared Sub Rename(form As FormMain, vNode As TreeNode, vLabel As String)
        ' Calls the settings tree's protected OnAfterLabelEdit through reflection with the new
        ' label, the path a finished user edit takes. The handler's checks, such as CancelEdit on
        ' a clash, run the same way.
        Call New MethodInfoCaller(form.tvSettingList, "OnAfterLabelEdit").Invoke(New NodeLabelEditEventArgs(vNode, vLabel))
    End Sub

    <Fact>
    Public Sub OpeningAnIniShowsItsSettingsTree()
        Using vForm As FormMain = OpenIni()
            Assert.True(vForm.panelIniFile.Visible)
            ' The root node comes first. Its children are the batches in the file's ProcSet order,
            ' Setting1 then Setting2.
            Assert.Equal("設定一覧", vForm.tvSettingList.Nodes(0).Text)
            Assert.Equal({"請求書仕分け", "夜間バックアップ"}, Texts(vForm.tvSettingList.Nodes(0).Nodes))
            ' A batch's image follows its schedule switch: the MonitorOn step below sets
            ' chkProcScheduleSw to "1" together with the BatchOn16 image.
            Assert.Equal({"BatchOn16", "BatchOff16"}, vForm.tvSettingList.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.ImageKey).ToArray())
            ' Child image keys follow each process's ProcType. Move1 is MOVE and Ocr1 is OCR, as
            ' the later DetailSet checks show.
            Assert.Equal({"FileMove16", "Ocr16"}, SettingNodeAt(vForm, "請求書仕分け").Nodes.Cast(Of TreeNode).Select(Function(n) n.ImageKey).ToArray())
            Assert.Equal("設定一覧", vForm.tabArrangementInfo.TabPages.Cast(Of TabPage).Last().Text)
            ' Opening creates priroRoArrTool.db beside the ini file. The next test holds that same
            ' file to block opening.
            Assert.True(File.Exists(Path.Combine(mTop, "sub", "priroRoArrTool.db")))
        End Using
    End Sub

    <Fact>
    Public Sub OpeningAnIniIsRefusedWhileItsLocalSettingIsHeld()
        Dim vTop As String = NestedSettings()
        ' A second TreeDBClass on the db file the form will use has an open transaction, so the
        ' form cannot take the file when it opens the ini.
        Dim vHolder As New TreeDBClass(Path.Combine(vTop, "sub", "priroRoArrTool.db"), 100)
        vHolder.BeginTransaction()
        Using vForm As FormMain = StartTool()
            Configure(vTop)
            vForm.Show()
            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, vTop, "sub", "priroRoArrangement.ini")
            ' The refusal is reported in the log list only, and the settings panel stays hidden.
            Assert.Contains("他のユーザーがアクセス中です。", LogTexts(vForm))
            Assert.False(vForm.panelIniFile.Visible)
        End Using
        ' The holder is released only after the form has been disposed.
        vHolder.Disconnect()
    End Sub

    <Fact>
    Public Sub SettingsMenuChangesTheThreeSetsInStep()
        Using vForm As FormMain = OpenIni()
            ' Each menu action must keep all three sets in step: ProcSet holds key order,
            ' ProcPropertySet holds node data under paths such as \Setting1\Move1\, and DetailSet
            ' holds control values under the same paths.
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "夜間バックアップ"), "MonitorOn")
            Assert.Equal("1", vForm.mArrangementSettingDetailSet.Thread("\Setting2\").Thread("chkProcScheduleSw").DataValue("Value"))
            Assert.Equal("BatchOn16", SettingNodeAt(vForm, "夜間バックアップ").ImageKey)

            ' DownProc swaps Move1 and Ocr1 in ProcSet and also moves Move1's DetailSet entry
            ' below Ocr1's, which the Number positions compare.
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "請求書仕分け", "Move1"), "DownProc")
            Assert.Equal({"Ocr1", "Move1"}, vForm.mArrangementSettingProcSet.Thread("Setting1").Key.ToArray())
            Assert.True(vForm.mArrangementSettingDetailSet.Number("\Setting1\Ocr1\") < vForm.mArrangementSettingDetailSet.Number("\Setting1\Move1\"))

            ClickSettingMenu(vForm, SettingNodeAt(vForm, "夜間バックアップ"), "UpBatch")
            Assert.Equal({"Setting2", "Setting1"}, vForm.mArrangementSettingProcSet.Key.ToArray())
            ' ProcPropertySet keys are whole paths, so UpBatch moves a batch together with its
            ' children. Setting2 and Command1 now come before Setting1, Ocr1 and Move1, in the
            ' order set above.
            Assert.Equal({"\Setting2\", "\Setting2\Command1\", "\Setting1\", "\Setting1\Ocr1\", "\Setting1\Move1\"}, vForm.mArrangementSettingProcPropertySet.Key.ToArray())

            Dim vRenamed As TreeNode = SettingNodeAt(vForm, "請求書仕分け", "Move1")
            ' Renaming a process changes its key in ProcSet and carries its ProcPropertySet Text
            ' and its DetailSet data, such as ProcType MOVE, over to the new path.
            Rename(vForm, vRenamed, "Move9")
            Assert.Equal({"Ocr1", "Move9"}, vForm.mArrangementSettingProcSet.Thread("Setting1").Key.ToArray())
            Assert.Equal("Move9", vForm.mArrangementSettingProcPropertySet.Thread("\Setting1\Move9\").DataValue("Text"))
            Assert.Equal("MOVE", vForm.mArrangementSettingDetailSet.Thread("\Setting1\Move9\").DataValue("ProcType"))
            ' The renamed node acts on its new key at once.
            ClickSettingMenu(vForm, vRenamed, "DeleteProc")
            Assert.Equal({"Ocr1"}, vForm.mArrangementSettingProcSet.Thread("Setting1").Key.ToArray())
            Assert.False(vForm.mArrangementSettingDetailSet.Exists("\Setting1\Move9\"))
            ' A batch label that is already used by another batch must be refused with CancelEdit.
            ' Unlike Rename, this case puts the tree into label-edit mode before calling the
            ' handler.
            Dim vTaken As New NodeLabelEditEventArgs(SettingNodeAt(vForm, "請求書仕分け"), "夜間バックアップ")
            vForm.tvSettingList.LabelEdit = True
            vTaken.Node.BeginEdit()
            Call New MethodInfoCaller(vForm.tvSettingList, "OnAfterLabelEdit").Invoke(vTaken)
            Assert.True(vTaken.CancelEdit)

            ClickSettingMenu(vForm, SettingNodeAt(vForm, "請求書仕分け", "Ocr1"), "CopyProc")
            ' Setting2 has no Ocr1, so the pasted process keeps its key. It is placed after
            ' Command1 and brings its DetailSet data with it.
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "夜間バックアップ"), "PasteProcInner")
            Assert.Equal({"Command1", "Ocr1"}, vForm.mArrangementSettingProcSet.Thread("Setting2").Key.ToArray())
            Assert.Equal("OCR", vForm.mArrangementSettingDetailSet.Thread("\Setting2\Ocr1\").DataValue("ProcType"))

            ClickSettingMenu(vForm, SettingNodeAt(vForm, "請求書仕分け"), "CopyBatch")
            ' A batch pasted after Setting1 gets the next free key, Setting3, and its Text gets a
            ' 1 suffix so it differs from the source. The tree shows the new ProcSet order.
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "請求書仕分け"), "PasteBatchAfter")
            Assert.Equal({"Setting2", "Setting1", "Setting3"}, vForm.mArrangementSettingProcSet.Key.ToArray())
            Assert.Equal("請求書仕分け1", vForm.mArrangementSettingProcPropertySet.Thread("\Setting3\").DataValue("Text"))
            Assert.Equal({"夜間バックアップ", "請求書仕分け", "請求書仕分け1"}, Texts(vForm.tvSettingList.Nodes(0).Nodes))

            ClickSettingMenu(vForm, SettingNodeAt(vForm, "夜間バックアップ", "Command1"), "DeleteProc")
            Assert.False(vForm.mArrangementSettingProcSet.Thread("Setting2").Exists("Command1"))
            Assert.False(vForm.mArrangementSettingDetailSet.Exists("\Setting2\Command1\"))
            ' DeleteBatch must remove every ProcPropertySet path under the batch, not only the
            ' batch's own key.
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "請求書仕分け1"), "DeleteBatch")
            Assert.False(vForm.mArrangementSettingProcPropertySet.Key.Any(Function(k) k.StartsWith("\Setting3\")))
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesTheFourSectionsOnceAllowed()
        Using vForm As FormMain = OpenIni()
            ' Saving is disabled until chkSaveLock is checked.
            Assert.False(vForm.btnSaveIniFile.Enabled)
            vForm.chkSaveLock.Checked = True
            Assert.True(vForm.btnSaveIniFile.Enabled)
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "夜間バックアップ"), "MonitorOn")
            Rename(vForm, SettingNodeAt(vForm, "請求書仕分け"), "請求書")
            vForm.btnSaveIniFile.PerformClick()
            ' Each check reads a section from disk with Section, so it covers both the edits and
            ' the write.
            Assert.Equal("1", Section(IniPath, "DetailSet").Thread("\Setting2\").Thread("chkProcScheduleSw").DataValue("Value"))
            Assert.Equal("請求書", Section(IniPath, "ProcPropertySet").Thread("\Setting1\").DataValue("Text"))
            ' A multi-line BasicSet value, with its CRLF, that the form did not edit must come
            ' back unchanged after the save.
            Assert.Equal("営業部" & vbCrLf & "山田太郎", Section(IniPath, "BasicSet").Thread("グローバルデータ").DataValue("署名"))
            ' ProcSet keeps the order from the file because this test reorders nothing.
            Assert.Equal({"Setting1", "Setting2"}, Section(IniPath, "ProcSet").Key.ToArray())
            ' The log message carries the full path of the saved file.
            Assert.Contains("設定ファイルを保存しました。(" & mTop & "\sub\priroRoArrangement.ini)", LogTexts(vForm))
        End Using
    End Sub

    <Fact>
    Public Sub LeavingAnEditedFileAsksToSaveAndAnUneditedOneDoesNot()
        Using vForm As FormMain = OpenIni()
            Dim vFolder As TreeNode = TreeNodeAt(vForm, mTop, "sub")
            Dim vIni As TreeNode = TreeNodeAt(vForm, mTop, "sub", "priroRoArrangement.ini")
            ' Only the selection changes here and nothing is edited, so leaving the file must not
            ' raise a prompt.
            vForm.tvSettingList.SelectedNode = SettingNodeAt(vForm, "請求書仕分け", "Ocr1")
            vForm.tvIniFileList.SelectedNode = vFolder
            Assert.Null(MessageBoxEx.LastMessage)

            vForm.tvIniFileList.SelectedNode = vIni
            ' Coming back to the file restores the setting node that was selected before leaving
            ' it.
            Assert.Same(SettingNodeAt(vForm, "請求書仕分け", "Ocr1"), vForm.tvSettingList.SelectedNode)
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "夜間バックアップ"), "MonitorOn")
            ' The answer is queued before the selection change that raises the save prompt.
            MessageBoxEx.Answers.Enqueue(DialogResult.No)
            vForm.tvIniFileList.SelectedNode = vFolder
            Assert.Equal("設定ファイルに変更内容を保存しますか？", MessageBoxEx.LastMessage)
            ' Answering No discards the edit, so the file on disk keeps "0".
            Assert.Equal("0", Section(IniPath, "DetailSet").Thread("\Setting2\").Thread("chkProcScheduleSw").DataValue("Value"))

            vForm.tvIniFileList.SelectedNode = vIni
            ClickSettingMenu(vForm, SettingNodeAt(vForm, "夜間バックアップ"), "MonitorOn")
            MessageBoxEx.Answers.Enqueue(DialogResult.Yes)
            vForm.tvIniFileList.SelectedNode = vFolder
            ' Answering Yes writes the edit before the folder is shown, so the disk now holds "1".
            Assert.Equal("1", Section(IniPath, "DetailSet").Thread("\Setting2\").Thread("chkProcScheduleSw").DataValue("Value"))
        End Using
    End Sub

    <Fact>
    Public Sub AFileChangedOutsideIsOfferedForReloadOnActivation()
        Using vForm As FormMain = OpenIni()
            ' OnActivated is called through reflection, as if the window had regained focus.
            Dim vActivate As New MethodInfoCaller(vForm, "OnActivated")
            File.WriteAllText(IniPath, File.ReadAllText(IniPath).Replace("夜間バックアップ", "夜間"))
            ' The new write time is pushed a minute ahead so that it surely differs from the time
            ' the form recorded when it opened the file.
            File.SetLastWriteTime(IniPath, Now.AddMinutes(1))
            MessageBoxEx.Answers.Enqueue(DialogResult.Yes)
            vActivate.Invoke(EventArgs.Empty)
            Assert.Equal("設定ファイルが更新されています。再読み込みしますか？", MessageBoxEx.LastMessage)
            ' Yes reloads the file, so the renamed batch shows at once.
            Assert.Equal({"請求書仕分け", "夜間"}, Texts(vForm.tvSettingList.Nodes(0).Nodes))

            File.SetLastWriteTime(IniPath, Now.AddMinutes(2))
            MessageBoxEx.Answers.Enqueue(DialogResult.No)
            ' Answering No for a newer write time must not lead to a second prompt on the next
            ' activation while the file stays the same.
            vActivate.Invoke(EventArgs.Empty)
            MessageBoxEx.LastMessage = Nothing
            vActivate.Invoke(EventArgs.Empty)
            Assert.Null(MessageBoxEx.LastMessage)
        End Using
    End Sub
End Class
