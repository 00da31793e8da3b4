' Drives the second setting-list tree view. It builds a right-click menu for each node from the
' node's Tag, checks label edits, and carries out the check, expand, move, rename, delete, copy
' and paste commands. Moves, deletes and pastes are applied both to the TreeNodes and, through the
' tree control's key paths, to the mForm.mArrangement2Setting store, so view and store keep the
' same shape. Copy writes nodes into the "SettingCopy2" thread of gConfigInfo; paste reads that
' thread back, validates it with NodeTypeCheck and inserts each entry through PasteProcSub.
' mContextMenu.TreeNode is the shared anchor that menu commands act on and that PasteProc moves
' between entries.
Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Public Class AppTreeAndPanelSetting2
    Inherits AppBaseTreeAndPanel

#Region "フィールド"
    ''' <summary>
    ''' Gives key-path lookups, name-uniqueness checks and panel removal for the setting tree. It is
    ''' Nothing until InitializeSettingListTreeAndPanel runs, and the label-edit and menu handlers
    ''' need it set first.
    ''' </summary>
    Private WithEvents mTreeCtrlOfSettingList As BelvoRo.VB.TreeAndPanelContorlForTreeDBClass
    ''' <summary>
    ''' Declared WithEvents, so the selection, click and label-edit handlers below attach to
    ''' whatever tree the TvSettingList setter assigns.
    ''' </summary>
    Private WithEvents mTvSettingList As TreeView
    ''' <summary>
    ''' Rebuilt for each selected or right-clicked node. Its TreeNode is the node every menu command
    ''' acts on, and PasteProc reassigns it while pasting several entries.
    ''' </summary>
    Private mContextMenu As AppMenuClass = Nothing
    ''' <summary>
    ''' Version of the setting a copy was taken from, set by CopyNodeSub and compared in
    ''' PasteProcSub. VB treats a Nothing string as equal to "", so the version warning is skipped
    ''' until a copy has been made through this instance.
    ''' </summary>
    Private mCopySourceVersion As String
#End Region

#Region "コンストラクタ"
    Public Sub New(aForm As FormMain)
        MyBase.New(aForm)
    End Sub
