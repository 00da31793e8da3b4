Imports System.Collections.ObjectModel
Imports priroRoArrangementTool
Imports priroRoArrangementTool.BelvoRo.VB

''' <summary>
''' Program 002's global data: the list of the open ini or db, and the local copies kept beside it.
''' </summary>
Public Class ToolGlobalDataTests

    ''' <summary>
    ''' Top folder made by Open; Reopen and the report path use it again.
    ''' </summary>
    Private mTop As String

    Private Function Open(ParamArray vPath() As String) As FormMain
        mTop = NestedSettings()
        Dim vForm As FormMain = StartTool()
        Configure(mTop)
        vForm.Show()
        ' The given path is made relative to mTop by putting mTop in front of it.
        vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, {mTop}.Concat(vPath).ToArray())
        ShowGlobalDataTab(vForm)
        Return vForm
    End Function

    ''' <summary>
    ''' Brings the global data tab to the front, as the user does to work on it.
    ''' </summary>
    Private Shared Sub ShowGlobalDataTab(form As FormMain)
        ' The loop climbs from the tree up to its TabPage, so the tab does not have to be known by
        ' name or index.
        Dim vPage As Control = form.tvGlobalData
        While Not TypeOf vPage Is TabPage
            vPage = vPage.Parent
        End While
        form.tabArrangementInfo.SelectedTab = CType(vPage, TabPage)
        ' DoEvents lets the messages queued by the tab change run before the test checks the
        ' lists.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Starts the window again on the ini that Open chose, with the global data tab in front.
    ''' </summary>
    Private Function Reopen() As FormMain
        ' A new FormMain without StartTool keeps the same user and ModuleMain settings, so the
        ' local copies made by the first window can be read back.
        Dim vAgain As New FormMain
        vAgain.Show()
        vAgain.tvIniFileList.SelectedNode = TreeNodeAt(vAgain, mTop, "sub", "priroRoArrangement.ini")
        ShowGlobalDataTab(vAgain)
        Return vAgain
    End Function

    Private Shared Function Rows(form As FormMain) As String()
        ' Each row reads as name|kind|value, where the kind is the single- or multi-line label.
        Return form.livGlobalDataList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text & "|" & i.SubItems(2).Text).ToArray()
    End Function

    Private Shared Function GlobalNode(form As FormMain, ParamArray vTexts() As String) As TreeNode
        Return NodeAt(form.tvGlobalData.Nodes, vTexts)
    End Function

    ''' <summary>
    ''' Right-clicks vNode of the global data tree and clicks the menu item tagged vTag.
    ''' </summary>
    Private Shared Sub TreeMenu(form As FormMain, vNode As TreeNode, vTag As String)
        Dim vAt As Drawing.Rectangle = vNode.Bounds
        ' A right click 2 pixels inside the node's bounds goes through the tree's own click
        ' handling before the menu is used.
        Call New MethodInfoCaller(form.tvGlobalData, "OnMouseClick").Invoke(New MouseEventArgs(MouseButtons.Right, 1, vAt.X + 2, vAt.Y + 2, 0))
        Dim vMenu As ContextMenuStrip = form.tvGlobalData.ContextMenuStrip
        ' The menu that the click showed is closed so that no popup stays open; the item is then
        ' clicked directly.
        vMenu.Close()
        vMenu.Items.OfType(Of ToolStripMenuItem).First(Function(i) CStr(i.Tag) = vTag).PerformClick()
    End Sub

    Private Shared Sub ListMenu(form As FormMain, vIndex As Integer, vTag As String)
        ' The selection is cleared first because the menu acts on whatever rows are selected.
        form.livGlobalDataList.SelectedItems.Clear()
        form.livGlobalDataList.Items(vIndex).Selected = True
        form.livGlobalDataList.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(i) CStr(i.Tag) = vTag).PerformClick()
    End Sub

    Private Shared Sub Add(form As FormMain, vName As String, vText As String, Optional vButton As Button = Nothing)
        form.txtGlobalDataName.Text = vName
        form.txtGlobalDataString.Text = vText
        ' When no button is given, If picks the Add button.
        Call If(vButton, form.btnGlobalDataAdd).PerformClick()
    End Sub

    <Fact>
    Public Sub FileNodeListsTheGlobalDataOfTheIniAndOfTheDb()
        Using vForm As FormMain = Open("sub", "priroRoArrangement.ini")
            Assert.Equal({"priroRoArrangement", "LocalSetting"}, Texts(vForm.tvGlobalData.Nodes))
            Assert.Equal("priroRoArrangement.ini", vForm.tvGlobalData.SelectedNode.Text)
            ' The first row is single-line and the second holds a CRLF, so it is listed as
            ' multi-line.
            Assert.Equal({"会社名|1行|株式会社サンプル", "署名|複数行|営業部" & vbCrLf & "山田太郎"}, Rows(vForm))
            vForm.livGlobalDataList.Items(1).Selected = True
            Assert.Equal("署名", vForm.txtGlobalDataName.Text)
            Assert.True(vForm.chkGlobalDataMultiLine.Checked)
            ' Selecting a multi-line row ticks the multi-line box and makes the text box
            ' multi-line as well.
            Assert.True(vForm.txtGlobalDataString.Multiline)

            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, mTop, "sub", "deeper", "priroRoArrangement2.db")
            ShowGlobalDataTab(vForm)
            Assert.Equal({"priroRoArrangement2", "LocalSetting"}, Texts(vForm.tvGlobalData.Nodes))
            Assert.Equal("会社名|1行|株式会社サンプル", Rows(vForm)(0))
            ' A value containing a bare LF is also taken as multi-line.
            Add(vForm, "複数", "line1" & vbLf & "line2")
            Assert.Equal("複数|複数行|line1" & vbLf & "line2", Rows(vForm).Last())
            vForm.livGlobalDataList.SelectedItems.Clear()
            vForm.livGlobalDataList.Items(vForm.livGlobalDataList.Items.Count - 1).Selected = True
            Assert.True(vForm.chkGlobalDataMultiLine.Checked)
            vForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ButtonsEditTheListAndTheFileKeepsIt()
        Using vForm As FormMain = Open("sub", "deeper", "priroRoArrangement2.db")
            Add(vForm, "部署", "経理部")
            Assert.Equal("部署|1行|経理部", Rows(vForm).Last())
            Add(vForm, "部署", "総務部")
            ' A name that already exists is refused by Add, and the next line shows that Update
            ' refuses a name that does not exist.
            Assert.Equal("既に使用されている名前です。", MessageBoxEx.LastMessage)
            Add(vForm, "未登録", "x", vForm.btnGlobalDataUpdate)
            Assert.Equal("名前が見つかりません。追加してください。", MessageBoxEx.LastMessage)
            Add(vForm, "部署", "総務部", vForm.btnGlobalDataUpdate)
            Assert.Equal("部署|1行|総務部", Rows(vForm).Last())

            vForm.livGlobalDataList.Items(vForm.livGlobalDataList.Items.Count - 1).Selected = True
            vForm.btnGlobalDataListUp.PerformClick()
            ' Up moves the selected last row one place up, so it becomes second to last.
            Assert.Equal("部署", vForm.livGlobalDataList.Items(vForm.livGlobalDataList.Items.Count - 2).Text)
            vForm.livGlobalDataList.SelectedItems.Clear()
            vForm.livGlobalDataList.Items(0).Selected = True
            vForm.btnGlobalDataDelete.PerformClick()
            Assert.DoesNotContain("会社名", Rows(vForm).Select(Function(r) r.Split("|"c)(0)))

            vForm.chkSaveLock.Checked = True
            ' Saving with the lock writes the db, and the report made from it must show the
            ' updated value.
            vForm.btnSaveIniFile.PerformClick()
            vForm.Close()
        End Using
        Dim vReport As String = Path.Combine(mTop, "report.html")
        Assert.Equal(0, DocumentToolOfeDocArrangement.FormMain.RunCli(New ReadOnlyCollection(Of String)({Path.Combine(mTop, "sub", "deeper", "priroRoArrangement2.db"), vReport, "/nofolder"})))
        Assert.Contains("総務部", File.ReadAllText(vReport))
    End Sub

    <Fact>
    Public Sub ListMenuCopiesAndPastesRows()
        Using vForm As FormMain = Open("sub", "priroRoArrangement.ini")
            ListMenu(vForm, 0, "CopyGlobalData")
            ' The pasted row takes the next free suffix, 1, and is written to the BasicSet
            ' グローバルデータ thread at the same time.
            ListMenu(vForm, 1, "PasteNextGlobalData")
            Assert.Equal({"会社名", "署名", "会社名1"}, Rows(vForm).Select(Function(r) r.Split("|"c)(0)).ToArray())
            Assert.Equal("株式会社サンプル", vForm.mArrangementSettingBasicSet.Thread("グローバルデータ").DataValue("会社名1"))
            ListMenu(vForm, 0, "PastePreviousGlobalData")
            Assert.Equal({"会社名2", "会社名", "署名", "会社名1"}, Rows(vForm).Select(Function(r) r.Split("|"c)(0)).ToArray())
            ' Items are keyed by their names, so ContainsKey finds the pasted row.
            Assert.True(vForm.livGlobalDataList.Items.ContainsKey("会社名1"))
            Add(vForm, "会社名1", "pasted", vForm.btnGlobalDataUpdate)
            Assert.Equal("会社名1|1行|pasted", Rows(vForm)(3))

            ' Only the list cell is changed; pasting over the row puts the copied value back, and
            ' the row count stays at four.
            vForm.livGlobalDataList.Items(1).SubItems(2).Text = "changed"
            ListMenu(vForm, 1, "PasteOverRideGlobalData")
            Assert.Equal("会社名|1行|株式会社サンプル", Rows(vForm)(1))
            Assert.Equal(4, vForm.livGlobalDataList.Items.Count)
            vForm.chkSaveLock.Checked = True
            vForm.btnSaveIniFile.PerformClick()
            vForm.Close()
        End Using
        Dim vSaved As DataClass = ToolIniTests.Section(Path.Combine(mTop, "sub", "priroRoArrangement.ini"), "BasicSet")
        ' The saved section keeps the list's row order.
        Assert.Equal({"会社名2", "会社名", "署名", "会社名1"}, vSaved.Thread("グローバルデータ").Key.ToArray())
        Assert.Equal("pasted", vSaved.Thread("グローバルデータ").DataValue("会社名1"))
    End Sub

    <Fact>
    Public Sub LocalCopiesAreMadeKeptAndAppliedToTheFile()
        Using vForm As FormMain = Open("sub", "priroRoArrangement.ini")
            ' Copying the file node makes the local copy 新規データ1 and leaves the file's two rows as
            ' they are.
            TreeMenu(vForm, GlobalNode(vForm, "priroRoArrangement", "priroRoArrangement.ini"), "CopyToReserveGlobalData")
            Assert.Equal({"新規データ1"}, Texts(GlobalNode(vForm, "LocalSetting").Nodes))
            Assert.Equal(2, vForm.livGlobalDataList.Items.Count)
            ' UpdateData later brings 部署 into the file, which shows that this row was added to the
            ' new local copy.
            Add(vForm, "部署", "経理部")
            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting"), "NewReserveGlobalData")
            Assert.Equal({"新規データ1", "新規データ2"}, Texts(GlobalNode(vForm, "LocalSetting").Nodes))

            Dim vRename As New MethodInfoCaller(vForm.tvGlobalData, "OnAfterLabelEdit")
            For Each vBad As String In {"", "a\b"}
                Dim vEdit As New NodeLabelEditEventArgs(GlobalNode(vForm, "LocalSetting", "新規データ2"), vBad)
                ' BeginEdit needs LabelEdit on, and the node must be in edit before the event can
                ' cancel it.
                vForm.tvGlobalData.LabelEdit = True
                vEdit.Node.BeginEdit()
                vRename.Invoke(vEdit)
                ' An empty label and one containing a backslash are both refused by cancelling the
                ' edit.
                Assert.True(vEdit.CancelEdit)
            Next
            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting", "新規データ2"), "Delete")
            Assert.Equal({"新規データ1"}, Texts(GlobalNode(vForm, "LocalSetting").Nodes))

            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting", "新規データ1"), "UpdateData")
            ' UpdateData merges the copy into the file's data, so 部署 is appended after the
            ' existing keys.
            Assert.Equal({"会社名", "署名", "部署"}, vForm.mArrangementSettingBasicSet.Thread("グローバルデータ").Key.ToArray())

            vForm.tvGlobalData.SelectedNode = GlobalNode(vForm, "LocalSetting", "新規データ1")
            vForm.livGlobalDataList.Items(0).Selected = True
            vForm.btnGlobalDataDelete.PerformClick()
            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting", "新規データ1"), "ChangeData")
            ' ChangeData replaces the file's data with the copy's rows, so 会社名, deleted from the
            ' copy, is gone from the file too.
            Assert.Equal({"署名", "部署"}, vForm.mArrangementSettingBasicSet.Thread("グローバルデータ").Key.ToArray())
            vForm.Close()
        End Using

        Using vAgain As FormMain = Reopen()
            vAgain.tvGlobalData.SelectedNode = GlobalNode(vAgain, "LocalSetting", "新規データ1")
            ' The local copy is kept beyond the window, together with its added row.
            Assert.Equal("部署|1行|経理部", Rows(vAgain).Last())
            vAgain.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DeletingTheLastLocalCopyKeepsTheOthers()
        Using vForm As FormMain = Open("sub", "priroRoArrangement.ini")
            TreeMenu(vForm, GlobalNode(vForm, "priroRoArrangement", "priroRoArrangement.ini"), "CopyToReserveGlobalData")
            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting"), "NewReserveGlobalData")
            ' The copy with rows, deleted while selected with a sibling after it, leaves none of
            ' them to the next new copy, which takes its key again.
            vForm.tvGlobalData.SelectedNode = GlobalNode(vForm, "LocalSetting", "新規データ1")
            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting", "新規データ1"), "Delete")
            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting"), "NewReserveGlobalData")
            Assert.Empty(Rows(vForm))
            TreeMenu(vForm, GlobalNode(vForm, "LocalSetting", "新規データ1"), "Delete")
            ' Deleting the selected last copy moves the selection to LocalSetting.
            Assert.Same(GlobalNode(vForm, "LocalSetting"), vForm.tvGlobalData.SelectedNode)
            vForm.Close()
        End Using
        Using vAgain As FormMain = Reopen()
            ' Only the empty copy created first survives the deletes, still under its original
            ' key.
            Assert.Equal({"新規データ2"}, Texts(GlobalNode(vAgain, "LocalSetting").Nodes))
            vAgain.Close()
        End Using
    End Sub
End Class
