' Drives the tree of settings files and the panels beside it. UpdateFolderTree first describes the
' priroRoArrangement2 and priroRoArrangement branches (Users and AllUsers copies) and each
' configured shared folder as DataClass threads, then TreeViewSaveLoadClass turns them into nodes
' whose Tag strings steer all later behaviour. Selecting a node runs AfterSelect, which offers to
' save the file being left (mCurrentNode) through CheckSaveIniFile; ChangePanel then loads the new
' file into the form's setting objects and snapshots their serialized text, so IsUpdateIniFile can
' detect edits. SaveIniFile and SaveDbFile write the file back, and for the Users/AllUsers copies
' they zip a backup and mirror one copy onto the other. A context menu built per tag copies,
' pastes, deletes, converts, renames and creates files and folders, and a watching.db lock is held
' while a Users/AllUsers db is open.
Option Strict Off
Option Explicit On
Imports priroRoArrangementTool.BelvoRo.VB
Imports Ionic.Zip
Imports System.Text
Public Class AppTreeAndPanelOfIniFile
    Inherits AppBaseTreeAndPanel
    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses below attach to whatever TreeView is assigned
    ''' through TvIniFileList; until then none of the tree handlers run.
    ''' </summary>
    Private WithEvents mTvIniFileList As TreeView
    Private WithEvents mBtnSaveIniFile As Button
    ''' <summary>
    ''' Raises eFindFile for each item a GetFilesWithEvents scan reports. mFileSys_eFindFile reads
    ''' mFolderPath, mFolderTreeData and mRelativePathMode, so those must be set before a scan
    ''' starts.
    ''' </summary>
    Private WithEvents mFileSys As New FileSystemClass
    ''' <summary>
    ''' Menu last built by CreateContextMenuOfIniFileList, or Nothing after a HomeType node. The
    ''' expand and collapse actions work on its TreeNode, which can differ from the current
    ''' selection.
    ''' </summary>
    Private mContextMenu As BelvoRo.VB.priroRoArrangementTool.AppMenuClass
    ''' <summary>
    ''' Node description handed to TreeViewSaveLoadClass: each thread carries ThreadType, Text,
    ''' ImageKey, Tag and IsExpanded values. The code relies on a thread key becoming the node's
    ''' Name, because InitializePanelOfIniFile reads the Users/AllUsers file path back from
    ''' Parent.Name. UpdateSomeFolders replaces this object with a fresh instance.
    ''' </summary>
    Private mFolderTreeData As DataClass
    ''' <summary>
    ''' Root folder of the scan in progress. It is also the key of that folder's FolderTop thread,
    ''' and the base against which eFindFile makes found paths relative.
    ''' </summary>
    Private mFolderPath As String
    ''' <summary>
    ''' Tells SaveDbFile who asked: the save button (button) or the leave-node prompt in
    ''' CheckSaveIniFile (check). Only a button save of a shared-folder db reopens a transaction
    ''' afterwards.
    ''' </summary>
    Public Enum enumCaller
        button = 0
        check = 1
    End Enum
    ''' <summary>
    ''' Node that was selected before the current AfterSelect. It is replaced only after ChangePanel
    ''' has run, so while that handler runs, CheckSaveIniFile still sees the file that is being
    ''' left.
    ''' </summary>
    Private mCurrentNode As TreeNode

    ''' <summary>
    ''' Path of the loaded settings file, set by LoadArrangementSetting or LoadArrangement2Setting.
    ''' The save code compares it by plain string equality against the Users/AllUsers paths to
    ''' decide on backup and mirroring.
    ''' </summary>
    Private mCurrentIniFilePath As String
    Private mArrangementUserIniFilePath As String
    Private mArrangementAllUsersIniFilePath As String
    Private mArrangement2UserIniFilePath As String
    Private mArrangement2AllUsersIniFilePath As String
    ''' <summary>
    ''' Last write time of the ini, read after each load and each save.
    ''' </summary>
    Private mUpdateDateOfIniFile As Date
    ''' <summary>
    ''' Save stamp read from BasicState/設定保存日時 of the open db, or an empty string when the db has no
    ''' BasicState thread.
    ''' </summary>
    Private mUpdateDateOfDbFile As String
    ''' <summary>
    ''' Serialized text of the four ini sections as they were last loaded or saved. IsUpdateIniFile
    ''' compares these with fresh serializations to decide whether there are unsaved edits.
    ''' </summary>
    Private mCurrentIniFileTextOfBasicSet As String
    Private mCurrentIniFileTextOfProcSet As String
    Private mCurrentIniFileTextOfProcPropertySet As String
    Private mCurrentIniFileTextOfDetailSet As String
    ''' <summary>
    ''' Snapshot pair for the db: the serialized global data list, plus the key/Text outline of
    ''' \Home\ built by GetPathStringAllNode.
    ''' </summary>
    Private mCurrentDbFileTextOfGlobalData As String
    Private mCurrentDbFileTextOfSetting As String
    Private mCurrentDbFileRenameFlag As Boolean
    ''' <summary>
    ''' Lock on watching.db taken by CheckStart when a Users/AllUsers db is opened. It is released
    ''' with DoUnlock when that db is saved, left without saving, or deleted.
    ''' </summary>
    Private mLockWatching As LockDbClass
    ''' <summary>
    ''' When True, SetFolderTreeData adds no FolderTop thread and eFindFile places entries at the
    ''' root of mFolderTreeData, so the result can be loaded under an existing node.
    ''' </summary>
    Private mRelativePathMode As Boolean = False
    Public Property RelativePathMode As Boolean
        Get
            Return mRelativePathMode
        End Get
        Set(value As Boolean)
            mRelativePathMode = value
        End Set
    End Property
    ''' <summary>
    ''' The base class receives the form. The TreeView and the save button are supplied later
    ''' through TvIniFileList and BtnSaveIniFile.
    ''' </summary>
    Public Sub New(ByVal aForm As FormMain)
        MyBase.New(aForm)
    End Sub
    ''' <summary>
    ''' Within this class only UpdateSettingFileString2 sets this flag, and it sets it to False. A
    ''' True value makes IsUpdateIniFile report a change even when both snapshots still match.
    ''' </summary>
    Public Property CurrentDbFileRenameFlag As Boolean
        Get
            Return mCurrentDbFileRenameFlag
        End Get
        Set(value As Boolean)
            mCurrentDbFileRenameFlag = value
        End Set
    End Property

    Public Property ArrangementUserIniFilePath As String
        Get
            Return mArrangementUserIniFilePath
        End Get
        Set(value As String)
            mArrangementUserIniFilePath = value
        End Set
    End Property
    Public Property Arrangement2UserIniFilePath As String
        Get
            Return mArrangement2UserIniFilePath
        End Get
        Set(value As String)
            mArrangement2UserIniFilePath = value
        End Set
    End Property
    Public Property CurrentIniFilePath As String
        Get
            Return mCurrentIniFilePath
        End Get
        Set(value As String)
            mCurrentIniFilePath = value
        End Set
    End Property
    Public Property UpdateDateOfIniFile As Date
        Get
            Return mUpdateDateOfIniFile
        End Get
        Set(value As Date)
            mUpdateDateOfIniFile = value
        End Set
    End Property
    Public Property UpdateDateOfDbFile As String
        Get
            Return mUpdateDateOfDbFile
        End Get
        Set(value As String)
            mUpdateDateOfDbFile = value
        End Set
    End Property
    Public Property ArrangementAllUsersIniFilePath As String
        Get
            Return mArrangementAllUsersIniFilePath
        End Get
        Set(value As String)
            mArrangementAllUsersIniFilePath = value
        End Set
    End Property

    Public Property Arrangement2AllUsersIniFilePath As String
        Get
            Return mArrangement2AllUsersIniFilePath
        End Get
        Set(value As String)
            mArrangement2AllUsersIniFilePath = value
        End Set
    End Property
    Public WriteOnly Property TvIniFileList As TreeView
        Set(value As TreeView)
            mTvIniFileList = value
        End Set
    End Property
    Public WriteOnly Property BtnSaveIniFile As Button
        Set(value As Button)
            mBtnSaveIniFile = value
        End Set
    End Property
    ''' <summary>
    ''' Expands every node in aTreeNode's subtree whose Text is one of the two settings file names,
    ''' together with all its ancestors up to aTopNode. Each settings file becomes visible, and
    ''' other folders keep their state.
    ''' </summary>
    Private Sub ExpandInIniFile(ByVal aTopNode As TreeNode, ByVal aTreeNode As TreeNode)
        'フォルダツリーの展開
        If aTreeNode.Text = "priroRoArrangement.ini" OrElse aTreeNode.Text = "priroRoArrangement2.db" Then
            ExpandParentNode(aTopNode, aTreeNode)
        End If
        For Each tNode As TreeNode In aTreeNode.Nodes
            ExpandInIniFile(aTopNode, tNode)
        Next
    End Sub

    ''' <summary>
    ''' Walks up through Parent, expanding each node, and stops when it reaches aTopNode by
    ''' reference. aTreeNode must therefore be aTopNode or one of its descendants.
    ''' </summary>
    Private Sub ExpandParentNode(ByVal aTopNode As TreeNode, ByVal aTreeNode As TreeNode)
        aTreeNode.Expand()
        If Not (aTopNode Is aTreeNode) Then
            ExpandParentNode(aTopNode, aTreeNode.Parent)
        End If
    End Sub

    Private Sub TvIniFileList_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles mTvIniFileList.KeyUp
        Try
            Dim tTree As TreeView = CType(sender, TreeView)

            ' F2 starts an in-place rename only for Folder nodes; top folders, the Users/AllUsers
            ' entries and files keep their names.
            If e.KeyCode = Keys.F2 Then
                If tTree.SelectedNode IsNot Nothing Then
                    If tTree.SelectedNode.Tag = "Folder" Then
                        '名前変更
                        tTree.SelectedNode.BeginEdit()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
    Private Sub TvIniFileList_BeforeLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles mTvIniFileList.BeforeLabelEdit
        Try
            ' Every listed tag cancels the edit. Only Folder nodes, and nodes whose Tag matches
            ' none of the cases (Case Else returns without cancelling), stay editable. The cases
            ' that cancel without Return end the same way, because nothing follows the Select.
            Select Case e.Node.Tag
                Case "priroRoArrangement"
                    e.CancelEdit = True
                    Return
                Case "Top"
                    e.CancelEdit = True
                    Return
                Case "AllUsers", "Users"
                    e.CancelEdit = True
                Case "Error"
                    e.CancelEdit = True
                    Return
                Case "Users_priroRoArrangement.ini", "AllUsers_priroRoArrangement.ini", "Users_priroRoArrangement2.db", "AllUsers_priroRoArrangement2.db"
                    e.CancelEdit = True
                    Return
                Case "FolderTop"
                    e.CancelEdit = True
                    Return
                Case "Folder"
                Case "priroRoArrangement.ini", "priroRoArrangement2.db"
                    e.CancelEdit = True
                Case Else
                    Return
            End Select
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub TvIniFileList_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles mTvIniFileList.AfterLabelEdit
        Try
            Dim aOldPath As String
            Dim aNewPath As String
            If e.Node Is Nothing Then
                Return
            End If
            ' Read before the label changes, so this is the folder's current path on disk.
            aOldPath = GetPath(e.Node)
            ' A Nothing or empty label means there is nothing to rename to, so the edit is
            ' cancelled and the old text stays.
            If e.Label Is Nothing OrElse e.Label = "" Then
                e.CancelEdit = True
                Return
            End If
            ' The tree can be stale. If the folder was moved or removed outside the tool, the
            ' rename is refused and the label reverts.
            If Not IO.Directory.Exists(aOldPath) Then
                mMsg.MessageOut("フォルダパスが変更されています。再読込してください。", "MsgBoxErr", "")
                e.CancelEdit = True
                Return
            End If
            ' The greedy regex keeps everything up to the last backslash, which is the parent
            ' folder, and the new label is joined to it. Example: C:\Share\Old renamed to New
            ' gives C:\Share\New. Path.Combine yields the same result whether or not the match
            ' keeps the trailing backslash.
            aNewPath = IO.Path.Combine(CommonLibClass.GetStringWithRegEx(aOldPath, "^(.+)\\", System.Text.RegularExpressions.RegexOptions.None), e.Label)
            IO.Directory.Move(aOldPath, aNewPath)
            ' The node's Text still holds the old label here; it takes the new one after this
            ' handler.
            e.Node.Name = e.Label
        Catch ex As Exception
            ' Any failure, such as a target name that already exists, is shown, and the edit is
            ' cancelled so the label stays in step with the disk.
            mMsg.MessageOut(ex.Message, "MsgBoxErr", "")
            e.CancelEdit = True
        End Try
    End Sub


    ''' <summary>
    ''' The file saved is the one behind mCurrentNode. Its tag picks the ini or db path, and any
    ''' other tag saves nothing.
    ''' </summary>
    Private Sub BtnSaveIniFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mBtnSaveIniFile.Click
        Try
            ' The tree is disabled during the save so a click cannot change the selection
            ' mid-save; both the normal path and the Catch enable it again.
            mForm.tvIniFileList.Enabled = False
            If Me.mCurrentNode.Tag = "priroRoArrangement.ini" OrElse _
                Me.mCurrentNode.Tag = "Users_priroRoArrangement.ini" OrElse _
                Me.mCurrentNode.Tag = "AllUsers_priroRoArrangement.ini" Then
                SaveIniFile()
            ElseIf Me.mCurrentNode.Tag = "priroRoArrangement2.db" OrElse _
                Me.mCurrentNode.Tag = "Users_priroRoArrangement2.db" OrElse _
                Me.mCurrentNode.Tag = "AllUsers_priroRoArrangement2.db" Then
                SaveDbFile(enumCaller.button)
            End If
            mForm.tvIniFileList.Enabled = True
        Catch ex As Exception
            mForm.tvIniFileList.Enabled = True
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub TvIniFileList_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mTvIniFileList.MouseClick
        Try
            '右クリック時はカーソルがノードにない場合無視する
            If Not (mTvIniFileList.HitTest(e.Location).Location = TreeViewHitTestLocations.Label) Then
                Exit Sub
            End If
            '右クリックしたノードをアクティブにする
            mTvIniFileList.SelectedNode = mTvIniFileList.GetNodeAt(e.X, e.Y)
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                ' A menu already on screen is left alone. Otherwise the menu is rebuilt for the
                ' clicked node, attached to the tree and shown at the cursor.
                If mContextMenu Is Nothing Or (mContextMenu IsNot Nothing AndAlso mContextMenu.IsShowing = False) Then
                    CreateContextMenuOfIniFileList(mTvIniFileList.SelectedNode, "MouseClick")
                    mTvIniFileList.ContextMenuStrip = mContextMenu.ContextMenuStrip
                    mContextMenu.ContextMenuStrip.Show(mTvIniFileList, New Point(e.X, e.Y))
                End If

            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub TvIniFileList_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles mTvIniFileList.AfterSelect
        Try
            ' The panel is hidden and DoEvents lets the status text and the hidden panel paint
            ' before the slow load that follows.
            mMsg.MessageOut("読み込み中...", "SBar", "")
            mForm.panelIniFile.Visible = False
            Application.DoEvents()
            ' mCurrentNode still refers to the node being left. Only if it was a settings file
            ' that still exists does this save the global tree setting, ask about unsaved edits
            ' and store the tvSettingList layout.
            If mCurrentNode IsNot Nothing Then
                If mCurrentIniFilePath IsNot Nothing Then
                    If System.IO.File.Exists(mCurrentIniFilePath) Then
                        If mCurrentNode.Tag = "priroRoArrangement.ini" OrElse
                            mCurrentNode.Tag = "Users_priroRoArrangement.ini" OrElse
                            mCurrentNode.Tag = "AllUsers_priroRoArrangement.ini" OrElse
                            mCurrentNode.Tag = "priroRoArrangement2.db" OrElse
                            mCurrentNode.Tag = "Users_priroRoArrangement2.db" OrElse
                            mCurrentNode.Tag = "AllUsers_priroRoArrangement2.db" Then
                            mForm.AppTreeAndPanelOfGlobalData.SaveGlobalTreeSetting()
                            CheckSaveIniFile()
                            If mForm.mCurrentGlobalDataLocalSetting IsNot Nothing Then
                                ' The LocalSetting of the file being left receives tvSettingList's
                                ' expanded nodes and its selection, keyed by tab-separated node
                                ' paths, for InitializePanelOfIniFile to restore later.
                                Dim aLink As New TreeViewSaveLoadForTreeDBClass(mForm.tvSettingList, mForm.mCurrentGlobalDataLocalSetting.CreateThread("tvSettingList_Expanded"))
                                gConfigInfo.BeginTransaction()
                                aLink.SaveTreeViewExpanded(mForm.tvSettingList.Nodes, vbTab)
                                gConfigInfo.Commit()
                                gConfigInfo.CloseTemporarily()
                                aLink.SaveSelectedNode(vbTab)
                            End If
                        End If
                    End If
                End If
            End If
            ' Runs on every selection change, folder nodes included, so the global data panel is
            ' saved and reset before the new node is shown.
            mForm.AppTreeAndPanelOfGlobalData.SaveGlobalDataPanel()
            mForm.AppTreeAndPanelOfGlobalData.InitializeGlobalDataTreeAndPanel()

            ' Each kind of settings file has its own setting panel object and tab page: ini nodes
            ' show tab page 2 and hide tab page 3, and db nodes do the reverse. Other nodes leave
            ' the tabs as they were.
            If e.Node.Tag = "priroRoArrangement.ini" OrElse
                e.Node.Tag = "Users_priroRoArrangement.ini" OrElse
                e.Node.Tag = "AllUsers_priroRoArrangement.ini" Then
                mForm.AppTreeAndPanelSetting.InitializeSettingListTreeAndPanel()
                mForm.TabPageManager.ChangeTabPageVisible(2, True)
                mForm.TabPageManager.ChangeTabPageVisible(3, False)
            ElseIf e.Node.Tag = "priroRoArrangement2.db" OrElse
                e.Node.Tag = "Users_priroRoArrangement2.db" OrElse
                e.Node.Tag = "AllUsers_priroRoArrangement2.db" Then
                mForm.AppTreeAndPanelSetting2.InitializeSettingListTreeAndPanel()
                mForm.TabPageManager.ChangeTabPageVisible(2, False)
                mForm.TabPageManager.ChangeTabPageVisible(3, True)
            End If
            mForm.AppTreeAndPanelOfGlobalData.CurrentNodeOfIniFile = e.Node

            ' ChangePanel opens the new node's file before mCurrentNode moves. From here on, the
            ' next selection change treats e.Node as the node being left.
            ChangePanel(e.Node)
            mCurrentNode = e.Node

            ' Only the Users/AllUsers copies are compared, because a save mirrors one onto the
            ' other; a mismatch only shows a warning.
            If mCurrentNode.Tag = "Users_priroRoArrangement.ini" OrElse
               mCurrentNode.Tag = "AllUsers_priroRoArrangement.ini" Then
                '設定ファイル(ini)の更新日時を比較
                CheckUpdateDateOfIniFileForUsersAndAllUsers()
            End If
            If mCurrentNode.Tag = "Users_priroRoArrangement2.db" OrElse
               mCurrentNode.Tag = "AllUsers_priroRoArrangement2.db" Then
                '設定保存日時を比較
                CheckUpdateDateOfDbFileForUsersAndAllUsers()
            End If
            ' Assigning ContextMenuStrip here lets the control's own context-menu handling show a
            ' menu that matches the new selection. When no menu was built, the strip is cleared.
            If mContextMenu Is Nothing Or (mContextMenu IsNot Nothing AndAlso mContextMenu.IsShowing = False) Then
                CreateContextMenuOfIniFileList(mTvIniFileList.SelectedNode, "AfterSelect")
                If mContextMenu IsNot Nothing Then
                    mTvIniFileList.ContextMenuStrip = mContextMenu.ContextMenuStrip
                Else
                    mTvIniFileList.ContextMenuStrip = Nothing
                End If
                mTvIniFileList.Focus()
            End If

        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the whole tree from scratch: the priroRoArrangement2 branch first, then the
    ''' priroRoArrangement branch, then one FolderTop node per non-blank line of txtIniFileFolder.
    ''' Without a "Setting" thread it returns before Nodes.Clear, so the existing tree stays as it
    ''' was.
    ''' </summary>
    Public Sub UpdateFolderTree()
        Try
            If gConfig.Exists("Setting") = False Then
                Exit Sub
            End If
            mMsg.MessageOut("フォルダを検索中です。", "SBar", "")
            mForm.Refresh()
            ''''フォルダツリー
            Dim vSplit As New SplitClass
            mTvIniFileList.Nodes.Clear()
            ' One folder per line, ended by CRLF or (as Mono's TextBox types it) LF alone; blank
            ' lines are skipped below.
            vSplit.SplitD(gConfig.Thread("Setting").Thread("txtIniFileFolder").DataValue("Text").Replace(vbCrLf, vbLf), vbLf)
            ' The data is first collected in mFolderTreeData and loaded into the tree in one call
            ' near the end.
            Dim aFolderTree As New TreeViewSaveLoadClass(mTvIniFileList)

            mFolderTreeData = New DataClass
            Dim vHome As DataClass
            vHome = mFolderTreeData.CreateThread("priroRoArrangement2")
            vHome.AddData("Node", "ThreadType")
            vHome.AddData("priroRoArrangement2", "Text")
            vHome.AddData("priroRoArrangement16", "ImageKey")
            vHome.AddData("priroRoArrangement2", "Tag")
            vHome.AddData("priroRoArrangement16", "SelectedImageKey")
            vHome.AddData("priroRoArrangement16", "StateImageKey")
            vHome.AddData("True", "IsExpanded")
            ' The Users folder thread is keyed by the full db file path, not by a folder name.
            ' InitializePanelOfIniFile later reads this path from the file node's Parent.Name to
            ' find priroRoArrTool.db beside the file.
            If System.IO.File.Exists(mArrangement2UserIniFilePath) Then
                Dim vUserFolder As DataClass
                vUserFolder = vHome.CreateThread(mArrangement2UserIniFilePath)
                vUserFolder.AddData("Node", "ThreadType")
                vUserFolder.AddData("Users", "Text")
                vUserFolder.AddData("FolderClose16", "ImageKey")
                vUserFolder.AddData("Users", "Tag")
                vUserFolder.AddData("FolderClose16", "SelectedImageKey")
                vUserFolder.AddData("FolderClose16", "StateImageKey")
                vUserFolder.AddData("True", "IsExpanded")
                Dim vUserFile1 As DataClass
                vUserFile1 = vUserFolder.CreateThread("priroRoArrangement2.db")
                vUserFile1.AddData("Node", "ThreadType")
                vUserFile1.AddData("priroRoArrangement2.db", "Text")
                vUserFile1.AddData("WritePaper16", "ImageKey")
                vUserFile1.AddData("Users_priroRoArrangement2.db", "Tag")
                vUserFile1.AddData("WritePaper16", "SelectedImageKey")
                vUserFile1.AddData("WritePaper16", "StateImageKey")
                vUserFile1.AddData("True", "IsExpanded")
            Else
                Dim vUserFile1 As DataClass
                vUserFile1 = vHome.CreateThread("priroRoArrangement2.db")
                vUserFile1.AddData("Node", "ThreadType")
                vUserFile1.AddData("priroRoArrangement2.dbが見つかりません。", "Text")
                vUserFile1.AddData("Error16", "ImageKey")
                vUserFile1.AddData("Error", "Tag")
                vUserFile1.AddData("Error16", "SelectedImageKey")
                vUserFile1.AddData("Error16", "StateImageKey")
                vUserFile1.AddData("True", "IsExpanded")
            End If

            If System.IO.File.Exists(mArrangement2AllUsersIniFilePath) Then
                Dim vAllUsersFolder As DataClass
                vAllUsersFolder = vHome.CreateThread(mArrangement2AllUsersIniFilePath)
                vAllUsersFolder.AddData("Node", "ThreadType")
                vAllUsersFolder.AddData("AllUsers", "Text")
                vAllUsersFolder.AddData("FolderClose16", "ImageKey")
                vAllUsersFolder.AddData("AllUsers", "Tag")
                vAllUsersFolder.AddData("FolderClose16", "SelectedImageKey")
                vAllUsersFolder.AddData("FolderClose16", "StateImageKey")
                vAllUsersFolder.AddData("True", "IsExpanded")
                Dim vAllUsersFile1 As DataClass
                vAllUsersFile1 = vAllUsersFolder.CreateThread("priroRoArrangement2.db")
                vAllUsersFile1.AddData("Node", "ThreadType")
                vAllUsersFile1.AddData("priroRoArrangement2.db", "Text")
                vAllUsersFile1.AddData("WritePaper16", "ImageKey")
                vAllUsersFile1.AddData("AllUsers_priroRoArrangement2.db", "Tag")
                vAllUsersFile1.AddData("WritePaper16", "SelectedImageKey")
                vAllUsersFile1.AddData("WritePaper16", "StateImageKey")
                vAllUsersFile1.AddData("True", "IsExpanded")
            End If


            vHome = Nothing

            'ini用フォルダツリーデータ
            Dim vHome2 As DataClass
            ' The ini branch repeats the same pattern with the ini paths and tags: folder threads
            ' keyed by file path, and an Error node when the Users ini is missing.
            vHome2 = mFolderTreeData.CreateThread("priroRoArrangement")
            vHome2.AddData("Node", "ThreadType")
            vHome2.AddData("priroRoArrangement", "Text")
            vHome2.AddData("priroRoArrangement16", "ImageKey")
            vHome2.AddData("priroRoArrangement", "Tag")
            vHome2.AddData("priroRoArrangement16", "SelectedImageKey")
            vHome2.AddData("priroRoArrangement16", "StateImageKey")
            vHome2.AddData("True", "IsExpanded")
            If System.IO.File.Exists(mArrangementUserIniFilePath) Then
                Dim vUserFolder As DataClass
                vUserFolder = vHome2.CreateThread(mArrangementUserIniFilePath)
                vUserFolder.AddData("Node", "ThreadType")
                vUserFolder.AddData("Users", "Text")
                vUserFolder.AddData("FolderClose16", "ImageKey")
                vUserFolder.AddData("Users", "Tag")
                vUserFolder.AddData("FolderClose16", "SelectedImageKey")
                vUserFolder.AddData("FolderClose16", "StateImageKey")
                vUserFolder.AddData("True", "IsExpanded")
                Dim vUserFile1 As DataClass
                vUserFile1 = vUserFolder.CreateThread("priroRoArrangement.ini")
                vUserFile1.AddData("Node", "ThreadType")
                vUserFile1.AddData("priroRoArrangement.ini", "Text")
                vUserFile1.AddData("WritePaper16", "ImageKey")
                vUserFile1.AddData("Users_priroRoArrangement.ini", "Tag")
                vUserFile1.AddData("WritePaper16", "SelectedImageKey")
                vUserFile1.AddData("WritePaper16", "StateImageKey")
                vUserFile1.AddData("True", "IsExpanded")
            Else
                Dim vUserFile1 As DataClass
                vUserFile1 = vHome2.CreateThread("priroRoArrangement.ini")
                vUserFile1.AddData("Node", "ThreadType")
                vUserFile1.AddData("priroRoArrangement.iniが見つかりません。", "Text")
                vUserFile1.AddData("Error16", "ImageKey")
                vUserFile1.AddData("Error", "Tag")
                vUserFile1.AddData("Error16", "SelectedImageKey")
                vUserFile1.AddData("Error16", "StateImageKey")
                vUserFile1.AddData("True", "IsExpanded")
            End If

            If System.IO.File.Exists(mArrangementAllUsersIniFilePath) Then
                Dim vAllUsersFolder As DataClass
                vAllUsersFolder = vHome2.CreateThread(mArrangementAllUsersIniFilePath)
                vAllUsersFolder.AddData("Node", "ThreadType")
                vAllUsersFolder.AddData("AllUsers", "Text")
                vAllUsersFolder.AddData("FolderClose16", "ImageKey")
                vAllUsersFolder.AddData("AllUsers", "Tag")
                vAllUsersFolder.AddData("FolderClose16", "SelectedImageKey")
                vAllUsersFolder.AddData("FolderClose16", "StateImageKey")
                vAllUsersFolder.AddData("True", "IsExpanded")
                Dim vAllUsersFile1 As DataClass
                vAllUsersFile1 = vAllUsersFolder.CreateThread("priroRoArrangement.ini")
                vAllUsersFile1.AddData("Node", "ThreadType")
                vAllUsersFile1.AddData("priroRoArrangement.ini", "Text")
                vAllUsersFile1.AddData("WritePaper16", "ImageKey")
                vAllUsersFile1.AddData("AllUsers_priroRoArrangement.ini", "Tag")
                vAllUsersFile1.AddData("WritePaper16", "SelectedImageKey")
                vAllUsersFile1.AddData("WritePaper16", "StateImageKey")
                vAllUsersFile1.AddData("True", "IsExpanded")
            End If

            vHome2 = Nothing
            'フォルダデータの作成
            For Each vKEY As String In vSplit.Data.Key
                Try
                    mFolderPath = vSplit.Data.DataValue(vKEY)
                    If Trim(mFolderPath) = "" Then
                    Else
                        SetFolderTreeData()
                    End If
                Catch ex As Exception
                    mMsg.MessageOut("設定ファイルで指定されたフォルダ(" + mFolderPath + ")が読み込めません。", "エラー", "")
                End Try
            Next

            aFolderTree.TreeData = mFolderTreeData
            ' Everything is loaded at the root (Nothing) in Add mode once all branches are
            ' described.
            aFolderTree.Load(Nothing, TreeViewSaveLoadClass.eCreateMode.Add, False)
            Dim aLink As TreeViewSaveLoadForTreeDBClass
            aLink = New TreeViewSaveLoadForTreeDBClass(mTvIniFileList, gConfigInfo.CreateThread("tvIniFileList_Expanded"))
            ' Node paths are joined with a tab, so a FolderTop text such as C:\Share, which
            ' contains backslashes, stays a single path segment.
            aLink.TreeView.PathSeparator = vbTab
            ' This is the same stored thread that aLink restores the expansion from afterwards.
            Dim vThread As TreeDBClass = gConfigInfo.CreateThread("tvIniFileList_Expanded")

            '旧方式の場合、フォルダツリーの展開を再設定
            For Each aKey As String In vThread.Keys
                Dim tNode As TreeNode = aLink.GetNodeFromPath(aKey)
                If tNode IsNot Nothing Then
                    If vThread.DataValue(aKey) = "True" Then
                        Dim vPath As String = System.Text.RegularExpressions.Regex.Replace(aKey, "^\t", "")
                        vPath = System.Text.RegularExpressions.Regex.Replace(vPath, "\t", "\")
                        If System.IO.Directory.Exists(vPath) Then
                            ' RelativePathMode is on only around this call, so the entries load
                            ' directly beneath tNode without a second top folder node.
                            RelativePathMode = True
                            UpdateSomeFolders(vPath, tNode)
                            RelativePathMode = False
                        End If
                    End If
                End If
            Next
            vThread = Nothing
            ' Expansion and selection are restored last, once every node they can refer to exists.
            aLink.LoadTreeViewExpanded(vbTab)
            aLink.LoadSelectedNode(vbTab)
            mMsg.MessageOut("", "SBar", "")
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rescans aPath, adds what it finds beneath aNode, then expands all of aNode; nothing happens
    ''' when aPath is an existing file. With RelativePathMode False the scan would also add a
    ''' FolderTop node for aPath under aNode, which is why UpdateFolderTree switches the mode on
    ''' first. mFolderTreeData is replaced, so the earlier tree description is gone afterwards.
    ''' </summary>
    Public Sub UpdateSomeFolders(ByVal aPath As String, ByVal aNode As TreeNode)
        If (System.IO.File.Exists(aPath) = False) Then
            Dim vFolderTree As New TreeViewSaveLoadClass(mTvIniFileList)

            mFolderTreeData = New DataClass
            Try
                mFolderPath = aPath
                If Trim(mFolderPath) = "" Then
                Else
                    SetFolderTreeData()
                End If
            Catch ex As Exception
                mMsg.MessageOut("設定ファイルで指定されたフォルダ(" + mFolderPath + ")が読み込めません。", "エラー", "")
            End Try

            vFolderTree.TreeData = mFolderTreeData
            vFolderTree.Load(aNode, TreeViewSaveLoadClass.eCreateMode.Add, True)
            aNode.ExpandAll()
        End If
    End Sub
    ''' <summary>
    ''' Two scans of mFolderPath feed eFindFile. The first lists folders only, with their
    ''' attributes, so every folder node exists. The second lists only files named
    ''' priroRoArrangement.ini or priroRoArrangement2.db, with the semicolon separating the two
    ''' patterns. Outside relative mode, a FolderTop thread keyed by mFolderPath is created first,
    ''' and eFindFile places everything under it.
    ''' </summary>
    Private Sub SetFolderTreeData()
        If mRelativePathMode = False Then
            Dim vFolder As DataClass
            vFolder = mFolderTreeData.CreateThread(mFolderPath)
            vFolder.AddData("Node", "ThreadType")
            vFolder.AddData(mFolderPath, "Text")
            vFolder.AddData("FolderClose16", "ImageKey")
            vFolder.AddData("FolderTop", "Tag")
            vFolder.AddData("FolderClose16", "SelectedImageKey")
            vFolder.AddData("FolderClose16", "StateImageKey")
            vFolder.AddData("True", "IsExpanded")
        End If
        '''ファイルノードの作成
        With mFileSys
            .FindOption = FileSystemClass.eFindOption.Folder Or FileSystemClass.eFindOption.Attribute
            .WithOutFile = True
            .GetFilesWithEvents(mFolderPath, "*")
        End With

        '''サブフォルダ作成
        With mFileSys
            .FindOption = FileSystemClass.eFindOption.Attribute
            .WithOutFile = False
            .GetFilesWithEvents(mFolderPath, "priroRoArrangement.ini;priroRoArrangement2.db")
        End With
    End Sub
    ''' <summary>
    ''' Places each found item in mFolderTreeData under the path that GetDifference derives from
    ''' aPath and mFolderPath. CreateThreadOfPath with Name keys follows that path, so nested items
    ''' end up as nested threads.
    ''' </summary>
    Private Sub mFileSys_eFindFile(ByRef vFileName As String, vFolderName As String) Handles mFileSys.eFindFile
        Dim aPath As String = IO.Path.Combine(vFolderName, vFileName)
        Dim aFilePath As String = GetDifference(aPath, mFolderPath)
        Dim vDb As DataClass
        If mRelativePathMode = True Then
            vDb = mFolderTreeData.CreateThreadOfPath(aFilePath, DataClass.eKeyType.Name)
        Else
            vDb = mFolderTreeData.CreateThread(mFolderPath).CreateThreadOfPath(aFilePath, DataClass.eKeyType.Name)
        End If
        ' mFileSys.Attribute is the current item's attribute, which is available because both
        ' scans request eFindOption.Attribute. Directories become collapsed Folder nodes, and
        ' anything else becomes an expanded file node.
        If (mFileSys.Attribute And FileAttribute.Directory) = FileAttribute.Directory Then
            vDb.AddData("Node", "ThreadType")
            vDb.AddData(vFileName, "Text")
            vDb.AddData("FolderClose16", "ImageKey")
            vDb.AddData("Folder", "Tag")
            vDb.AddData("FolderClose16", "SelectedImageKey")
            vDb.AddData("FolderClose16", "StateImageKey")
            vDb.AddData("False", "IsExpanded")

        Else
            vDb.AddData("Node", "ThreadType")
            vDb.AddData(vFileName, "Text")
            vDb.AddData("WritePaper16", "ImageKey")
            ' A file node's Tag is its bare file name, "priroRoArrangement.ini" or
            ' "priroRoArrangement2.db". These are the tag values the selection, save and menu code
            ' test for shared-folder files.
            vDb.AddData(vFileName, "Tag")
            vDb.AddData("WritePaper16", "SelectedImageKey")
            vDb.AddData("WritePaper16", "StateImageKey")
            vDb.AddData("True", "IsExpanded")

        End If

    End Sub
    ''' <summary>
    ''' Offers to save the file behind mCurrentNode before the selection moves. IsUpdateIniFile
    ''' returns False when there are unsaved edits. A Yes saves and returns at once, leaving the
    ''' lock and the closing of the file to the save method.
    ''' </summary>
    Public Sub CheckSaveIniFile()
        If Me.mCurrentNode Is Nothing Then Exit Sub
        If Me.IsUpdateIniFile() = False Then
            mForm.mActivateCancel = True
            mMsg.MessageOut("設定ファイルに変更内容を保存しますか？", "MsgBoxYesNo", "")
            mForm.mActivateCancel = False
            If mMsg.MessageBoxResult = MsgBoxResult.Yes Then
                If Me.mCurrentNode.Tag = "priroRoArrangement.ini" OrElse _
                    Me.mCurrentNode.Tag = "Users_priroRoArrangement.ini" OrElse _
                    Me.mCurrentNode.Tag = "AllUsers_priroRoArrangement.ini" Then
                    SaveIniFile()
                ElseIf Me.mCurrentNode.Tag = "priroRoArrangement2.db" OrElse _
                    Me.mCurrentNode.Tag = "Users_priroRoArrangement2.db" OrElse _
                    Me.mCurrentNode.Tag = "AllUsers_priroRoArrangement2.db" Then
                    SaveDbFile(enumCaller.check)
                End If
                Exit Sub
            End If
        End If
        ' Reached on No, or when nothing changed. For a db, the watching lock is dropped and the
        ' open transaction is rolled back and closed, so unsaved db edits are discarded. An ini
        ' needs nothing here, because the next ini selection loads fresh DataClass objects from
        ' disk.
        If Me.mCurrentNode.Tag = "priroRoArrangement2.db" OrElse _
            Me.mCurrentNode.Tag = "Users_priroRoArrangement2.db" OrElse _
            Me.mCurrentNode.Tag = "AllUsers_priroRoArrangement2.db" Then
            If mLockWatching IsNot Nothing Then
                mLockWatching.DoUnlock()
            End If
            If mForm.mArrangement2Setting IsNot Nothing Then
                mForm.mArrangement2Setting.Rollback()
                mForm.mArrangement2Setting.CloseTemporarily()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes tvSettingList2 back into mArrangement2Setting, stamps BasicState/設定保存日時 with the
    ''' current time in the yyyy/MM/dd HH:mm:ss ff pattern, then commits and closes. For the
    ''' Users/AllUsers files, CheckProcess2 must pass first (otherwise nothing is saved), a zip
    ''' backup is taken, the watching lock is released and the saved file is mirrored onto the other
    ''' copy.
    ''' </summary>
    Private Sub SaveDbFile( _
      ByVal aCaller As enumCaller)
        If mCurrentIniFilePath = mArrangement2UserIniFilePath OrElse mCurrentIniFilePath = mArrangement2AllUsersIniFilePath Then

            If CheckProcess2() = False Then
            Else
                BackupDbFile(mCurrentIniFilePath)
                Dim vDb As New TreeViewSaveLoadForTreeDBClass(mForm.tvSettingList2, Nothing)
                vDb.TreeData = mForm.mArrangement2Setting
                vDb.Save(Nothing)
                Dim vThread As TreeDBClass = mForm.mArrangement2Setting.Thread("BasicState")
                Dim vUpdateDate As String = CommonLibClass.FormatEx(Now(), "yyyy/MM/dd HH:mm:ss ff")
                ' The stamp is stored inside the db, so the mirrored copy carries the same value,
                ' and that value is what CheckUpdateDateOfDbFileForUsersAndAllUsers compares.
                vThread.AddData(vUpdateDate, "設定保存日時")
                mForm.AppTreeAndPanelOfIniFile.UpdateDateOfDbFile = vUpdateDate
                mForm.mArrangement2Setting.Commit()
                mForm.mArrangement2Setting.CloseTemporarily()

                If mLockWatching IsNot Nothing Then
                    mLockWatching.DoUnlock()
                End If

                ' The snapshot is taken after Commit, so a later IsUpdateIniFile sees the saved
                ' state as unchanged.
                UpdateSettingFileString2()
                mMsg.MessageOut("設定ファイルを保存しました。" & "(" & mCurrentIniFilePath & ")", "正常", "")
                ' Users is copied to AllUsers only when the AllUsers file exists, while AllUsers
                ' overwrites Users regardless. Each target is deleted before the copy.
                If mCurrentIniFilePath = mArrangement2UserIniFilePath Then
                    'userの場合allusersにもコピー
                    If System.IO.File.Exists(mArrangement2AllUsersIniFilePath) Then
                        FileSystemClass.DeleteFile(mArrangement2AllUsersIniFilePath, 5)
                        FileSystemClass.CopyFile(mArrangement2UserIniFilePath, mArrangement2AllUsersIniFilePath, 5)
                        mMsg.MessageOut("Usersの設定ファイルをAll Usersの設定ファイルに上書きコピーしました。" & "(" & mArrangement2UserIniFilePath & " → " & mArrangement2AllUsersIniFilePath & ")", "正常", "")
                    End If
                Else
                    'allusersの場合userにもコピー
                    FileSystemClass.DeleteFile(mArrangement2UserIniFilePath, 5)
                    FileSystemClass.CopyFile(mArrangement2AllUsersIniFilePath, mArrangement2UserIniFilePath, 5)
                    mMsg.MessageOut("All Usersの設定ファイルをUsersの設定ファイルに上書きコピーしました。" & "(" & mArrangement2AllUsersIniFilePath & " → " & mArrangement2UserIniFilePath & ")", "正常", "")
                End If
            End If
            Exit Sub
        End If

        ' A shared-folder db is saved in place, with no backup and no mirroring.
        Dim vDb2 As New TreeViewSaveLoadForTreeDBClass(mForm.tvSettingList2, Nothing)
        vDb2.TreeData = mForm.mArrangement2Setting
        vDb2.Save(Nothing)
        Dim vThread2 As TreeDBClass = mForm.mArrangement2Setting.Thread("BasicState")
        Dim vUpdateDate2 As String = CommonLibClass.FormatEx(Now(), "yyyy/MM/dd HH:mm:ss ff")
        vThread2.AddData(vUpdateDate2, "設定保存日時")
        mForm.AppTreeAndPanelOfIniFile.UpdateDateOfDbFile = vUpdateDate2
        mForm.mArrangement2Setting.Commit()
        mForm.mArrangement2Setting.CloseTemporarily()
        ' After a button save the transaction is opened again, so editing can continue while the
        ' node stays selected. When the call comes from CheckSaveIniFile the selection is leaving,
        ' so the db stays closed.
        If mForm.tvIniFileList.SelectedNode.Tag = "priroRoArrangement2.db" AndAlso aCaller = enumCaller.button Then
            mForm.mArrangement2Setting.BeginTransaction()
        End If

        UpdateSettingFileString2()
        mMsg.MessageOut("設定ファイルを保存しました。" & "(" & mCurrentIniFilePath & ")", "正常", "")

    End Sub

    ''' <summary>
    ''' Saves all four ini sections to mCurrentIniFilePath. For the Users/AllUsers files,
    ''' CheckProcess must pass first, a zip backup is taken, and the saved file then overwrites the
    ''' other copy (Users onto AllUsers only if AllUsers exists). Shared-folder ini files are only
    ''' saved.
    ''' </summary>
    Private Sub SaveIniFile()
        If mCurrentIniFilePath = mArrangementUserIniFilePath OrElse mCurrentIniFilePath = mArrangementAllUsersIniFilePath Then

            If CheckProcess() = False Then
            Else
                BackupIniFile(mCurrentIniFilePath)
                ' The dictionary's keys choose which sections are written; its values are never
                ' read.
                SaveArrangementSetting(mCurrentIniFilePath, New Dictionary(Of String, String) From {{"BasicSet", ""}, {"ProcSet", ""}, {"ProcPropertySet", ""}, {"DetailSet", ""}})
                mMsg.MessageOut("設定ファイルを保存しました。" & "(" & mCurrentIniFilePath & ")", "正常", "")
                If mCurrentIniFilePath = mArrangementUserIniFilePath Then
                    'userの場合allusersにもコピー
                    If System.IO.File.Exists(mArrangementAllUsersIniFilePath) Then
                        FileSystemClass.DeleteFile(mArrangementAllUsersIniFilePath, 5)
                        FileSystemClass.CopyFile(mArrangementUserIniFilePath, mArrangementAllUsersIniFilePath, 5)
                        mMsg.MessageOut("Usersの設定ファイルをAll Usersの設定ファイルに上書きコピーしました。" & "(" & mArrangementUserIniFilePath & " → " & mArrangementAllUsersIniFilePath & ")", "正常", "")
                    End If
                Else
                    'allusersの場合userにもコピー
                    FileSystemClass.DeleteFile(mArrangementUserIniFilePath, 5)
                    FileSystemClass.CopyFile(mArrangementAllUsersIniFilePath, mArrangementUserIniFilePath, 5)
                    mMsg.MessageOut("All Usersの設定ファイルをUsersの設定ファイルに上書きコピーしました。" & "(" & mArrangementAllUsersIniFilePath & " → " & mArrangementUserIniFilePath & ")", "正常", "")
                End If
            End If

        Else
            SaveArrangementSetting(mCurrentIniFilePath, New Dictionary(Of String, String) From {{"BasicSet", ""}, {"ProcSet", ""}, {"ProcPropertySet", ""}, {"DetailSet", ""}})
            mMsg.MessageOut("設定ファイルを保存しました。" & "(" & mCurrentIniFilePath & ")", "正常", "")
        End If
    End Sub

    ''' <summary>
    ''' The ImageKey chooses the panel family first, and the Tag decides second. Folder-style icons
    ''' (folders, errors, branch roots) show the folder panel, and only Folder and FolderTop nodes
    ''' load it. A WritePaper16 node with a settings-file tag opens the settings panel, and any
    ''' other WritePaper16 node is treated as a folder. Nodes with other image keys change nothing,
    ''' so panelIniFile stays hidden as AfterSelect left it.
    ''' </summary>
    Private Sub ChangePanel(ByVal aNode As TreeNode)
        mMsg.MessageOut("", "SBar", "")
        If aNode.ImageKey = "FolderClose16" OrElse
            aNode.ImageKey = "Error16" OrElse
            aNode.ImageKey = "priroRoArrangement16" Then
            'フォルダの場合
            mForm.panelFolder.Visible = True
            mForm.panelIniFile.Visible = False
            If aNode.Tag = "Folder" OrElse
                aNode.Tag = "FolderTop" Then
                '共有フォルダの場合
                InitializePanelOfFolder(aNode)
            ElseIf aNode.Tag = "AllUsers" Then
                ' Users and AllUsers nodes load nothing; they only show the directory of their
                ' settings file in the status bar.
                mMsg.MessageOut(System.IO.Path.GetDirectoryName(mArrangementAllUsersIniFilePath), "SBar", "")
            ElseIf aNode.Tag = "Users" Then
                mMsg.MessageOut(System.IO.Path.GetDirectoryName(mArrangementUserIniFilePath), "SBar", "")
            End If
        ElseIf aNode.ImageKey = "WritePaper16" Then        'Nodeが"priroRoArrangement.ini"の場合
            If aNode.Tag = "priroRoArrangement.ini" OrElse _
                aNode.Tag = "Users_priroRoArrangement.ini" OrElse _
                aNode.Tag = "AllUsers_priroRoArrangement.ini" OrElse _
                aNode.Tag = "priroRoArrangement2.db" OrElse _
                aNode.Tag = "Users_priroRoArrangement2.db" OrElse _
                aNode.Tag = "AllUsers_priroRoArrangement2.db" Then
                '設定のパネル設定
                mForm.panelFolder.Visible = False
                mForm.panelIniFile.Visible = True
                InitializePanelOfIniFile(aNode)
            Else
                'iniFileList上で簡易作業
                'フォルダノード
                mForm.panelFolder.Visible = True
                mForm.panelIniFile.Visible = False
                InitializePanelOfFolder(aNode)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Commits and releases the previous file's LocalSetting, so no priroRoArrTool.db stays open while
    ''' a folder is selected.
    ''' </summary>
    Private Sub InitializePanelOfFolder(ByVal aNode As TreeNode)
        'フォルダの場合
        If mForm.mCurrentGlobalDataLocalSetting IsNot Nothing Then
            mForm.mCurrentGlobalDataLocalSetting.Commit()
            mForm.mCurrentGlobalDataLocalSetting.CloseTemporarily()
            mForm.mCurrentGlobalDataLocalSetting = Nothing
        End If
        '該当フォルダが存在しない場合、パネル非表示

        mMsg.MessageOut(GetPath(aNode), "SBar", "")
        If Not System.IO.Directory.Exists(GetPath(aNode)) Then
            '存在しない場合はパネルを消す
            mForm.panelFolder.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The priroRoArrTool.db LocalSetting always sits beside the settings file. Example: a parent Name
    ''' of "C:\Data\priroRoArrangement2.db" gives "C:\Data\priroRoArrTool.db". Shared-folder nodes derive
    ''' the folder from GetPath, and Users/AllUsers nodes derive it from aNode.Parent.Name.
    ''' </summary>
    Public Sub InitializePanelOfIniFile(ByVal aNode As TreeNode)
        '設定ファイル上の場合はグローバルデータのLocalSetting表示
        If mForm.mCurrentGlobalDataLocalSetting IsNot Nothing Then
            mForm.mCurrentGlobalDataLocalSetting.Commit()
            mForm.mCurrentGlobalDataLocalSetting.CloseTemporarily()

        End If
        ' Form state is reset first, and the save button stays disabled here.
        mForm.txtGlobalDataInfo.Text = ""
        mForm.chkSaveLock.Checked = False
        mForm.btnSaveIniFile.Enabled = False
        If aNode.Tag = "priroRoArrangement.ini" OrElse _
            aNode.Tag = "priroRoArrangement2.db" Then
            ' A shared-folder file deleted since the tree was built hides the panel, and loading
            ' stops.
            If Not System.IO.File.Exists(GetPath(aNode)) Then
                mForm.panelIniFile.Visible = False

                Exit Sub
            End If
            mMsg.MessageOut(GetPath(aNode), "SBar", "")
            mForm.mCurrentGlobalDataLocalSetting = New TreeDBClass(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetPath(aNode)), "priroRoArrTool.db"), 256)
        ElseIf aNode.Tag = "Users_priroRoArrangement.ini" OrElse _
            aNode.Tag = "AllUsers_priroRoArrangement.ini" Then
            If aNode.Tag = "Users_priroRoArrangement.ini" Then
                mMsg.MessageOut(mArrangementUserIniFilePath, "SBar", "")
            Else
                mMsg.MessageOut(mArrangementAllUsersIniFilePath, "SBar", "")
            End If
            mForm.mCurrentGlobalDataLocalSetting = New TreeDBClass(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(aNode.Parent.Name), "priroRoArrTool.db"), 256)
        ElseIf aNode.Tag = "Users_priroRoArrangement2.db" OrElse _
             aNode.Tag = "AllUsers_priroRoArrangement2.db" Then
            If aNode.Tag = "Users_priroRoArrangement2.db" Then
                mMsg.MessageOut(mArrangement2UserIniFilePath, "SBar", "")
            Else
                mMsg.MessageOut(mArrangement2AllUsersIniFilePath, "SBar", "")
            End If
            mForm.mCurrentGlobalDataLocalSetting = New TreeDBClass(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(aNode.Parent.Name), "priroRoArrTool.db"), 256)

        End If
        ' A failed BeginTransaction is taken to mean another user has this LocalSetting open. The
        ' panel is then hidden and nothing is loaded.
        Try
            mForm.mCurrentGlobalDataLocalSetting.BeginTransaction()
        Catch ex As Exception
            mMsg.MessageOut("他のユーザーがアクセス中です。", "エラー", "")
            mForm.mCurrentGlobalDataLocalSetting = Nothing
            mForm.panelIniFile.Visible = False

            Exit Sub
        End Try
        ' Only ini nodes read the four sections here. LoadArrangementSetting also points
        ' mCurrentIniFilePath at the file.
        If aNode.Tag = "priroRoArrangement.ini" Then
            LoadArrangementSetting(GetPath(aNode))
        ElseIf aNode.Tag = "Users_priroRoArrangement.ini" OrElse _
             aNode.Tag = "AllUsers_priroRoArrangement.ini" Then
            LoadArrangementSetting(aNode.Parent.Name)
        End If

        ' The second argument decides whether the watching lock is taken: False for a
        ' shared-folder db, True for the Users/AllUsers copies. On failure the method stops before
        ' the setting tree is rebuilt.
        If aNode.Tag = "priroRoArrangement2.db" Then
            If LoadArrangement2Setting(GetPath(aNode), False) = False Then
                Exit Sub
            End If
            mForm.tvSettingList2.Nodes.Clear()
            Dim vDb As New TreeViewSaveLoadForTreeDBClass(mForm.tvSettingList2, Nothing)
            vDb.TreeData = mForm.mArrangement2Setting

            vDb.Load(Nothing, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add, False)
            ' The root node and the category nodes matched by HideCheckboxInTree lose their check
            ' boxes, and all other nodes keep them.
            mForm.tvSettingList2.HideCheckBox(mForm.tvSettingList2.Nodes(0))
            HideCheckboxInTree(mForm.tvSettingList2.Nodes)
        ElseIf aNode.Tag = "Users_priroRoArrangement2.db" OrElse _
             aNode.Tag = "AllUsers_priroRoArrangement2.db" Then
            If LoadArrangement2Setting(aNode.Parent.Name, True) = False Then
                Exit Sub
            End If
            mForm.tvSettingList2.Nodes.Clear()
            Dim vDb As New TreeViewSaveLoadForTreeDBClass(mForm.tvSettingList2, Nothing)
            vDb.TreeData = mForm.mArrangement2Setting

            vDb.Load(Nothing, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add, False)
            mForm.tvSettingList2.HideCheckBox(mForm.tvSettingList2.Nodes(0))
            HideCheckboxInTree(mForm.tvSettingList2.Nodes)
        End If
        mForm.AppTreeAndPanelOfGlobalData.LoadGlobalTreeSetting()
        mForm.AppTreeAndPanelOfGlobalData.ShowGlobalDataTree()

        If aNode.Tag = "priroRoArrangement.ini" OrElse _
            aNode.Tag = "Users_priroRoArrangement.ini" OrElse _
            aNode.Tag = "AllUsers_priroRoArrangement.ini" Then
            mForm.AppTreeAndPanelSetting.ShowSettingList()
        End If

        ' Restores the tvSettingList layout that AfterSelect stored in this LocalSetting when the
        ' file was last left.
        If mForm.mCurrentGlobalDataLocalSetting.Exists("tvSettingList_Expanded") Then
            Dim aLink As New TreeViewSaveLoadForTreeDBClass(mForm.tvSettingList, mForm.mCurrentGlobalDataLocalSetting.Thread("tvSettingList_Expanded"))
            aLink.LoadTreeViewExpanded(vbTab)
            aLink.LoadSelectedNode(vbTab)
        End If

    End Sub

    ''' <summary>
    ''' Takes the watching.db lock in a temporary schedule folder derived from the AllUsers db path,
    ''' so the Users and AllUsers files both use this one lock file. mLockWatching is replaced on
    ''' each call.
    ''' </summary>
    Private Function CheckStart() As Boolean
        mLockWatching = New LockDbClass(
            IO.Path.Combine(BelvoRo.VB.priroRoArrangementTool.AppCommonClass.CreateTempFolderInAllusers(BelvoRo.VB.priroRoArrangementTool.AppCommonClass.TempFolderName.schedule, mArrangement2AllUsersIniFilePath), "watching.db"))
        If mLockWatching.DoLock() = False Then
            mMsg.MessageOut("priroRoArrangement2が設定を開いているか、priroRoArrangement2 Schedulerがスケジュール実行中です。設定又は、スケジュール実行を終了してください。", "エラー", "")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Walks every level of the setting tree and hides check boxes only on the five category tags
    ''' listed.
    ''' </summary>
    Private Sub HideCheckboxInTree(ByVal aNodes As TreeNodeCollection)
        For Each tNode As TreeNode In aNodes
            Select Case tNode.Tag
                Case "HomeType", "MailServerListType", "SequentialNumberListType", "DatabaseListType", "BatchListType"
                    mForm.tvSettingList2.HideCheckBox(tNode)
            End Select
            HideCheckboxInTree(tNode.Nodes)
        Next
    End Sub
    ''' <summary>
    ''' mCurrentIniFilePath is set before loading, so the save code targets this file even if a
    ''' section fails. Each section gets a fresh DataClass, then the snapshots and the write time
    ''' are refreshed. After a failure the snapshots and the write time keep their earlier values.
    ''' </summary>
    Private Sub LoadArrangementSetting(ByVal aPath As String)
        Try
            mCurrentIniFilePath = aPath
            ''''設定ファイル取得
            Dim vSaveLoad As New DataSaveLoadClass
            mForm.mArrangementSettingProcSet = New DataClass
            mForm.mArrangementSettingBasicSet = New DataClass
            mForm.mArrangementSettingProcPropertySet = New DataClass
            mForm.mArrangementSettingDetailSet = New DataClass
            vSaveLoad.Load(mForm.mArrangementSettingBasicSet, aPath, "BasicSet")
            vSaveLoad.Load(mForm.mArrangementSettingProcSet, aPath, "ProcSet")
            vSaveLoad.Load(mForm.mArrangementSettingProcPropertySet, aPath, "ProcPropertySet")
            vSaveLoad.Load(mForm.mArrangementSettingDetailSet, aPath, "DetailSet")

            UpdateSettingFileString()
            mUpdateDateOfIniFile = IO.File.GetLastWriteTime(mCurrentIniFilePath)
        Catch ex As Exception
            mMsg.MessageOut(ex.Message, "MsgBoxErr", "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens aPath as mForm.mArrangement2Setting and keeps a transaction open for editing. It
    ''' returns False, with the panel hidden, when either the watching lock or the transaction
    ''' cannot be obtained.
    ''' </summary>
    Private Function LoadArrangement2Setting(ByVal aPath As String, ByVal aOpenCheck As Boolean) As Boolean
        Try
            If aOpenCheck AndAlso CheckStart() = False Then
                mForm.panelIniFile.Visible = False
                Return False
            End If
            ' Set before the open, so it already names this file even if the open then fails.
            mCurrentIniFilePath = aPath
            mForm.mArrangement2Setting = New TreeDBClass(aPath, 256)
            Try
                mForm.mArrangement2Setting.BeginTransaction()
            Catch ex As Exception
                mMsg.MessageOut("他のアプリケーションが設定を開いています。閉じてください。", "エラー", "")
                ' The db is let go and the panel hidden, so nothing later edits or saves it as the
                ' open settings file.
                mForm.mArrangement2Setting.Disconnect()
                mForm.mArrangement2Setting = Nothing
                mForm.panelIniFile.Visible = False
                Return False
            End Try
            UpdateSettingFileString2()
            With mForm.mArrangement2Setting
                If .Exists("BasicState") Then
                    mUpdateDateOfDbFile = .Thread("BasicState").DataValue("設定保存日時")
                Else
                    mUpdateDateOfDbFile = ""
                End If
            End With

            Return True
        Catch ex As Exception
            mMsg.MessageOut(ex.Message, "MsgBoxErr", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Compares file write times rather than contents: any difference gives a warning, and equal
    ''' times count as identical. Nothing is checked when the AllUsers file is missing.
    ''' </summary>
    Private Sub CheckUpdateDateOfIniFileForUsersAndAllUsers()
        If System.IO.File.Exists(mArrangementAllUsersIniFilePath) Then
            If IO.File.GetLastWriteTime(mArrangementAllUsersIniFilePath) <> IO.File.GetLastWriteTime(mArrangementUserIniFilePath) Then
                mMsg.MessageOut("UsersフォルダとAll Usersフォルダの設定ファイルが同一ではありません。確認してください。", "エラー", "")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Compares the save stamps stored inside each db, opening the AllUsers file only long enough
    ''' to read its stamp. Nothing is checked unless a db is currently open as mArrangement2Setting
    ''' and the AllUsers file exists.
    ''' </summary>
    Private Sub CheckUpdateDateOfDbFileForUsersAndAllUsers()
        If System.IO.File.Exists(mArrangement2AllUsersIniFilePath) Then
            If mForm.mArrangement2Setting IsNot Nothing Then
                Dim vAllUsersDb As TreeDBClass

                vAllUsersDb = New TreeDBClass(mArrangement2AllUsersIniFilePath, 256)
                Dim vAllUsersTime As String = vAllUsersDb.CreateThread("BasicState").DataValue("設定保存日時")
                Dim vCurrentTime As String = mForm.mArrangement2Setting.CreateThread("BasicState").DataValue("設定保存日時")
                vAllUsersDb.Disconnect()
                If vCurrentTime <> vAllUsersTime Then
                    mMsg.MessageOut("UsersフォルダとAll Usersフォルダの設定ファイルが同一ではありません。確認してください。", "エラー", "")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same DataSaveLoadClass serialization as IsUpdateIniFile, so the strings match
    ''' exactly when nothing has changed.
    ''' </summary>
    Private Sub UpdateSettingFileString()
        Dim vSave As New DataSaveLoadClass
        mCurrentIniFileTextOfBasicSet = vSave.GetSaveString(mForm.mArrangementSettingBasicSet, "")
        mCurrentIniFileTextOfProcSet = vSave.GetSaveString(mForm.mArrangementSettingProcSet, "")
        mCurrentIniFileTextOfProcPropertySet = vSave.GetSaveString(mForm.mArrangementSettingProcPropertySet, "")
        mCurrentIniFileTextOfDetailSet = vSave.GetSaveString(mForm.mArrangementSettingDetailSet, "")
    End Sub
    ''' <summary>
    ''' Only the global data list is serialized in full. The rest of \Home\ is reduced to the
    ''' key/Text outline, so change detection there covers only keys and Text values.
    ''' </summary>
    Private Sub UpdateSettingFileString2()
        Dim vDbSave As New DataSaveLoadForTreeDBClass
        mCurrentDbFileTextOfGlobalData = vDbSave.GetSaveString(mForm.mArrangement2Setting.CreateThreadOfPath("\Home\HomeType\livGlobalDataList\"), "")
        mCurrentDbFileTextOfSetting = GetPathStringAllNode(mForm.mArrangement2Setting.CreateThreadOfPath("\Home\"))
        mCurrentDbFileRenameFlag = False 'Rename時にTrue
    End Sub

    Private Function GetPathStringAllNode(ByVal aTreeDb As TreeDBClass) As String
        Dim vString As New System.Text.StringBuilder
        GetPathStringAllNodeSub(aTreeDb, vString)
        Return vString.ToString
    End Function

    ''' <summary>
    ''' Recurses through children whose data type is Thread. The ThreadType and Text tests read
    ''' aTreeDb itself, the thread being walked, so each line is a child key followed by that
    ''' thread's own Text. Example: a Node thread with Text T and a child thread K gives the line K
    ''' T. Nothing is listed below a thread, including the starting one, whose own ThreadType is not
    ''' Node.
    ''' </summary>
    Private Sub GetPathStringAllNodeSub(ByVal aTreeDb As TreeDBClass, ByVal aSt As StringBuilder)
        With aTreeDb
            For Each vKey As String In .Keys
                If .DataType(vKey) = TreeDBClass.eDataType.Thread Then
                    If .Exists("ThreadType") = True Then
                        If .DataValue("ThreadType") = "Node" Then
                            aSt.AppendLine(vKey & " " & .DataValue("Text"))
                            GetPathStringAllNodeSub(.CreateThread(vKey), aSt)
                        End If
                    End If
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Writes only the sections named by aTarget's keys, always in the order ProcSet, BasicSet,
    ''' ProcPropertySet, DetailSet, all to the same file. Afterwards the snapshots and the write
    ''' time are refreshed from mCurrentIniFilePath rather than aPath; every call in this class
    ''' passes mCurrentIniFilePath. An empty path saves nothing.
    ''' </summary>
    Private Sub SaveArrangementSetting( _
  ByVal aPath As String, _
  ByVal aTarget As Dictionary(Of String, String))
        Try

            If aPath = "" Then Exit Sub
            ''''設定ファイルの保存
            Dim vSaveLoad As New DataSaveLoadClass
            '対象があればファイルに保存
            If aTarget.ContainsKey("ProcSet") = True Then _
                vSaveLoad.Save(mForm.mArrangementSettingProcSet, aPath, "ProcSet")
            If aTarget.ContainsKey("BasicSet") = True Then _
                vSaveLoad.Save(mForm.mArrangementSettingBasicSet, aPath, "BasicSet")
            If aTarget.ContainsKey("ProcPropertySet") = True Then _
                vSaveLoad.Save(mForm.mArrangementSettingProcPropertySet, aPath, "ProcPropertySet")
            If aTarget.ContainsKey("DetailSet") = True Then _
                vSaveLoad.Save(mForm.mArrangementSettingDetailSet, aPath, "DetailSet")
            UpdateSettingFileString()
            mUpdateDateOfIniFile = IO.File.GetLastWriteTime(mCurrentIniFilePath)
        Catch ex As Exception
            mMsg.MessageOut(ex.Message, "MsgBoxErr", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the open file has no unsaved edits, and False when it has them or when the
    ''' comparison throws, so an error leads CheckSaveIniFile to ask. An empty BasicSet snapshot, a
    ''' db that is not open, and any non-file node all count as unchanged.
    ''' </summary>
    Private Function IsUpdateIniFile() As Boolean

        Try
            If mCurrentNode.Tag = "priroRoArrangement.ini" OrElse _
                mCurrentNode.Tag = "Users_priroRoArrangement.ini" OrElse _
                mCurrentNode.Tag = "AllUsers_priroRoArrangement.ini" Then
                If mCurrentIniFileTextOfBasicSet = "" Then Return True
                Dim vSave As New DataSaveLoadClass

                Dim bResult As Boolean = True
                If mCurrentIniFileTextOfBasicSet <> vSave.GetSaveString(mForm.mArrangementSettingBasicSet, "") Then bResult = False
                If mCurrentIniFileTextOfProcSet <> vSave.GetSaveString(mForm.mArrangementSettingProcSet, "") Then bResult = False
                If mCurrentIniFileTextOfProcPropertySet <> vSave.GetSaveString(mForm.mArrangementSettingProcPropertySet, "") Then bResult = False
                If mCurrentIniFileTextOfDetailSet <> vSave.GetSaveString(mForm.mArrangementSettingDetailSet, "") Then bResult = False
                Return bResult
            ElseIf mCurrentNode.Tag = "priroRoArrangement2.db" OrElse _
                mCurrentNode.Tag = "Users_priroRoArrangement2.db" OrElse _
                mCurrentNode.Tag = "AllUsers_priroRoArrangement2.db" Then
                Dim vSave As New DataSaveLoadForTreeDBClass
                Dim bResult As Boolean = True

                If Me.mForm.mArrangement2Setting Is Nothing Then Return True

                Dim strBuf1 As String = vSave.GetSaveString(mForm.mArrangement2Setting.CreateThreadOfPath("\Home\HomeType\livGlobalDataList\"), "")
                Dim strBuf2 As String = GetPathStringAllNode(mForm.mArrangement2Setting.CreateThreadOfPath("\Home\"))
                If Me.mCurrentDbFileTextOfGlobalData <> strBuf1 Then bResult = False
                If Me.mCurrentDbFileTextOfSetting <> strBuf2 Then bResult = False
                If Me.CurrentDbFileRenameFlag = True Then bResult = False
                Return bResult

            Else
                Return True
            End If
        Catch ex As Exception
            mMsg.MessageOut(ex.Message, "MsgBoxErr", "")
            Return False
        End Try
    End Function

    Private Sub CreateContextMenuOfIniFileList(ByVal aNode As TreeNode, ByVal aEvent As String)

        ' Every menu item is routed to ContextMenu_Click through this delegate.
        Dim aClick As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)
        ' A HomeType node gets no menu at all. Every other node gets a fresh AppMenuClass, and an
        ' Error node keeps it empty.
        If aNode.Tag = "HomeType" Then
            '共有設定が選択されている場合フォルダは選択できない
            mContextMenu = Nothing
        Else
            mContextMenu = New BelvoRo.VB.priroRoArrangementTool.AppMenuClass(mForm, aNode, mForm.ImageList1)
            With mContextMenu
                '一度メニューをクリアする
                .MenuItemClear()
                Select Case aNode.Tag
                    Case "Users"
                        ' The parent tag decides whether the menu belongs to the priroRoArrangement
                        ' or the priroRoArrangement2 branch.
                        If aNode.Parent.Tag = "priroRoArrangement" Then
                            .AddCustomMenuOfUserAppDataFolderNode(aClick)
                        Else
                            .AddCustomMenuOfUserAppDataFolderNodeV2(aClick)
                        End If
                    Case "AllUsers"
                        If aNode.Parent.Tag = "priroRoArrangement" Then
                            .AddCustomMenuOfAllUsersAppDataFolderNode(aClick)
                        Else
                            .AddCustomMenuOfAllUsersAppDataFolderNodeV2(aClick)
                        End If
                    Case "Error"
                    Case "Users_priroRoArrangement.ini", "AllUsers_priroRoArrangement.ini"
                        .AddCustomMenuOfArrangementIniInAppDataNode(aClick)
                    Case "Users_priroRoArrangement2.db", "AllUsers_priroRoArrangement2.db"
                        .AddCustomMenuOfArrangement2DbInAppDataNode(aClick)
                    Case "FolderTop"
                        .AddCustomMenuOfFolderTopNode(aClick)
                    Case "Folder"
                        ' Folder and file entries are checked against the disk first. The error
                        ' box is shown only when the call comes from AfterSelect, because a
                        ' right-click has already selected the node and the problem was reported
                        ' then. The menu is left empty and the panel is hidden.
                        If System.IO.Directory.Exists(GetPath(aNode)) = False Then
                            If aEvent = "AfterSelect" Then
                                mMsg.MessageOut("フォルダが削除されています。(" & GetPath(aNode) & ")", "MsgBoxErr", "")
                            End If
                            mForm.panelFolder.Visible = False
                            Exit Sub
                        End If
                        .AddCustomMenuOfFolderNode(aClick, aNode)
                    Case "priroRoArrangement.ini"
                        If System.IO.File.Exists(GetPath(aNode)) = False Then
                            If aEvent = "AfterSelect" Then
                                mMsg.MessageOut("ファイルが削除されています。(" & GetPath(aNode) & ")", "MsgBoxErr", "")
                            End If
                            mForm.panelIniFile.Visible = False
                            Exit Sub
                        End If
                        .AddCustomMenuOfArrangementIniNode(aClick)
                    Case "priroRoArrangement2.db"
                        If System.IO.File.Exists(GetPath(aNode)) = False Then
                            If aEvent = "AfterSelect" Then
                                mMsg.MessageOut("ファイルが削除されています。(" & GetPath(aNode) & ")", "MsgBoxErr", "")
                            End If
                            mForm.panelIniFile.Visible = False
                            Exit Sub
                        End If
                        .AddCustomMenuOfArrangement2DbNode(aClick)
                End Select
            End With
        End If
    End Sub


    Private Sub ContextMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Dispatches on the clicked item's Tag, read late-bound because Option Strict is Off.
            ' Most actions use the selected node's path, while the rename, expand and collapse
            ' actions use the menu's own node.
            Select Case sender.tag
                Case "OpenExplorerFromUserAppDataFolder"
                    ' Process.Start on a directory path opens that folder with the shell's folder
                    ' handler.
                    System.Diagnostics.Process.Start(System.IO.Path.GetDirectoryName(mArrangementUserIniFilePath))
                Case "OpenExplorerFromAllUserAppDataFolder"
                    System.Diagnostics.Process.Start(System.IO.Path.GetDirectoryName(mArrangementAllUsersIniFilePath))
                Case "OpenExplorerFromUserAppDataFolderV2"
                    System.Diagnostics.Process.Start(System.IO.Path.GetDirectoryName(mArrangement2UserIniFilePath))
                Case "OpenExplorerFromAllUserAppDataFolderV2"
                    System.Diagnostics.Process.Start(System.IO.Path.GetDirectoryName(mArrangement2AllUsersIniFilePath))
                Case "OpenExplorer"
                    System.Diagnostics.Process.Start(GetPath(mTvIniFileList.SelectedNode))
                ' Only clipboard files ending exactly in priroRoArrangement.ini, priroRoArrangement2.db
                ' or priroRoArrangement2Schedule.db (case-sensitive) are pasted into the selected
                ' node's folder. Overwriting asks first, with No as the default button.
                Case "PasteIniFile"
                    If Clipboard.ContainsFileDropList = True Then
                        Dim strBuf As String
                        Dim vSt As Specialized.StringEnumerator = Clipboard.GetFileDropList().GetEnumerator
                        Do While vSt.MoveNext = True
                            strBuf = vSt.Current
                            If CommonLibClass.GetStringWithRegEx(strBuf, "(priroRoArrangement\.ini)$", System.Text.RegularExpressions.RegexOptions.None) <> "" OrElse
                               CommonLibClass.GetStringWithRegEx(strBuf, "(priroRoArrangement2\.db)$", System.Text.RegularExpressions.RegexOptions.None) <> "" OrElse
                               CommonLibClass.GetStringWithRegEx(strBuf, "(priroRoArrangement2Schedule\.db)$", System.Text.RegularExpressions.RegexOptions.None) <> "" Then
                                Dim dstPath As String
                                dstPath = System.IO.Path.Combine(GetPath(mTvIniFileList.SelectedNode), System.IO.Path.GetFileName(strBuf))
                                Dim blnResult As Boolean = False
                                If System.IO.File.Exists(dstPath) Then
                                    If MessageBoxEx.Show(mForm, "ファイルを上書きしますか？" & System.Environment.NewLine & dstPath, "priroRoArrangementTool", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                                        blnResult = True
                                    End If
                                Else
                                    blnResult = True
                                End If
                                If blnResult = True Then
                                    Try
                                        FileSystemClass.DeleteFile(dstPath, 5)
                                        FileSystemClass.CopyFile(strBuf, dstPath, 5)
                                        mMsg.MessageOut("コピーしました。(" & strBuf & " → " & GetPath(mTvIniFileList.SelectedNode) & ")", "正常", "")
                                        ' Only the file itself is copied. The memo and the
                                        ' priroRoArrTool.db LocalSetting beside the source stay
                                        ' behind.
                                        mMsg.MessageOut("コピー元の情報タブのメモと、グローバルデータのLocalSettingのデータはコピーされませんのでご注意ください。", "警告", "")
                                        ' A pasted schedule db gets no node of its own. For the
                                        ' other files, a node is added only when the target node
                                        ' has no children yet; otherwise the existing children are
                                        ' left as they are, and the file shows up once the tree is
                                        ' rebuilt.
                                        If CommonLibClass.GetStringWithRegEx(strBuf, "(priroRoArrangement2Schedule\.db)$", System.Text.RegularExpressions.RegexOptions.None) = "" Then
                                            Dim vNode As TreeNode = Nothing
                                            If mTvIniFileList.SelectedNode.Nodes.Count = 0 Then
                                                vNode = mTvIniFileList.SelectedNode.Nodes.Add(System.IO.Path.GetFileName(strBuf))
                                                vNode.ImageKey = "WritePaper16"
                                                vNode.SelectedImageKey = "WritePaper16"
                                                If CommonLibClass.GetStringWithRegEx(strBuf, "(priroRoArrangement\.ini)$", System.Text.RegularExpressions.RegexOptions.None) <> "" Then
                                                    vNode.Tag = "priroRoArrangement.ini"
                                                End If
                                                If CommonLibClass.GetStringWithRegEx(strBuf, "(priroRoArrangement2\.db)$", System.Text.RegularExpressions.RegexOptions.None) <> "" Then
                                                    vNode.Tag = "priroRoArrangement2.db"
                                                End If
                                                vNode.StateImageKey = "WritePaper16"

                                            End If
                                            mTvIniFileList.SelectedNode.Expand()

                                        End If
                                    Catch ex As Exception
                                        mMsg.MessageOut("ファイルの上書きに失敗しました。" & ex.Message, "エラー", "")
                                    End Try


                                End If

                            End If
                        Loop
                    End If
                ' For Users/AllUsers nodes, GetPath returns the tree path such as
                ' "priroRoArrangement\Users\priroRoArrangement.ini", not a disk path. Those two cases
                ' are therefore resolved to real files through IniFilePathClass, and every other
                ' node's GetPath is already a file path.
                Case "CopyIniFile"

                    Dim vSc As New Specialized.StringCollection
                    Dim vExe As IniFilePathClass = New IniFilePathClass
                    vExe.CompanyName = "BelvoRo"
                    vExe.ApplicationName = "priroRoArrangement"
                    vExe.IniFileName = "priroRoArrangement.ini"
                    Dim strBuf As String
                    strBuf = GetPath(mTvIniFileList.SelectedNode)
                    Select Case strBuf
                        Case "priroRoArrangement\Users\priroRoArrangement.ini"
                            vSc.Add(vExe.GetUserAppDataIniFilePath())
                            Clipboard.SetFileDropList(vSc)
                            mMsg.MessageOut("クリップボードにコピーしました。(" & vExe.GetUserAppDataIniFilePath() & ")", "正常", "")
                        Case "priroRoArrangement\AllUsers\priroRoArrangement.ini"
                            vSc.Add(vExe.GetAllUsersAppDataIniFilePath())
                            Clipboard.SetFileDropList(vSc)
                            mMsg.MessageOut("クリップボードにコピーしました。(" & vExe.GetAllUsersAppDataIniFilePath() & ")", "正常", "")
                        Case Else
                            vSc.Add(GetPath(mTvIniFileList.SelectedNode))
                            Clipboard.SetFileDropList(vSc)
                            mMsg.MessageOut("クリップボードにコピーしました。(" & GetPath(mTvIniFileList.SelectedNode) & ")", "正常", "")
                    End Select


                ' Same pattern as CopyIniFile for the db. The Users and AllUsers cases also copy
                ' the schedule db when it exists, and the status line lists every copied path
                ' joined by commas. A shared-folder node copies only the selected file.
                Case "CopyDbFile"
                    Dim vSc As New Specialized.StringCollection
                    Dim vDb As IniFilePathClass = New IniFilePathClass
                    vDb.CompanyName = "BelvoRo"
                    vDb.ApplicationName = "priroRoArrangement2"
                    vDb.IniFileName = "priroRoArrangement2.db"
                    Dim aPath As String
                    aPath = GetPath(mTvIniFileList.SelectedNode)
                    Select Case aPath
                        Case "priroRoArrangement2\Users\priroRoArrangement2.db"
                            vSc.Add(vDb.GetUserAppDataIniFilePath())
                            ' The schedule db is looked up next to the main db and added only if
                            ' present. Example: "...\priroRoArrangement2\priroRoArrangement2.db" becomes
                            ' "...\priroRoArrangement2\priroRoArrangement2Schedule.db"; the folder name
                            ' has no ".db", so only the file name is replaced.
                            Dim aPath2 As String = vDb.GetUserAppDataIniFilePath().Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                            If System.IO.File.Exists(aPath2) Then
                                vSc.Add(aPath2)
                            End If
                            Clipboard.SetFileDropList(vSc)
                            Dim vColl As New List(Of String)
                            Dim vSt As Specialized.StringEnumerator = vSc.GetEnumerator
                            Do While vSt.MoveNext
                                vColl.Add(vSt.Current)
                            Loop
                            mMsg.MessageOut("クリップボードにコピーしました。(" & String.Join(",", vColl.ToArray) & ")", "正常", "")
                        Case "priroRoArrangement2\AllUsers\priroRoArrangement2.db"
                            vSc.Add(vDb.GetAllUsersAppDataIniFilePath())
                            Dim aPath2 As String = vDb.GetAllUsersAppDataIniFilePath().Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                            If System.IO.File.Exists(aPath2) Then
                                vSc.Add(aPath2)
                            End If
                            Clipboard.SetFileDropList(vSc)
                            Dim vColl As New List(Of String)
                            Dim vSt As Specialized.StringEnumerator = vSc.GetEnumerator
                            Do While vSt.MoveNext
                                vColl.Add(vSt.Current)
                            Loop
                            mMsg.MessageOut("クリップボードにコピーしました。(" & String.Join(",", vColl.ToArray) & ")", "正常", "")
                        Case Else
                            vSc.Add(GetPath(mTvIniFileList.SelectedNode))
                            Clipboard.SetFileDropList(vSc)
                            mMsg.MessageOut("クリップボードにコピーしました。(" & GetPath(mTvIniFileList.SelectedNode) & ")", "正常", "")
                    End Select

                ' Overwrites the installed ini files with the selected shared-folder file once
                ' CheckProcess passes. Only the Users copy is backed up first, and each target is
                ' replaced only if it already exists, so a missing copy is never created.
                Case "UpdateIniFile"
                    If CheckProcess() = False Then
                    Else
                        If System.IO.File.Exists(mArrangementUserIniFilePath) Then
                            BackupIniFile(mArrangementUserIniFilePath)
                            FileSystemClass.DeleteFile(mArrangementUserIniFilePath, 5)
                            FileSystemClass.CopyFile(GetPath(mTvIniFileList.SelectedNode), mArrangementUserIniFilePath, 5)
                            mMsg.MessageOut(GetPath(mTvIniFileList.SelectedNode) & "を設定ファイル[" & mArrangementUserIniFilePath & "]に上書きしました。", "正常", "")
                        End If
                        If System.IO.File.Exists(mArrangementAllUsersIniFilePath) Then
                            FileSystemClass.DeleteFile(mArrangementAllUsersIniFilePath, 5)
                            FileSystemClass.CopyFile(GetPath(mTvIniFileList.SelectedNode), mArrangementAllUsersIniFilePath, 5)
                            mMsg.MessageOut(GetPath(mTvIniFileList.SelectedNode) & "を設定ファイル(AllUsersフォルダ)[" & mArrangementAllUsersIniFilePath & "]に上書きしました。", "正常", "")
                        End If
                    End If
                ' Dumps the selected db as text beside it; the regex swaps a final "db" for "txt",
                ' ignoring case. Example: C:\Share\priroRoArrangement2.db is written to
                ' C:\Share\priroRoArrangement2.txt.
                Case "DbToText"
                    Dim aDb As New TreeDBClass(GetPath(mTvIniFileList.SelectedNode), 256)
                    Dim vDbSave As New DataSaveLoadForTreeDBClass()
                    Dim strBuf As String = System.Text.RegularExpressions.Regex.Replace(GetPath(mTvIniFileList.SelectedNode), "db$", "txt", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    vDbSave.Save(aDb, strBuf, "")
                    aDb.Disconnect()


                ' Works like UpdateIniFile for the db, and also handles its schedule db: a
                ' priroRoArrangement2Schedule.db beside the selected file replaces the one beside
                ' each target, whether or not the target had one. Only the Users db is backed up,
                ' and BackupDbFile zips its schedule db as well.
                Case "UpdateDbFile"
                    If CheckProcess2() = False Then
                    Else
                        If System.IO.File.Exists(mArrangement2UserIniFilePath) Then
                            BackupDbFile(mArrangement2UserIniFilePath)
                            FileSystemClass.DeleteFile(mArrangement2UserIniFilePath, 5)
                            FileSystemClass.CopyFile(GetPath(mTvIniFileList.SelectedNode), mArrangement2UserIniFilePath, 5)
                            mMsg.MessageOut(GetPath(mTvIniFileList.SelectedNode) & "を設定ファイル[" & mArrangement2UserIniFilePath & "]に上書きしました。", "正常", "")
                            Dim aArrangement2ScheduleUserIniFilePath As String = mArrangement2UserIniFilePath.Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                            Dim aArrangement2ScheduleIniFilePath As String = GetPath(mTvIniFileList.SelectedNode).Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                            If System.IO.File.Exists(aArrangement2ScheduleIniFilePath) = True Then
                                FileSystemClass.DeleteFile(aArrangement2ScheduleUserIniFilePath, 5)
                                FileSystemClass.CopyFile(aArrangement2ScheduleIniFilePath, aArrangement2ScheduleUserIniFilePath, 5)
                                mMsg.MessageOut(aArrangement2ScheduleIniFilePath & "を設定ファイル[" & aArrangement2ScheduleUserIniFilePath & "]に上書きしました。", "正常", "")
                            End If
                        End If
                        If System.IO.File.Exists(mArrangement2AllUsersIniFilePath) Then
                            FileSystemClass.DeleteFile(mArrangement2AllUsersIniFilePath, 5)
                            FileSystemClass.CopyFile(GetPath(mTvIniFileList.SelectedNode), mArrangement2AllUsersIniFilePath, 5)
                            mMsg.MessageOut(GetPath(mTvIniFileList.SelectedNode) & "を設定ファイル(AllUsersフォルダ)[" & mArrangement2AllUsersIniFilePath & "]に上書きしました。", "正常", "")
                            Dim aArrangement2ScheduleAllUsersIniFilePath As String = mArrangement2AllUsersIniFilePath.Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                            Dim aArrangement2ScheduleIniFilePath As String = GetPath(mTvIniFileList.SelectedNode).Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                            If System.IO.File.Exists(aArrangement2ScheduleIniFilePath) = True Then
                                FileSystemClass.DeleteFile(aArrangement2ScheduleAllUsersIniFilePath, 5)
                                FileSystemClass.CopyFile(aArrangement2ScheduleIniFilePath, aArrangement2ScheduleAllUsersIniFilePath, 5)
                                mMsg.MessageOut(aArrangement2ScheduleIniFilePath & "を設定ファイル[" & aArrangement2ScheduleAllUsersIniFilePath & "]に上書きしました。", "正常", "")
                            End If

                        End If
                    End If
                ' For priroRoArrangement2.db the open connection and the watching lock are released
                ' first, so the file is not held while being deleted. A schedule db beside it is
                ' disconnected and deleted too.
                Case "DeleteIniFile", "DeleteDbFile"
                    Dim aIniFilePath As String = GetPath(mTvIniFileList.SelectedNode)

                    ' The confirmation defaults to No, and nothing happens if the file is already
                    ' gone.
                    If System.IO.File.Exists(aIniFilePath) AndAlso
                            MessageBoxEx.Show(mForm, "ファイルを削除しますか？", "priroRoArrangementTool", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        Try
                            If System.IO.Path.GetFileName(aIniFilePath) = "priroRoArrangement2.db" Then
                                Me.mForm.mArrangement2Setting.Disconnect()
                                If Me.mLockWatching IsNot Nothing Then
                                    Me.mLockWatching.DoUnlock()
                                End If
                            End If
                            FileSystemClass.DeleteFile(aIniFilePath, 5)
                            If System.IO.Path.GetFileName(aIniFilePath) = "priroRoArrangement2.db" Then
                                'Arrangement2Schedule.dbも存在すれば削除
                                Dim aArrangement2ScheduleIniFilePath As String = aIniFilePath.Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                                If System.IO.File.Exists(aArrangement2ScheduleIniFilePath) = True Then
                                    If Me.mForm.mArrangement2ScheduleSetting IsNot Nothing Then
                                        Me.mForm.mArrangement2ScheduleSetting.Disconnect()
                                    End If
                                    FileSystemClass.DeleteFile(aArrangement2ScheduleIniFilePath, 5)
                                End If
                            End If
                            ' The node is removed only after the deletes succeed, so a failure
                            ' leaves it in the tree.
                            mTvIniFileList.SelectedNode.Remove()
                            mMsg.MessageOut("削除しました。(" & aIniFilePath & ")", "正常", "")

                        Catch ex As Exception
                            mMsg.MessageOut("ファイルの削除に失敗しました。" & ex.Message, "エラー", "")
                        End Try

                        ' Runs after the first block whether or not it succeeded. It releases the
                        ' LocalSetting and deletes the priroRoArrTool.db in the same folder as the
                        ' deleted file.
                        Try
                            If mForm.mCurrentGlobalDataLocalSetting IsNot Nothing Then
                                mForm.mCurrentGlobalDataLocalSetting.Commit()
                                mForm.mCurrentGlobalDataLocalSetting.CloseTemporarily()
                                mForm.mCurrentGlobalDataLocalSetting = Nothing
                            End If

                            Dim vThreadPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(aIniFilePath), "priroRoArrTool.db")
                            If System.IO.File.Exists(vThreadPath) Then
                                FileSystemClass.DeleteFile(vThreadPath, 5)
                                mMsg.MessageOut("削除しました。(" & vThreadPath & ")", "正常", "")
                            End If
                        Catch ex As Exception
                            mMsg.MessageOut("priroRoArrangementToolの設定ファイル(priroRoArrTool.db)の削除に失敗しました。" & ex.Message, "エラー", "")
                        End Try
                    End If
                Case "RenameFolder"
                    ' Label editing is enabled and the edit starts on the menu's node.
                    ' BeforeLabelEdit then refuses anything but a Folder node, and AfterLabelEdit
                    ' moves the folder on disk.
                    mTvIniFileList.LabelEdit = True
                    mContextMenu.TreeNode.BeginEdit()
                Case "CreateFolder"
                    ' Creates a folder inside the selected one under a default name that passes
                    ' through FileSystemClass.CreateFolderName. It then adds a matching Folder
                    ' node whose Name equals its Text and starts a rename so the user can name it
                    ' at once. A selected folder already gone from disk is refused, as in
                    ' AfterLabelEdit.
                    Dim vPath As String = GetPath(mTvIniFileList.SelectedNode)
                    If System.IO.Directory.Exists(vPath) = False Then
                        mMsg.MessageOut("フォルダパスが変更されています。再読込してください。", "MsgBoxErr", "")
                        Exit Sub
                    End If
                    Dim vNewPath As String
                    vNewPath = System.IO.Path.Combine(vPath, "新しいフォルダ")
                    vNewPath = FileSystemClass.CreateFolderName(vNewPath)
                    System.IO.Directory.CreateDirectory(vNewPath)
                    Dim vNewNode As TreeNode
                    vNewNode = mTvIniFileList.SelectedNode.Nodes.Add(System.IO.Path.GetFileName(vNewPath))
                    vNewNode.ImageKey = "FolderClose16"
                    vNewNode.SelectedImageKey = "FolderClose16"
                    vNewNode.Tag = "Folder"
                    vNewNode.StateImageKey = "FolderClose16"
                    vNewNode.Name = vNewNode.Text
                    vNewNode.BeginEdit()
                ' Expand and collapse act on mContextMenu.TreeNode and then scroll it into view.
                Case "ExpandAll"
                    mContextMenu.TreeNode.ExpandAll()
                    mContextMenu.TreeNode.EnsureVisible()
                    MenuEnabled(sender, True)
                ' Expands only the branches that lead to settings files, using ExpandInIniFile.
                Case "ExpandAllIni"
                    Me.ExpandInIniFile(mContextMenu.TreeNode, mContextMenu.TreeNode)
                    mContextMenu.TreeNode.EnsureVisible()
                    MenuEnabled(sender, True)
                Case "CollapseAll"
                    mContextMenu.TreeNode.Collapse(False)
                    mContextMenu.TreeNode.EnsureVisible()
                    MenuEnabled(sender, True)
            End Select
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Zips only the ini file aIniFilePath, before it is overwritten. A missing backup folder
    ''' gives a warning, and the save continues without a backup.
    ''' </summary>
    Private Sub BackupIniFile(ByVal aIniFilePath As String)
        ' Without a Setting thread there is no backup folder to read, so the method returns
        ' silently.
        If gConfig.Exists("Setting") = False Then Exit Sub

        Dim aTargetFilePath As String
        aTargetFilePath = gConfig.Thread("Setting").Thread("txtBackupFolder").DataValue("Text")
        If System.IO.Directory.Exists(aTargetFilePath) = False Then
            mMsg.MessageOut("バックアップフォルダが見つからないため、バックアップは行いません。", "警告", "")
            Exit Sub
        End If

        ' A missing ini file means no backup and no message.
        If System.IO.File.Exists(aIniFilePath) Then
            ' Entry names are encoded as Shift_JIS, Zip64 is used only when sizes need it, and
            ' unreadable entries are skipped instead of failing the save. Adding with an empty
            ' directory name puts the file at the archive root.
            Using vZip As New ZipFile(System.Text.Encoding.GetEncoding("shift_jis"))
                vZip.UseZip64WhenSaving = Zip64Option.AsNecessary
                vZip.ZipErrorAction = ZipErrorAction.Skip
                vZip.AddFile(aIniFilePath, "")
                Dim aZipFilePath As String
                ' The archive is named priroRoArrangement_ followed by the yyyyMMdd_HHmmss time in
                ' the backup folder, and this name then passes through
                ' FileSystemClass.CreateFileName, whose result is the path actually saved.
                aZipFilePath = System.IO.Path.Combine(aTargetFilePath, "priroRoArrangement_" + CommonLibClass.FormatEx(Now(), "yyyyMMdd_HHmmss") + ".zip")
                aZipFilePath = FileSystemClass.CreateFileName(aZipFilePath)
                vZip.Save(aZipFilePath)
                mMsg.MessageOut("設定ファイルをバックアップしました。" & "(" & aZipFilePath & ")", "正常", "")
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Follows the same scheme as BackupIniFile for the db, but reads the folder from
    ''' txtBackupFolderV2, which may be absent or empty (each case gives a warning). The zip also
    ''' holds priroRoArrangement2Schedule.db when one sits beside the db, and archives are named
    ''' priroRoArrangement2_ followed by the yyyyMMdd_HHmmss time.
    ''' </summary>
    Private Sub BackupDbFile(ByVal aIniFilePath As String)
        If gConfig.Exists("Setting") = False Then Exit Sub
        If gConfig.Thread("Setting").Exists("txtBackupFolderV2") = False Then
            mMsg.MessageOut("バックアップフォルダ(ver.2)が未設定のため、バックアップは行いません。", "警告", "")
            Exit Sub
        End If

        Dim aTargetFilePath As String
        aTargetFilePath = gConfig.Thread("Setting").Thread("txtBackupFolderV2").DataValue("Text")
        If aTargetFilePath = "" OrElse System.IO.Directory.Exists(aTargetFilePath) = False Then
            mMsg.MessageOut("バックアップフォルダ(ver.2)が見つからないため、バックアップは行いません。", "警告", "")
            Exit Sub
        End If
        If System.IO.File.Exists(aIniFilePath) Then
            Using vZip As New ZipFile(System.Text.Encoding.GetEncoding("shift_jis"))
                vZip.UseZip64WhenSaving = Zip64Option.AsNecessary
                vZip.ZipErrorAction = ZipErrorAction.Skip
                vZip.AddFile(aIniFilePath, "")
                Dim aScheduleFilePath As String = aIniFilePath.Replace("priroRoArrangement2.db", "priroRoArrangement2Schedule.db")
                If System.IO.File.Exists(aScheduleFilePath) Then
                    vZip.AddFile(aScheduleFilePath, "")
                End If

                Dim aZipFilePath As String
                aZipFilePath = System.IO.Path.Combine(aTargetFilePath, "priroRoArrangement2_" + CommonLibClass.FormatEx(Now(), "yyyyMMdd_HHmmss") + ".zip")
                aZipFilePath = FileSystemClass.CreateFileName(aZipFilePath)
                vZip.Save(aZipFilePath)
                mMsg.MessageOut("設定ファイルをバックアップしました。" & "(" & aZipFilePath & ")", "正常", "")
            End Using
        End If

    End Sub
End Class