#End Region

    ''' <summary>
    ''' Assigning a tree here rebinds the WithEvents field, which connects the handlers of this
    ''' class to that tree's events.
    ''' </summary>
    Public WriteOnly Property TvSettingList As TreeView
        Set(value As TreeView)
            mTvSettingList = value
        End Set
    End Property
    Private Sub TvSettingList_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles mTvSettingList.AfterSelect
        Try
            ' The menu is rebuilt only when none is open, so a selection change while a menu is
            ' showing does not replace the strip the user is clicking in.
            If mContextMenu Is Nothing Or (mContextMenu IsNot Nothing AndAlso mContextMenu.IsShowing = False) Then
                '詳細設定情報
                '右クリックメニューの作成
                CreateContextMenuOfSettingList(mTvSettingList.SelectedNode)
                '右クリックメニューの設定
                If Not mContextMenu Is Nothing Then
                    mTvSettingList.ContextMenuStrip = mContextMenu.ContextMenuStrip
                Else
                    mTvSettingList.ContextMenuStrip = Nothing
                End If
                mTvSettingList.Focus()
            End If
        Catch ex As Exception
            ' Exceptions are passed to ErrorMessage and not rethrown, so the event does not carry
            ' them back to the form; the same pattern is used in every handler here.
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub TvSettingList_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mTvSettingList.MouseClick
        Try
            ' The node under the pointer is selected before the menu is built, so the menu matches
            ' the clicked node and not the previous selection. A click on empty space keeps the
            ' selection and its menu.
            If mTvSettingList.GetNodeAt(e.X, e.Y) Is Nothing Then Exit Sub
            mTvSettingList.SelectedNode = mTvSettingList.GetNodeAt(e.X, e.Y)
            ' Only the right button builds and shows a menu here. A left click just changes the
            ' selection, which raises AfterSelect when the node differs.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                '詳細設定情報
                '右クリックメニューの作成
                CreateContextMenuOfSettingList(mTvSettingList.SelectedNode)
                '右クリックメニューの設定
                If Not mContextMenu Is Nothing Then
                    ' The strip is attached to the tree before it is shown at the click point, so
                    ' the tree keeps this menu for the selected node afterwards.
                    mTvSettingList.ContextMenuStrip = mContextMenu.ContextMenuStrip
                    'メニューの表示
                    mContextMenu.ContextMenuStrip.Show(mTvSettingList, New Point(e.X, e.Y))
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The home node and the four list roots keep fixed labels. Any other tag, including one not
    ''' listed anywhere, may be renamed.
    ''' </summary>
    Private Function CanEditName(aName As String) As Boolean
        Select Case aName
            Case "HomeType", "MailServerListType", "SequentialNumberListType", "DatabaseListType", "BatchListType"
                Return False
            Case Else
                Return True
        End Select
    End Function

    Private Sub TvSettingList_BeforeLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles mTvSettingList.BeforeLabelEdit
        Try
            Dim tv As TreeView = CType(sender, TreeView)
            ' The choice depends on the selected node, which is the node the Rename command called
            ' BeginEdit on.
            If CanEditName(tv.SelectedNode.Tag) = False Then
                e.CancelEdit = True
            End If
            ' The menu is taken off the tree while a label is being edited and put back in
            ' AfterLabelEdit, whether or not the edit is cancelled.
            mTvSettingList.ContextMenuStrip = Nothing
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub TvSettingList_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles mTvSettingList.AfterLabelEdit
        Try
            ' e.Label is Nothing when the user leaves the text unchanged or presses Esc, so no
            ' duplicate check runs in that case.
            If Not e.Label Is Nothing Then
                ' Names are checked in four scopes. Batches are checked against every BatchType
                ' node under the node GetNode returns for level 1. Folders are checked against
                ' FolderType siblings. Database, mail server and sequential-number entries are
                ' checked against all siblings, with no type filter. Any other node is checked
                ' against everything under its enclosing BatchType node. A clash shows an error
                ' and cancels the edit.
                If e.Node.Tag = "BatchType" Then
                    'バッチ名に重複があったら変更を許可しない
                    If mTreeCtrlOfSettingList.ExistsUniqueTextInAllNode(mTreeCtrlOfSettingList.GetNode(e.Node, 1).Nodes, e.Label, "BatchType", e.Node) Then
                        mMsg.MessageOut("既に使用されている名前です。", "エラー", "")
                        e.CancelEdit = True
                    End If
                ElseIf e.Node.Tag = "FolderType" Then
                    'フォルダ名に重複があったら変更を許可しない
                    If mTreeCtrlOfSettingList.ExistsUniqueText(e.Node.Parent.Nodes, e.Label, "FolderType", e.Node) Then
                        mMsg.MessageOut("既に使用されている名前です。", "エラー", "")
                        e.CancelEdit = True
                    End If
                ElseIf e.Node.Tag = "DatabaseType" OrElse e.Node.Tag = "MailServerType" OrElse e.Node.Tag = "SequentialNumberType" Then
                    'データベース名、メールサーバー名、連番名に重複があったら変更を許可しない
                    If mTreeCtrlOfSettingList.ExistsUniqueText(e.Node.Parent.Nodes, e.Label, "", e.Node) Then
                        mMsg.MessageOut("既に使用されている名前です。", "エラー", "")
                        e.CancelEdit = True
                    End If
                Else
                    'ファイルリスト、プロセスリストに重複があったら変更を許可しない
                    If mTreeCtrlOfSettingList.ExistsUniqueTextInAllNode(mTreeCtrlOfSettingList.GetNode(e.Node, "BatchType").Nodes, e.Label, "", e.Node) Then
                        mMsg.MessageOut("既に使用されている名前です。", "エラー", "")
                        e.CancelEdit = True
                    End If
                End If
            End If
            ''必須
            If e.CancelEdit = False Then
                ' The flag is raised whenever the edit was not cancelled, including when e.Label
                ' is Nothing.
                mForm.AppTreeAndPanelOfIniFile.CurrentDbFileRenameFlag = True
            End If
            If Not mContextMenu Is Nothing Then
                mTvSettingList.ContextMenuStrip = mContextMenu.ContextMenuStrip
            Else
                mTvSettingList.ContextMenuStrip = Nothing
            End If
            ' LabelEdit is on only between the Rename command and this handler, so clicking a
            ' selected node cannot start an edit by itself.
            mTvSettingList.LabelEdit = False
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    'メニュー表示
    Private Sub CreateContextMenuOfSettingList(ByVal aNode As TreeNode)
        ' One callback serves every item. ContextMenuOfSettingList_Click tells the items apart by
        ' their Tag.
        Dim Callback As New BaseContextMenuClass.dClick(AddressOf ContextMenuOfSettingList_Click)
        ' A new menu object is created on each call and bound to aNode, so commands act on the
        ' node the menu was last built for.
        mContextMenu = New AppMenuClass(mForm, aNode, mForm.ImageList1)

        With mContextMenu
            .MenuItemClear()

            ' Item sets are chosen by node Tag: list roots, folders, mail server,
            ' sequential-number and database entries, batches, loops, If nodes and loop-feeding
            ' steps each get their own. HomeType gets no items, and any other Tag gets the general
            ' procedure menu.
            Select Case aNode.Tag
                Case "MailServerListType", "SequentialNumberListType", "DatabaseListType", "BatchListType"
                    .AddCustomMenuOfSettingListNode(Callback, 2)
                Case "FolderType"
                    .AddCustomMenuOfFolderNode(Callback)
                Case "MailServerType", "SequentialNumberType", "DatabaseType"
                    .AddCustomMenuOfMailServerNode(Callback, 2)
                Case "BatchType"
                    .AddCustomMenuOfSettingNode(Callback, 2)
                Case "LoopType", "LoopFileType", "LoopProcessType", "LoopRecordType", "LoopXdwPageType", "LoopXdwAnnotationType", "LoopTextType"
                    ' Loop menus also depend on the Tag of the loop's parent.
                    .AddCustomMenuOfLoopProcNode(Callback, aNode.Parent.Tag)
                Case "IfType"
                    .AddCustomMenuOfIfProcNode(Callback)
                Case "IfThenType", "IfElseType"
                    .AddCustomMenuOfIfElseThenProcNode(Callback)
                ' These are the steps that NodeTypeCheck pairs with loop types as the only place a
                ' copied loop may be pasted inside.
                Case "OpenXdwType", "ReadTextType", "SearchFileType", "SearchProcessType", "XdwGetAnnotationType", "ExecuteSqlType"
                    .AddCustomMenuOfProcWithLoopNode(Callback)
                Case "HomeType"
                Case Else
                    .AddCustomMenuOfProcNodeV2(Callback)
            End Select
        End With
    End Sub

    Private Sub ContextMenuOfSettingList_Click(sender As Object, e As EventArgs)
        Try
            ' The clicked item is disabled at once so one click runs the command once. Only the
            ' check and expand commands re-enable it through MenuEnabled; for the other commands
            ' the menu is rebuilt at the next selection or right-click.
            CType(sender, ToolStripMenuItem).Enabled = False
            Select Case sender.tag
                Case "AllBatchCheck", "AllProcCheck"
                    ' The node is expanded first so the check boxes being changed are visible.
                    ' Only direct children change; deeper levels keep their state.
                    mContextMenu.TreeNode.Expand()
                    For Each node As TreeNode In mContextMenu.TreeNode.Nodes
                        node.Checked = True
                    Next
                    MenuEnabled(sender, True)
                Case "AllBatchCheckOff", "AllProcCheckOff"
                    mContextMenu.TreeNode.Expand()
                    For Each node As TreeNode In mContextMenu.TreeNode.Nodes
                        node.Checked = False
                    Next
                    MenuEnabled(sender, True)
                Case "BatchNextAllCheck", "ProcNextAllCheck"
                    mTreeCtrlOfSettingList.CheckToNextCheck(mContextMenu.TreeNode, TreeAndPanelContorlForTreeDBClass.eNodeRange.CurrentLayer)
                    MenuEnabled(sender, True)
                Case "Expand"
                    mTreeCtrlOfSettingList.ExpandAllNode(mContextMenu.TreeNode)
                    MenuEnabled(sender, True)
                Case "Collapse"
                    mTreeCtrlOfSettingList.CollapseAllNode(mContextMenu.TreeNode)
                    MenuEnabled(sender, True)
                ' Up and Down swap the node with its previous or next sibling. MoveNode also swaps
                ' the stored data and rebuilds the menu.
                Case "UpBatch", "UpProc"
                    '上へ移動
                    MoveNode(mContextMenu.TreeNode, mContextMenu.TreeNode.PrevNode)
                Case "DownBatch", "DownProc"
                    MoveNode(mContextMenu.TreeNode, mContextMenu.TreeNode.NextNode)
                Case "RenameBatch", "RenameProc"
                    ' This is the only place an edit is started. BeforeLabelEdit may still cancel
                    ' it, and AfterLabelEdit turns LabelEdit off again.
                    mTvSettingList.LabelEdit = True
                    mContextMenu.TreeNode.BeginEdit()
                Case "DeleteBatch", "DeleteProc"
                    With mTreeCtrlOfSettingList
                        ' The key path is taken while the node is still attached. After
                        ' Remove the node has no Parent chain. (Under Mono the tree's own Nodes
                        ' collection removes only top-level nodes, so the node removes itself.)
                        .RemovePanel(mForm.mArrangement2Setting, .GetFullPathOfKey(mContextMenu.TreeNode))
                        mContextMenu.TreeNode.Remove()
                    End With
                Case "DeleteBatchOnlyChecked"
                    ' Checked children are gathered first, because removing nodes while
                    ' enumerating the same Nodes collection would change it during the loop.
                    Dim aList As List(Of TreeNode) = New List(Of TreeNode)
                    For Each node As TreeNode In mContextMenu.TreeNode.Nodes
                        If node.Checked = True Then
                            aList.Add(node)
                        End If
                    Next
                    ' Removal runs from the last checked child back to the first, so each node
                    ' still waiting keeps its position while later ones are taken out.
                    aList.Reverse()
                    For Each node As TreeNode In aList
                        With mTreeCtrlOfSettingList
                            .RemovePanel(mForm.mArrangement2Setting, .GetFullPathOfKey(node))
                            node.Remove()
                        End With
                    Next
                Case "CopyBatch", "CopyProc"
                    CopyNode()
                Case "CopyBatchOnlyChecked", "CopyProcOnlyChecked"
                    CopyNodeOnlyChecked()
                Case "PasteBatchBefore", "PasteBatchAfter", "PasteBatchInner", "PasteProcBefore", "PasteProcAfter", "PasteProcInner"
                    ' Reads the buffer that CopyNode and CopyNodeOnlyChecked fill. It is only read
                    ' here, so the same copy can be pasted again.
                    Dim aCopyData As TreeDBClass = gConfigInfo.CreateThread("SettingCopy2")
                    ' An entry keyed "1" is required because NodeTypeCheck makes its decision from
                    ' that entry alone.
                    If aCopyData.Exists("1") = False Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。", "MsgBoxErr", "")
                        Exit Sub
                    End If
                    If NodeTypeCheck(sender, aCopyData) = False Then
                        Exit Sub
                    End If
                    '処理の貼り付け
                    If sender.tag = "PasteBatchBefore" OrElse sender.tag = "PasteProcBefore" Then
                        ' Position 0 inserts before the clicked node, 1 after it, and 2 as its
                        ' last child. PasteProc keeps the copy order in all three cases.
                        PasteProc(aCopyData, 0)
                    ElseIf sender.tag = "PasteBatchAfter" OrElse sender.tag = "PasteProcAfter" Then
                        PasteProc(aCopyData, 1)
                    ElseIf sender.tag = "PasteBatchInner" OrElse sender.tag = "PasteProcInner" Then
                        PasteProc(aCopyData, 2)
                    End If
                Case Else
            End Select
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Function NodeTypeCheck(sender As Object, treeDb As TreeDBClass) As Boolean
        ' Only the first copied entry's SettingType is checked, so a copy with several entries is
        ' accepted or refused as a whole.
        Select Case treeDb.Thread("1").DataValue("SettingType")
            ' A batch or folder copy may go inside a folder or the batch list root with the batch
            ' inner paste, inside a folder or batch with the procedure inner paste, and before or
            ' after a folder or batch.
            Case "BatchType", "FolderType"
                If sender.tag = "PasteBatchInner" Then
                    If Not mContextMenu.TreeNode.Tag = "FolderType" AndAlso Not mContextMenu.TreeNode.Tag = "BatchListType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードにバッチ設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                ElseIf sender.tag = "PasteProcInner" Then
                    If Not mContextMenu.TreeNode.Tag = "FolderType" AndAlso Not mContextMenu.TreeNode.Tag = "BatchType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードにバッチ設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    Else
                        '右クリックされたノードがファイルリストタグもしくはフォルダタグだったら貼付処理を行う。
                    End If
                Else
                    If Not mContextMenu.TreeNode.Tag = "FolderType" AndAlso Not mContextMenu.TreeNode.Tag = "BatchType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードにバッチ設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                End If
            ' Mail server, sequential-number and database copies follow one pattern: inner pastes
            ' only into their own list root, before and after pastes only next to an entry of the
            ' same type.
            Case "MailServerType"
                If sender.tag = "PasteBatchInner" Then
                    If Not mContextMenu.TreeNode.Tag = "MailServerListType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードにメールサーバー設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                Else
                    If Not mContextMenu.TreeNode.Tag = "MailServerType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードにメールサーバー設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                End If
            Case "SequentialNumberType"
                If sender.tag = "PasteBatchInner" Then
                    If Not mContextMenu.TreeNode.Tag = "SequentialNumberListType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードに連番設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                Else
                    If Not mContextMenu.TreeNode.Tag = "SequentialNumberType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードに連番設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                End If
            Case "DatabaseType"
                If sender.tag = "PasteBatchInner" Then
                    If Not mContextMenu.TreeNode.Tag = "DatabaseListType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードにデータベース設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                Else
                    If Not mContextMenu.TreeNode.Tag = "DatabaseType" Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードにデータベース設定がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                End If
            ' A copied loop other than LoopFileType can only go inside the step that feeds it; for
            ' example, a LoopRecordType copy needs an ExecuteSqlType target. Before and after
            ' pastes are always refused, with a hint naming that step.
            Case "LoopProcessType", "LoopRecordType", "LoopXdwPageType", "LoopXdwAnnotationType", "LoopTextType"
                ' The three maps share keys: the step tag the loop must be pasted into, the loop's
                ' label and that step's label, used to build the messages.
                Dim LoopTextMatchDict As New Dictionary(Of String, String)
                Dim LoopProcMatchDict As New Dictionary(Of String, String)
                Dim LoopProcTitle As New Dictionary(Of String, String)
                LoopProcMatchDict.Add("LoopProcessType", "SearchProcessType")
                LoopProcMatchDict.Add("LoopRecordType", "ExecuteSqlType")
                LoopProcMatchDict.Add("LoopXdwPageType", "OpenXdwType")
                LoopProcMatchDict.Add("LoopXdwAnnotationType", "XdwGetAnnotationType")
                LoopProcMatchDict.Add("LoopTextType", "ReadTextType")
                LoopTextMatchDict.Add("LoopProcessType", "プロセスの繰り返し")
                LoopTextMatchDict.Add("LoopRecordType", "レコードの繰り返し")
                LoopTextMatchDict.Add("LoopXdwPageType", "XDWページの繰り返し")
                LoopTextMatchDict.Add("LoopXdwAnnotationType", "XDWアノテーションの繰り返し")
                LoopTextMatchDict.Add("LoopTextType", "テキスト行の繰り返し")
                LoopProcTitle.Add("LoopProcessType", "プロセス検索")
                LoopProcTitle.Add("LoopRecordType", "SQL実行")
                LoopProcTitle.Add("LoopXdwPageType", "XDW文書オープン")
                LoopProcTitle.Add("LoopXdwAnnotationType", "アノテーション取得")
                LoopProcTitle.Add("LoopTextType", "テキスト読み込み")
                If sender.tag = "PasteProcInner" Then
                    If Not mContextMenu.TreeNode.Tag = LoopProcMatchDict.Item(treeDb.Thread("1").DataValue("SettingType")) Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine _
                                    & "クリップボードに" & LoopTextMatchDict.Item(treeDb.Thread("1").DataValue("SettingType")) & "がコピーされています。" & Environment.NewLine _
                                    & LoopProcTitle.Item(treeDb.Thread("1").DataValue("SettingType")) & "を右クリックして中に処理を貼り付けてください。", "MsgBoxErr", "")
                        Return False
                    End If
                Else
                    mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine _
                                & "クリップボードに" & LoopTextMatchDict.Item(treeDb.Thread("1").DataValue("SettingType")) & "がコピーされています。" & Environment.NewLine _
                                & LoopProcTitle.Item(treeDb.Thread("1").DataValue("SettingType")) & "を右クリックして中に処理を貼り付けてください。", "MsgBoxErr", "")
                    Return False
                End If
            ' Every other type, LoopFileType included, is handled as a procedure. ProcMatch works
            ' as a set of tags that may hold procedures; only its keys are looked up.
            Case Else
                Dim ProcMatch As New Dictionary(Of String, String)
                ProcMatch.Add("BatchType", "")
                ProcMatch.Add("LoopFileType", "")
                ProcMatch.Add("LoopProcessType", "")
                ProcMatch.Add("LoopRecordType", "")
                ProcMatch.Add("LoopXdwPageType", "")
                ProcMatch.Add("LoopXdwAnnotationType", "")
                ProcMatch.Add("LoopTextType", "")
                ProcMatch.Add("SearchProcessType", "")
                ProcMatch.Add("ExecuteSqlType", "")
                ProcMatch.Add("OpenXdwType", "")
                ProcMatch.Add("XdwGetAnnotationType", "")
                ProcMatch.Add("ReadTextType", "")
                ProcMatch.Add("IfThenType", "")
                ProcMatch.Add("IfElseType", "")

                ' An inner paste needs the target itself to be such a container. Before and after
                ' pastes need the target's parent to be one, since the new step becomes the
                ' target's sibling.
                If sender.tag = "PasteProcInner" Then
                    If Not ProcMatch.ContainsKey(mContextMenu.TreeNode.Tag) Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードには処理がコピーされています。", "MsgBoxErr", "")
                        Return False
                    Else
                        '右クリックされたノードがファイルリストタグもしくはフォルダタグだったら貼付処理を行う。
                    End If
                Else
                    If Not ProcMatch.ContainsKey(mContextMenu.TreeNode.Parent.Tag) Then
                        mMsg.MessageOut("クリップボードに有効なデータがありません。" & Environment.NewLine & "クリップボードには処理がコピーされています。", "MsgBoxErr", "")
                        Return False
                    End If
                End If
        End Select
        Return True
    End Function

    '子ノードを移動します。
    Private Sub MoveNode(aNode1 As TreeNode, aNode2 As TreeNode)
        ' The expanded state of both nodes' subtrees is saved before the move and restored after
        ' it, so the moved nodes reopen as they were.
        Dim save As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList2)
        'ツリービューの全ノードの展開状態を保存します。
        save.SaveTreeViewExpanded(aNode1.Nodes)
        'ツリービューの全ノードの展開状態を保存します。
        save.SaveTreeViewExpanded(aNode2.Nodes)
        ' aNode2 is the neighbour given by PrevNode or NextNode. The view move is followed by
        ' SwapData on the same two names under their parent, keeping store order equal to view
        ' order.
        mTreeCtrlOfSettingList.MoveNode(aNode1, aNode2)
        ''保存した設定で展開します。
        save.LoadTreeViewExpanded()

        With mForm.mArrangement2Setting.ThreadOfPath(mTreeCtrlOfSettingList.GetFullPathOfKey(aNode1.Parent))
            .SwapData(aNode1.Name, aNode2.Name)
        End With
        ' The menu is rebuilt for the moved node, so a repeated Up or Down still targets it.
        CreateContextMenuOfSettingList(aNode1)
        If Not mContextMenu Is Nothing Then
            mForm.tvSettingList2.ContextMenuStrip = mContextMenu.ContextMenuStrip
        End If
        aNode1.EnsureVisible()
    End Sub

    Public Sub InitializeSettingListTreeAndPanel()
        ' Must run before the tree raises label-edit or menu events, because those handlers use
        ' this object.
        mTreeCtrlOfSettingList = New TreeAndPanelContorlForTreeDBClass(mForm, mForm.tvSettingList2)
    End Sub

    Private Sub CopyNode()
        'コピーデータ保存用スレッド
        Dim copyDb As TreeDBClass = gConfigInfo.CreateThread("SettingCopy2")
        ' Each copy empties the buffer first, so a paste only ever sees the latest copy. The
        ' writes are grouped between BeginTransaction and Commit.
        copyDb.Clear()
        copyDb.BeginTransaction()

        CopyNodeSub(copyDb, mContextMenu.TreeNode)

        copyDb.Commit()
    End Sub

    Private Sub CopyNodeOnlyChecked()
        'コピーデータ保存用スレッド
        Dim copyDb As TreeDBClass = gConfigInfo.CreateThread("SettingCopy2")
        copyDb.Clear()
        copyDb.BeginTransaction()
        For Each node As TreeNode In mContextMenu.TreeNode.Nodes
            ' Only direct checked children are copied, and any folders among them are left out.
            If node.Checked = True AndAlso node.Tag <> "FolderType" Then
                CopyNodeSub(copyDb, node)
            End If
        Next
        copyDb.Commit()
    End Sub

    Private Sub CopyNodeSub(aTreeDb As TreeDBClass, aTargetNode As TreeNode)
        Dim aSrc As TreeDBClass = mForm.mArrangement2Setting.ThreadOfPath(mTreeCtrlOfSettingList.GetFullPathOfKey(aTargetNode))
        Dim data As New DataClass
        If mForm.mArrangement2Setting.Exists("BasicState") AndAlso mForm.mArrangement2Setting.Thread("BasicState").Exists("Version") Then
            mCopySourceVersion = mForm.mArrangement2Setting.Thread("BasicState").DataValue("Version")
        Else
            mCopySourceVersion = "2.0.4.0"
        End If
        ' Each copied node gets its own new child entry in the buffer, holding SettingType and
        ' SettingText plus a "Node" child with the node's stored data, which GetSettingText later
        ' serialises.
        Dim aWork As TreeDBClass = aTreeDb.CreateThread("")
        aWork.AddData(aTargetNode.Tag, "SettingType")
        aWork.AddData(aTargetNode.Text, "SettingText")
        aTreeDb.ImportData(aWork.CreateThread("Node"), aSrc.ThreadOfDataClass(data))
        aWork = Nothing
        ' One message is shown per node, so copying the checked children reports each one.
        mMsg.MessageOut(aTargetNode.Text & "をコピーしました。", "正常", "")
    End Sub

    Private Sub PasteProc(aFromSetting As TreeDBClass, aPosition As Integer)
        ' Before: entries are pasted in reverse, each before the one just pasted, so copy order is
        ' kept. Copies A, B, C before X give C,X, then B,C,X, then A,B,C,X.
        If aPosition = 0 Then
            Dim KeyList As New List(Of String)
            For Each key As String In aFromSetting.Keys
                KeyList.Add(key)
            Next
            KeyList.Reverse()
            Dim CurrentNode As TreeNode = mContextMenu.TreeNode
            For Each key As String In KeyList
                Call PasteProcSub(aFromSetting.Thread(key), aPosition)
                CurrentNode = CurrentNode.PrevNode
                ' PasteProcSub takes its anchor from mContextMenu.TreeNode, so the anchor is moved
                ' onto the node just pasted before the next entry.
                mContextMenu.TreeNode = CurrentNode
            Next
        ElseIf aPosition = 1 Then
            ' Each After paste lands directly behind CurrentNode, and NextNode then steps onto it.
            ' Copies A, B after X give X,A and then X,A,B.
            Dim CurrentNode As TreeNode = mContextMenu.TreeNode
            For Each key As String In aFromSetting.Keys
                Call PasteProcSub(aFromSetting.Thread(key), aPosition)
                CurrentNode = CurrentNode.NextNode
                mContextMenu.TreeNode = CurrentNode
            Next
        Else
            ' Inner pastes append at the end of the container, so resetting the anchor to the
            ' container each time keeps the copy order.
            Dim CurrentNode As TreeNode = mContextMenu.TreeNode
            For Each key As String In aFromSetting.Keys
                Call PasteProcSub(aFromSetting.Thread(key), aPosition)
                mContextMenu.TreeNode = CurrentNode
            Next
        End If
    End Sub


    Private Sub PasteProcSub(aFromSetting As TreeDBClass, aPosition As Integer)
        ' The anchor's data thread is found by its key path. Inner pastes go into this thread;
        ' before and after pastes go into its parent.
        Dim aPasteLocation As TreeDBClass = mForm.mArrangement2Setting.ThreadOfPath(mTreeCtrlOfSettingList.GetFullPathOfKey(mContextMenu.TreeNode))
        Dim saveload As New TreeViewSaveLoadForTreeDBClass(mForm.tvSettingList2, Nothing)
        Dim aTargetTree As TreeDBClass
        Dim aTargetNode As TreeNode = Nothing

        'バージョンのチェック
        If Not mCopySourceVersion = "" Then
            Dim DestinationVersion As String
            If mForm.mArrangement2Setting.Exists("BasicState") AndAlso mForm.mArrangement2Setting.Thread("BasicState").Exists("Version") Then
                DestinationVersion = mForm.mArrangement2Setting.Thread("BasicState").DataValue("Version")
            Else
                DestinationVersion = "2.0.4.0"
            End If

            ' This check only warns. When CheckVersion returns False, an information message is
            ' shown and the paste continues.
            If CheckVersion(mCopySourceVersion, DestinationVersion) = False Then
                mMsg.MessageOut("コピーした設定のeDocArrangementバージョンより" & Environment.NewLine _
                            & "貼り付け先のeDocArrangementバージョンが古いです。" & Environment.NewLine _
                            & "処理の実行時にエラーが発生する可能性があります。", "MsgBoxInfo", "")
            End If
        End If

        ' The copied entry is turned into the save-string form that InsertLoadString reads, under
        ' the same root name.
        Dim childText = GetSettingText(aFromSetting)

        Dim aDataSaveLoad As New DataSaveLoadForTreeDBClass
        If aPosition = 2 Then
            ' The entry is appended at Count + 1, so after the insert it is the thread numbered
            ' Count. In the view it is added to an empty container, or inserted after the
            ' container's current last child.
            aDataSaveLoad.InsertLoadString(aPasteLocation, childText, "priroRoArrangement2Setting",
                                      aPasteLocation.Count + 1)
            aTargetTree = aPasteLocation.ThreadOfNumber(aPasteLocation.Count)
            If mContextMenu.TreeNode.GetNodeCount(False) = 0 Then
                aTargetNode = mContextMenu.TreeNode
            Else
                aTargetNode = mContextMenu.TreeNode.LastNode
            End If
        Else
            ' The slot is the anchor's number within its parent plus the position. An anchor
            ' numbered 3 gives slot 3 for Before, which pushes the anchor down, and slot 4 for
            ' After.
            Dim aNum As Integer = aPasteLocation.Parent(aPasteLocation.Name) + aPosition
            aDataSaveLoad.InsertLoadString(aPasteLocation.Parent, childText, "priroRoArrangement2Setting",
                                      aPasteLocation.Parent(aPasteLocation.Name) + aPosition)
            aTargetTree = aPasteLocation.Parent.ThreadOfNumber(aNum)
            aTargetNode = mContextMenu.TreeNode
        End If

        ' The view is built from the new thread, relative to aTargetNode, in the mode that matches
        ' the slot used in the store.
        saveload.TreeData = aTargetTree
        If aPosition = 0 Then
            saveload.Load(aTargetNode, TreeViewSaveLoadForTreeDBClass.eCreateMode.Insert, True)
        ElseIf aPosition = 1 Then
            saveload.Load(aTargetNode, TreeViewSaveLoadForTreeDBClass.eCreateMode.InsertAfter, True)
        Else
            If mContextMenu.TreeNode.GetNodeCount(False) = 0 Then
                saveload.Load(aTargetNode, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add, True)
            Else
                saveload.Load(aTargetNode, TreeViewSaveLoadForTreeDBClass.eCreateMode.InsertAfter, True)
            End If
        End If
        ' The new node is found by the new thread's key path, and then it and its descendants are
        ' renamed to avoid clashes.
        RenameNodeText(mTreeCtrlOfSettingList.GetNode(aTargetTree.GetPathOfKey))
    End Sub

    ''' <summary>
    ''' Selects aNode and picks the list its name must be unique in. If the name clashes, it is
    ''' replaced with a numbered unique one. The same is then done for each child, so the selection
    ''' ends on the last node visited.
    ''' </summary>
    Private Sub RenameNodeText(aNode As TreeNode)
        With mTreeCtrlOfSettingList
            mForm.tvSettingList2.SelectedNode = aNode
            Dim NodeType As String = mForm.tvSettingList2.SelectedNode.Tag
            Dim aDicKey As String
            ' Batches and folders are checked under the batch list root, and mail server,
            ' sequential-number and database entries under their own list root. Any other Tag is
            ' checked under the enclosing BatchType node.
            If NodeType = "BatchType" OrElse NodeType = "FolderType" Then
                aDicKey = "BatchListType"
            ElseIf NodeType = "MailServerType" Then
                aDicKey = "MailServerListType"
            ElseIf NodeType = "SequentialNumberType" Then
                aDicKey = "SequentialNumberListType"
            ElseIf NodeType = "DatabaseType" Then
                aDicKey = "DatabaseListType"
            Else
                aDicKey = "BatchType"
            End If
            ' The pattern captures the leading run of non-digit characters; for example, "Copy12"
            ' gives "Copy". The unique numbered name is built from that run.
            Dim aText As String = CommonLibClass.GetStringWithRegEx(mForm.tvSettingList2.SelectedNode.Text, "^([^0-9]+)", System.Text.RegularExpressions.RegexOptions.None)
            Dim aNewText As String = ""
            ''名前の重複チェック
            If .ExistsUniqueTextInAllNode(.GetNode(mContextMenu.TreeNode, aDicKey).Nodes, mForm.tvSettingList2.SelectedNode.Text,
                                          NodeType, mForm.tvSettingList2.SelectedNode) Then
                ' The scope node is looked up from mContextMenu.TreeNode, the paste anchor, and
                ' not from aNode.
                aNewText = .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, aDicKey).Nodes, aText, False, NodeType,
                                                       mForm.tvSettingList2.SelectedNode)
                mForm.tvSettingList2.SelectedNode.Text = aNewText
            End If
        End With
        For Each node As TreeNode In aNode.Nodes
            RenameNodeText(node)
        Next
    End Sub

    ''' <summary>
    ''' Serialises one copied entry: its "Node" data is placed under a single named element of a
    ''' fresh DataClass, ReStructure(1) is applied, and the result is saved as a string.
    ''' </summary>
    Private Function GetSettingText(aSetting As TreeDBClass) As String
        Dim aSaveLoad As New DataSaveLoadClass
        Dim aData As New DataClass
        ' The element name is the stored Tag without "Type", e.g. "LoopFileType" becomes
        ' "LoopFile". The root name "priroRoArrangement2Setting" matches the one InsertLoadString
        ' uses on paste.
        Dim aName = aSetting.Thread("Node").DataValue("Tag").Replace("Type", "")
        ' The stored Tag, not the SettingType written at copy time, decides the element name.
        aSetting.Thread("Node").ThreadOfDataClass(aData.CreateThread(aName))
        aData.ReStructure(1)
        Return aSaveLoad.GetSaveString(aData, "priroRoArrangement2Setting")
    End Function

    ''' <summary>
    ''' Gives each descendant of aTargetNode, depth first, a name unique across the enclosing
    ''' BatchType node of the menu's anchor. Each new name is built from the leading non-digit part
    ''' of the node's current text.
    ''' </summary>
    Private Sub ChangeProcNameInAllNode(aTargetNode As TreeNode)
        For Each aNode As TreeNode In aTargetNode.Nodes
            Dim aText As String = CommonLibClass.GetStringWithRegEx(aNode.Text, "^([^0-9]+)", System.Text.RegularExpressions.RegexOptions.None)
            With mTreeCtrlOfSettingList
                aNode.Text = .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, "BatchType").Nodes, aText, False, "", aNode)
            End With
            ChangeProcNameInAllNode(aNode)
        Next
    End Sub

End Class
