Imports System.Collections.ObjectModel
Imports priroRoArrangementTool
Imports priroRoArrangementTool.BelvoRo.VB

''' <summary>
''' Program 002 on priroRoArrangement2.db files: open, edit the settings tree, save.
''' </summary>
Public Class ToolDbTests

    ''' <summary>
    ''' Top folder made by NestedSettings for the current test; DbPath and the report path are built
    ''' from it, so each test sets it before using either.
    ''' </summary>
    Private mTop As String

    Private ReadOnly Property DbPath As String
        Get
            ' The example db sits two levels below the ini folder, so finding it needs the file
            ' tree to search below the configured folder.
            Return Path.Combine(mTop, "sub", "deeper", "priroRoArrangement2.db")
        End Get
    End Property

    ''' <summary>
    ''' Starts the tool on a settings folder holding the example db and opens that db.
    ''' </summary>
    Private Function OpenDb() As FormMain
        ' The settings folder is made first, and Configure runs only after StartTool has prepared
        ' ModuleMain.gConfig for the fresh user.
        mTop = NestedSettings()
        Dim vForm As FormMain = StartTool()
        Configure(mTop)
        vForm.Show()
        ' Selecting the db's node in the file tree is what opens the db and fills tvSettingList2.
        vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, mTop, "sub", "deeper", "priroRoArrangement2.db")
        Return vForm
    End Function

    Private Shared Function Node(form As FormMain, ParamArray vTexts() As String) As TreeNode
        ' Paths start below the root node, so callers name its children rather than the root
        ' itself.
        Return NodeAt(form.tvSettingList2.Nodes(0).Nodes, vTexts)
    End Function

    Private Shared Sub Click(form As FormMain, vNode As TreeNode, vTag As String)
        ' The node is selected first because the menu items act on the tree's selected node; items
        ' are found by Tag, and First throws if no item has that tag.
        form.tvSettingList2.SelectedNode = vNode
        form.tvSettingList2.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(i) CStr(i.Tag) = vTag).PerformClick()
    End Sub

    Private Shared Sub Rename(form As FormMain, vNode As TreeNode, vLabel As String)
        ' The protected OnAfterLabelEdit is called through MethodInfoCaller as though the user had
        ' finished an edit; a real edit would then apply the label, so the text is set by hand
        ' afterwards.
        Call New MethodInfoCaller(form.tvSettingList2, "OnAfterLabelEdit").Invoke(New NodeLabelEditEventArgs(vNode, vLabel))
        vNode.Text = vLabel
    End Sub

    <Fact>
    Public Sub OpeningADbShowsItsTreeOrSaysItIsHeld()
        mTop = NestedSettings()
        ' A second TreeDBClass that begins a transaction keeps the db file held, so the tool must
        ' refuse to open it.
        Dim vHolder As New TreeDBClass(DbPath, 100)
        vHolder.BeginTransaction()
        Dim vForm As FormMain = StartTool()
        Configure(mTop)
        vForm.Show()
        vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, mTop, "sub", "deeper", "priroRoArrangement2.db")
        Assert.Contains("他のアプリケーションが設定を開いています。閉じてください。", LogTexts(vForm))
        Assert.False(vForm.panelIniFile.Visible)
        ' Disconnecting releases the file so that the next attempt can open it.
        vHolder.Disconnect()

        ' Another node is selected in between because setting SelectedNode to the node that is
        ' already selected raises no selection change, and the db would not be opened again.
        vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, mTop, "sub")
        vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, mTop, "sub", "deeper", "priroRoArrangement2.db")
        Assert.True(vForm.panelIniFile.Visible)
        Assert.Equal("ホーム", vForm.tvSettingList2.Nodes(0).Text)
        Assert.Equal({"メールサーバー", "連番", "データベース", "処理一覧"}, Texts(vForm.tvSettingList2.Nodes(0).Nodes))
        Assert.Equal({"請求書仕分け", "月次"}, Texts(Node(vForm, "処理一覧").Nodes))
        Assert.Same(vForm.tvSettingList2.TopLevelControl, vForm)
        vForm.Close()
    End Sub

    <Fact>
    Public Sub SettingsMenuCopiesPastesMovesAndDeletesInTheDb()
        Using vForm As FormMain = OpenDb()
            Click(vForm, Node(vForm, "処理一覧", "請求書仕分け"), "CopyBatch")
            ' CopyBatch stores the copy in the tool's own config under \SettingCopy2\1\, marked as
            ' a batch.
            Assert.Equal("BatchType", ModuleMain.gConfigInfo.ThreadOfPath("\SettingCopy2\1\").DataValue("SettingType"))
            ' A batch may not be pasted inside the mail-server node, so the paste is refused with
            ' a message instead.
            Click(vForm, Node(vForm, "メールサーバー"), "PasteBatchInner")
            Assert.StartsWith("クリップボードに有効なデータがありません。", MessageBoxEx.LastMessage)

            Click(vForm, Node(vForm, "処理一覧", "月次"), "PasteBatchAfter")
            ' The pasted copy takes the next free suffix, 1, and lands right after 月次.
            Assert.Equal({"請求書仕分け", "月次", "請求書仕分け1"}, Texts(Node(vForm, "処理一覧").Nodes))
            ' The db thread is reached through node Names (the db keys) joined by backslashes, not
            ' through the visible texts.
            Dim vPasted As TreeDBClass = vForm.mArrangement2Setting.ThreadOfPath(vForm.tvSettingList2.Nodes(0).Name & "\" & Node(vForm, "処理一覧").Name & "\" & Node(vForm, "処理一覧", "請求書仕分け1").Name)
            Assert.Equal("受信した請求書を仕分けます。", vPasted.ThreadOfPath("BatchType\txtBatchDescription\").DataValue("Text"))
            Assert.Equal({"ファイル検索ループ", "完了メモ"}, Texts(Node(vForm, "処理一覧", "請求書仕分け1").Nodes))

            Dim vList As TreeDBClass = vPasted.Parent
            Click(vForm, Node(vForm, "処理一覧", "月次"), "UpBatch")
            Assert.Equal({"月次", "請求書仕分け", "請求書仕分け1"}, Texts(Node(vForm, "処理一覧").Nodes))
            ' The tree's node order must match the order of the list's Node threads in the db, so
            ' a move changes both.
            Assert.Equal(Node(vForm, "処理一覧").Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray(), vList.Keys.Where(Function(k) vList.DataType(k) = TreeDBClass.eDataType.Thread AndAlso vList.Thread(k).DataValue("ThreadType") = "Node").ToArray())

            Dim vName As String = Node(vForm, "処理一覧", "請求書仕分け1").Name
            Click(vForm, Node(vForm, "処理一覧", "請求書仕分け1"), "DeleteBatch")
            ' Deleting the node also removes its key from the db list.
            Assert.False(vList.Exists(vName))
            Assert.Equal({"月次", "請求書仕分け"}, Texts(Node(vForm, "処理一覧").Nodes))

            ' Several copies pasted before a node keep their copy order, all beside it.
            Click(vForm, Node(vForm, "処理一覧", "請求書仕分け"), "PasteBatchAfter")
            Node(vForm, "処理一覧", "請求書仕分け").Checked = True
            Node(vForm, "処理一覧", "請求書仕分け1").Checked = True
            Click(vForm, Node(vForm, "処理一覧"), "CopyBatchOnlyChecked")
            Click(vForm, Node(vForm, "処理一覧", "月次"), "PasteBatchBefore")
            ' Suffix 1 is already in use, so the two new copies take 2 and 3, and both are placed
            ' before 月次.
            Assert.Equal({"請求書仕分け3", "請求書仕分け2", "月次", "請求書仕分け", "請求書仕分け1"}, Texts(Node(vForm, "処理一覧").Nodes))
            Assert.Equal(Node(vForm, "処理一覧").Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray(), vList.Keys.Where(Function(k) vList.DataType(k) = TreeDBClass.eDataType.Thread AndAlso vList.Thread(k).DataValue("ThreadType") = "Node").ToArray())
            ' Closing with unsaved edits asks whether to save, so No is queued to answer that
            ' prompt without writing the file.
            MessageBoxEx.Answers.Enqueue(DialogResult.No)
            vForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesTheTreeBackAndProgram001ReportsIt()
        Using vForm As FormMain = OpenDb()
            Click(vForm, Node(vForm, "処理一覧", "請求書仕分け"), "CopyBatch")
            Click(vForm, Node(vForm, "処理一覧", "月次"), "PasteBatchAfter")
            Rename(vForm, Node(vForm, "処理一覧", "請求書仕分け1"), "Copied")
            ' OpensADialog closes any modal box that appears, so the rename must succeed with no
            ' error dialog.
            Assert.False(OpensADialog(Sub() Rename(vForm, Node(vForm, "連番", "伝票番号"), "請求番号")))
            vForm.chkSaveLock.Checked = True
            vForm.btnSaveIniFile.PerformClick()
            ' With the save lock checked, saving leaves the db held, so another connection cannot
            ' begin a transaction.
            Assert.Throws(Of SQLite.SQLiteException)(Sub() Call New TreeDBClass(DbPath, 100).BeginTransaction())
            vForm.Close()
        End Using
        Dim vSaved As New TreeDBClass(DbPath, 256)
        ' A save writes a new save stamp over the example's.
        Assert.NotEqual("2026/12/01 09:00:00", vSaved.Thread("BasicState").DataValue("設定保存日時"))
        Dim vList As TreeDBClass = vSaved.ThreadOfPath("\Home\BatchList\")
        ' The ?. skips keys whose Thread is Nothing, so only Node threads are compared, and in the
        ' saved order.
        Assert.Equal({"請求書仕分け", "月次", "Copied"}, vList.Keys.Where(Function(k) vList.Thread(k)?.DataValue("ThreadType") = "Node").Select(Function(k) vList.Thread(k).DataValue("Text")).ToArray())
        Assert.Equal("受信した請求書を仕分けます。", vSaved.ThreadOfPath("\Home\BatchList\Batch1\BatchType\txtBatchDescription\").DataValue("Text"))
        vSaved.Disconnect()

        Dim vReport As String = Path.Combine(mTop, "report.html")
        Assert.Equal(0, DocumentToolOfeDocArrangement.FormMain.RunCli(New ReadOnlyCollection(Of String)({DbPath, vReport, "/nofolder"})))
        Dim vText As String = File.ReadAllText(vReport)
        Assert.True(vText.IndexOf("Copied") > vText.IndexOf("月次"))
        ' Occurrences are counted from the shrink in length. For example, two copies of a
        ' 13-character phrase remove 26 characters, and 26 \ 13 = 2, which counts the original and
        ' its pasted copy.
        Assert.Equal(2, (vText.Length - vText.Replace("受信した請求書を仕分けます。", "").Length) \ "受信した請求書を仕分けます。".Length)
    End Sub

    <Fact>
    Public Sub LeavingAnEditedDbAsksAndNoRollsItBack()
        Using vForm As FormMain = OpenDb()
            Click(vForm, Node(vForm, "処理一覧", "月次"), "UpBatch")
            ' The answer is queued before the prompt, which leaving the edited db shows.
            MessageBoxEx.Answers.Enqueue(DialogResult.No)
            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, mTop, "sub")
            Assert.Equal("設定ファイルに変更内容を保存しますか？", MessageBoxEx.LastMessage)
        End Using
        Dim vSaved As New TreeDBClass(DbPath, 256)
        ' The stamp is unchanged, so No left the file unsaved.
        Assert.Equal("2026/12/01 09:00:00", vSaved.Thread("BasicState").DataValue("設定保存日時"))
        ' The transaction can begin only if the tool released the db when the user left it.
        vSaved.BeginTransaction()
        vSaved.Disconnect()
    End Sub

    <Fact>
    Public Sub ADbStampedOutsideIsOfferedForReloadOnActivation()
        Using vForm As FormMain = StartTool()
            ' The call comes after StartTool, which pointed XDG_CONFIG_HOME at a new folder, so
            ' ApplicationData and this db belong to the fresh user.
            Dim vUsersDb As String = UsersDb()
            ' The configured folder is empty, so the file tree lists only the user's own db.
            Configure(NewFolder())
            vForm.Show()
            vForm.tvIniFileList.SelectedNode = TreeNodeAt(vForm, "priroRoArrangement2", "Users", "priroRoArrangement2.db")
            vForm.chkSaveLock.Checked = True
            vForm.btnSaveIniFile.PerformClick()

            Dim vOther As New TreeDBClass(vUsersDb, 256)
            ' Another connection writes a later save stamp, as a second program would.
            vOther.Thread("BasicState").AddData("2027/01/01 00:00:00 00", "設定保存日時")
            vOther.Disconnect()
            MessageBoxEx.Answers.Enqueue(DialogResult.Yes)
            ' Activation compares the file's stamp with the one the tool saved; the queued Yes
            ' accepts the reload offer.
            Call New MethodInfoCaller(vForm, "OnActivated").Invoke(EventArgs.Empty)
            Assert.Equal("設定ファイルが更新されています。再読み込みしますか？", MessageBoxEx.LastMessage)
            Assert.Contains("設定を再読み込みしました。", LogTexts(vForm))
            vForm.Close()
        End Using
    End Sub
End Class
