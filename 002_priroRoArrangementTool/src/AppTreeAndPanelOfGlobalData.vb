' Drives a global-data editor made of a TreeView of settings nodes and a ListView of named
' strings, with add, update, delete and move buttons and context menus for both controls. The
' form's controls come in through write-only properties, and InitializeGlobalDataTreeAndPanel
' creates and configures mTreeCtrlOfGlobalData, which the tree and list handlers call. Selecting a
' node hands it to that controller, and its eInitializePanel and eLoadAfter handlers here rebuild
' the list columns and refill rows from the ini-type or db-type settings. Edits under an ini or db
' node are written back at once by SaveGlobalDataSetting, while LocalSetting nodes keep their
' lists in mCurrentGlobalDataLocalSetting through panel saves. Copy and paste pass rows through
' the gConfigInfo threads "GlobalDataItemCopy" and "UpdateDataTemp".
Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Public Class AppTreeAndPanelOfGlobalData
    Inherits AppBaseTreeAndPanel

    ''' <summary>
    ''' Created only in InitializeGlobalDataTreeAndPanel; it is declared WithEvents so that its
    ''' eLoadAfter and eInitializePanel events reach the handlers below, and it stays Nothing until
    ''' then.
    ''' </summary>
    Private WithEvents mTreeCtrlOfGlobalData As TreeAndPanelContorlForTreeDBClass
    ''' <summary>
    ''' These WithEvents fields raise their Handles events only after the matching property assigns
    ''' them. The code below mixes them with mForm.tvGlobalData and mForm.livGlobalDataList, so the
    ''' properties must be given those same form controls.
    ''' </summary>
    Private WithEvents mTvGlobalData As TreeView
    Private WithEvents mLivGlobalDataList As ListView
    Private WithEvents mBtnGlobalDataAdd As Button
    Private WithEvents mBtnGlobalDataUpdate As Button
    Private WithEvents mBtnGlobalDataDelete As Button
    Private WithEvents mBtnGlobalDataListUp As Button
    Private WithEvents mBtnGlobalDataListDown As Button
    ''' <summary>
    ''' Rebuilt for the clicked node on each right-click; it is set to Nothing for group nodes,
    ''' which get no menu.
    ''' </summary>
    Private mContextMenuOfGlobalData As AppMenuOfGlobalDataTreeClass
    ''' <summary>
    ''' Rebuilt on list selection changes and on clicks in an empty list; PasteGlobalDataItem reads
    ''' its ListViewItem to place pasted rows.
    ''' </summary>
    Private mContextMenuOfGlobalDataList As AppMenuOfGlobalDataListViewClass
    ''' <summary>
    ''' This field and the next one are written on every panel initialization, holding the panel
    ''' type name and the path of the ini-file node selected at that moment.
    ''' </summary>
    Private mPreviousGlobalDataPanel As String
    Private mPreviousGlobalDataTargetIniFile As String
    ''' <summary>
    ''' Its Tag decides whether ShowGlobalDataTree builds the priroRoArrangement branch or the
    ''' priroRoArrangement2 branch.
    ''' </summary>
    Private mCurrentNodeOfIniFile As System.Windows.Forms.TreeNode
    Public Sub New(ByVal aForm As FormMain)
        MyBase.New(aForm)
    End Sub
    Public WriteOnly Property CurrentNodeOfIniFile As System.Windows.Forms.TreeNode
        Set(value As TreeNode)
            mCurrentNodeOfIniFile = value
        End Set
    End Property

    Public WriteOnly Property TvGlobalData As System.Windows.Forms.TreeView
        Set(value As TreeView)
            mTvGlobalData = value
        End Set
    End Property

    Public WriteOnly Property LivGlobalDataList As System.Windows.Forms.ListView
        Set(value As ListView)
            mLivGlobalDataList = value
        End Set
    End Property

    Public WriteOnly Property BtnGlobalDataAdd As System.Windows.Forms.Button
        Set(value As Button)
            mBtnGlobalDataAdd = value
        End Set
    End Property

    Public WriteOnly Property BtnGlobalDataUpdate As System.Windows.Forms.Button
        Set(value As Button)
            mBtnGlobalDataUpdate = value
        End Set
    End Property

    Public WriteOnly Property BtnGlobalDataDelete As System.Windows.Forms.Button
        Set(value As Button)
            mBtnGlobalDataDelete = value
        End Set
    End Property

    Public WriteOnly Property BtnGlobalDataListUp As System.Windows.Forms.Button
        Set(value As Button)
            mBtnGlobalDataListUp = value
        End Set
    End Property

    Public WriteOnly Property BtnGlobalDataListDown As System.Windows.Forms.Button
        Set(value As Button)
            mBtnGlobalDataListDown = value
        End Set
    End Property

    ''' <summary>
    ''' Adds or replaces one row through MessageControlClass and returns False only when a mode
    ''' check refuses it. aMode is the caption of the clicked button: "追加" refuses a name that is
    ''' already listed, "変更" refuses a name that is not listed, and any other mode skips both
    ''' checks. Both checks test the name typed in txtGlobalDataName, not aName. The row itself is
    ''' written by MessageOut under aName.
    ''' </summary>
    Private Function AddGlobalDataItem(ByVal aName As String, ByVal aValue As String, ByVal aMode As String) As Boolean
        Dim vMsg As New MessageControlClass
        Dim vMessage As ListViewMessage

        If aMode = "追加" Then
            If mLivGlobalDataList.Items.ContainsKey(mForm.txtGlobalDataName.Text) Then
                mMsg.MessageOut("既に使用されている名前です。", "MsgBoxErr", "")
                Return False
            End If
        End If
        If aMode = "変更" Then
            If Not mLivGlobalDataList.Items.ContainsKey(mForm.txtGlobalDataName.Text) Then
                mMsg.MessageOut("名前が見つかりません。追加してください。", "MsgBoxErr", "")
                Return False
            End If
        End If
        With vMsg
            .Form = mForm
            ' The message object targets this list and is built with the Tail sequence; its "Name"
            ' setting and the subitem keys below match the column Names set in
            ' InitializePriroRoArrangementIniType.
            vMessage = New ListViewMessage(mLivGlobalDataList, "", ListViewMessage.eListSequence.Tail, -1)
            vMessage.NameOfMessage = "Name"
            ' The subitems are set on the object that GetObject returns for group "GlobalData" and
            ' this list's name, and MessageOut then reads that group, so registration has to come
            ' before the subitem calls.
            .RegisterObject("GlobalData", mLivGlobalDataList.Name, vMessage)
            vMessage = .GetObject("GlobalData", mLivGlobalDataList.Name)
            ' A line break, CRLF or (as Mono's TextBox types it) LF alone, marks a value as
            ' multi-line. For example, "a" & vbCrLf & "b" gives "複数行".
            ' The flag is recomputed from the value and is never taken from stored data.
            If aValue.IndexOf(vbLf) <> -1 Then
                vMessage.SetSubItemMessage("MultiLine", "複数行")
            Else
                vMessage.SetSubItemMessage("MultiLine", "1行")
            End If
            If mForm.chkGlobalDataMultiLine.Checked Then
                vMessage.SetSubItemMessage("String", aValue)
            Else
                vMessage.SetSubItemMessage("String", aValue)
            End If
            vMessage = Nothing
            .MessageOut(aName, "GlobalData", aName)
        End With
        Return True
    End Function

    ''' <summary>
    ''' e.Label is Nothing when the edit ends without a change, so nothing is checked. A blank name
    ''' and a name with a backslash are each refused. Both can fire for one label, giving two
    ''' messages. Key paths in this class, such as those passed to GetNode, use "\" as the
    ''' separator.
    ''' </summary>
    Private Sub TvGlobalData_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles mTvGlobalData.AfterLabelEdit
        Try
            If e.Label Is Nothing Then
                Exit Sub
            End If
            If Trim(e.Label) = "" Then
                mMsg.MessageOut("名前は必ず入力してください。", "エラー", "")
                e.CancelEdit = True
            End If
            If e.Label.IndexOf("\") <> -1 Then
                mMsg.MessageOut("名前には\は使用できません。[" & e.Label & "]", "エラー", "")
                e.CancelEdit = True
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected row into the edit fields. With several rows selected, the last one in
    ''' SelectedItems wins; with none, the fields keep their text. The lookups by "String" and
    ''' "MultiLine" need rows whose subitems carry those Names, as the paste methods give them.
    ''' </summary>
    Private Sub livGlobalDataList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mLivGlobalDataList.SelectedIndexChanged
        Try
            With mLivGlobalDataList
                For Each vItem As System.Windows.Forms.ListViewItem In .SelectedItems
                    mForm.txtGlobalDataName.Text = vItem.Text
                    mForm.txtGlobalDataString.Text = vItem.SubItems("String").Text
                    If vItem.SubItems("MultiLine").Text = "複数行" Then mForm.chkGlobalDataMultiLine.Checked = True Else mForm.chkGlobalDataMultiLine.Checked = False
                Next
            End With
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Serves both the Add and the Update button. The button caption is passed as the mode, so the
    ''' captions must stay exactly "追加" and "変更" for the name checks to apply; the same caption also
    ''' appears in the success message.
    ''' </summary>
    Private Sub BtnGlobalDataAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mBtnGlobalDataAdd.Click, mBtnGlobalDataUpdate.Click
        Try
            ' A refused add or update has shown its error; nothing is reported or saved.
            If Not AddGlobalDataItem(mForm.txtGlobalDataName.Text, mForm.txtGlobalDataString.Text, CType(sender, System.Windows.Forms.Button).Text) Then Exit Sub

            mMsg.MessageOut("文字列(" & mForm.txtGlobalDataName.Text & ")を" & CType(sender, System.Windows.Forms.Button).Text & "しました。", "正常", "")
            ' Only ini and db nodes are written back at once. A ReserveGlobalData node keeps its
            ' edits in the list until its panel is saved through the controller. SelectedNode must
            ' be set; otherwise the exception ends in ErrorMessage after the message has already
            ' been shown.
            If (mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType") OrElse (mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType") Then
                SaveGlobalDataSetting()
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also run by the list menu's Delete entry with Nothing arguments, which are never read.
    ''' Removed names are gathered in a DataClass only so that the message can list them joined by
    ''' commas. With no selection the message names nothing, and ini or db data is still rewritten.
    ''' </summary>
    Private Sub BtnGlobalDataDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mBtnGlobalDataDelete.Click
        Try
            Dim vData As DataClass
            vData = New DataClass
            With mLivGlobalDataList
                For Each vItem As System.Windows.Forms.ListViewItem In .SelectedItems
                    vData.AddData(vItem.Text, "")
                    .Items.Remove(vItem)
                Next
            End With
            mMsg.MessageOut("文字列(" & vData.GetAllDataValue(",") & ")を削除しました。", "正常", "")
            If (mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType") OrElse (mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType") Then
                SaveGlobalDataSetting()
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The controller moves the selected row. Rewriting ini or db data afterward makes the stored
    ''' order follow the new list order, because SaveGlobalDataSetting writes rows in list order.
    ''' </summary>
    Private Sub BtnGlobalDataListUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mBtnGlobalDataListUp.Click
        Try
            mTreeCtrlOfGlobalData.ListViewItemUp(mLivGlobalDataList)
            If (mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType") OrElse (mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType") Then
                SaveGlobalDataSetting()
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the Up handler, moving the row one place down and saving the new order in the same
    ''' way.
    ''' </summary>
    Private Sub BtnGlobalDataListDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mBtnGlobalDataListDown.Click
        Try
            mTreeCtrlOfGlobalData.ListViewItemDown(mLivGlobalDataList)
            If (mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType") OrElse (mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType") Then
                SaveGlobalDataSetting()
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list menu for the new selection, but only while no list menu is open, so an
    ''' open menu is not swapped out under the user. The event args go to the menu so that it knows
    ''' the row the paste entries should use as the anchor.
    ''' </summary>
    Private Sub LivGlobalDataList_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles mLivGlobalDataList.ItemSelectionChanged
        Try
            ' Or evaluates both sides, but AndAlso guards the IsShowing read, so the test reduces
            ' to "no menu yet, or the menu is closed".
            If (mContextMenuOfGlobalDataList Is Nothing) Or ((Not mContextMenuOfGlobalDataList Is Nothing) AndAlso (Not mContextMenuOfGlobalDataList.IsShowing)) Then

                If mLivGlobalDataList.SelectedItems.Count > 0 Then
                    CreateContextMenuOfGlobalData(e)
                    If Not mContextMenuOfGlobalDataList Is Nothing Then
                        mLivGlobalDataList.ContextMenuStrip = mContextMenuOfGlobalDataList.ContextMenuStrip
                    Else
                        mLivGlobalDataList.ContextMenuStrip = Nothing
                    End If
                    mLivGlobalDataList.Focus()
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub


    ''' <summary>
    ''' An empty list raises no selection change, so the menu for an empty list is built here with
    ''' no item; a later paste then has no anchor row. In a non-empty list, a click on blank space
    ''' drops the menu and clears the selection, so no stale row menu appears there.
    ''' </summary>
    Private Sub LivGlobalDataList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mLivGlobalDataList.MouseUp
        Try
            If mLivGlobalDataList.Items.Count = 0 Then
                CreateContextMenuOfGlobalData(Nothing)
                If Not mContextMenuOfGlobalDataList Is Nothing Then
                    mLivGlobalDataList.ContextMenuStrip = mContextMenuOfGlobalDataList.ContextMenuStrip
                Else
                    mLivGlobalDataList.ContextMenuStrip = Nothing
                End If
            Else
                If mLivGlobalDataList.GetItemAt(e.X, e.Y) Is Nothing Then
                    mLivGlobalDataList.ContextMenuStrip = Nothing
                    mLivGlobalDataList.SelectedItems.Clear()
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only ReserveGlobalData nodes can be renamed; every other edit is cancelled here, even after
    ''' menu code has set LabelEdit to True.
    ''' </summary>
    Private Sub TvGlobalData_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles mTvGlobalData.BeforeLabelEdit
        Try
            If e.Node.Tag <> "ReserveGlobalDataType" Then
                e.CancelEdit = True
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' F2 starts a rename only on ReserveGlobalData nodes. BeginEdit depends on the tree's
    ''' LabelEdit, which the menu actions set to True.
    ''' </summary>
    Private Sub TvGlobalData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mTvGlobalData.KeyUp
        Try
            With CType(sender, TreeView)
                If e.KeyCode = Keys.F2 Then
                    If (Not .SelectedNode Is Nothing) Then
                        If .SelectedNode.Tag = "ReserveGlobalDataType" Then
                            .SelectedNode.BeginEdit()
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub TvGlobalData_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mTvGlobalData.MouseClick
        Try
            ' A right-click does not select a TreeView node by itself. Selecting the node under
            ' the cursor first makes the menu act on the clicked node. A click on empty space
            ' keeps the selection and its menu.
            If mTvGlobalData.GetNodeAt(e.X, e.Y) Is Nothing Then Exit Sub
            mTvGlobalData.SelectedNode = mTvGlobalData.GetNodeAt(e.X, e.Y)
            ' Only the right button builds and shows a menu, at the click point; the strip is also
            ' assigned to the tree. Group nodes get Nothing, which clears the strip.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Call CreateContextMenuOfGlobalDataTree(mTvGlobalData.SelectedNode)
                If Not mContextMenuOfGlobalData Is Nothing Then
                    mTvGlobalData.ContextMenuStrip = mContextMenuOfGlobalData.ContextMenuStrip
                    mContextMenuOfGlobalData.ContextMenuStrip.Show(mTvGlobalData, New Point(e.X, e.Y))
                Else
                    mTvGlobalData.ContextMenuStrip = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Hands the newly selected node and the local-setting store to the controller, which switches
    ''' to the panel registered for the node's type.
    ''' </summary>
    Private Sub tvGlobalData_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles mTvGlobalData.AfterSelect
        Try
            mTreeCtrlOfGlobalData.ChangePanel(mForm, e.Node, mForm.mCurrentGlobalDataLocalSetting)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works from the tree's SelectedNode, not from vNode, so SelectedNode must be set. For
    ''' children of the two group nodes, the list and fields are cleared first, so that rows from
    ''' ini or db data are not added to whatever the panel load left. The rows are then rebuilt
    ''' through AddGlobalDataItem, which recomputes each multi-line flag from its string.
    ''' </summary>
    Private Sub mTreeCtrlOfGlobalData_eLoadAfter(ByVal vName As String, ByVal vNode As System.Windows.Forms.TreeNode) Handles mTreeCtrlOfGlobalData.eLoadAfter
        Try
            With mTvGlobalData.SelectedNode
                If .Parent IsNot Nothing Then
                    Select Case .Parent.Tag
                        Case "priroRoArrangementType"
                            Call mForm.livGlobalDataList.Items.Clear()
                            mForm.txtGlobalDataName.Text = ""
                            mForm.chkGlobalDataMultiLine.Checked = False
                            mForm.txtGlobalDataString.Text = ""
                        Case "priroRoArrangement2Type"
                            Call mForm.livGlobalDataList.Items.Clear()
                            mForm.txtGlobalDataName.Text = ""
                            mForm.chkGlobalDataMultiLine.Checked = False
                            mForm.txtGlobalDataString.Text = ""
                    End Select

                End If
            End With
            ' In ini data, each key of the "グローバルデータ" thread is a row name and its data value is
            ' the string.
            If mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType" Then
                If Not mForm.mArrangementSettingBasicSet Is Nothing Then
                    With mForm.mArrangementSettingBasicSet
                        If .Exists("グローバルデータ") Then
                            With .Thread("グローバルデータ")
                                For Each vStringName As String In .Key
                                    Call AddGlobalDataItem(vStringName, .DataValue(vStringName), "追加")
                                Next
                            End With
                        End If
                    End With
                End If
            End If
            ' In db data, each child under the ListViewItem path is a row name, and its string is
            ' the "String" value of that child's SubItem thread; the stored multi-line flag is not
            ' read.
            If mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType" Then
                If Not mForm.mArrangement2Setting Is Nothing Then
                    With mForm.mArrangement2Setting
                        If .ExistsOfPath("\Home\HomeType\livGlobalDataList\ListViewItem\") Then
                            With .ThreadOfPath("\Home\HomeType\livGlobalDataList\ListViewItem\")
                                For Each vStringName As String In .Keys
                                    Call AddGlobalDataItem(vStringName, .Thread(vStringName).Thread("SubItem").DataValue("String"), "追加")
                                Next
                            End With
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Maps the panel type name to its setup. The ini, db and ReserveGlobalData types share the
    ''' three-column list, and the two folder types and LocalSettingType do nothing. Unknown names
    ''' are only recorded in the two fields below.
    ''' </summary>
    Private Sub mTreeCtrlOfGlobalData_eInitializePanel(ByVal vName As String, ByVal vNode As System.Windows.Forms.TreeNode, ByVal vCurrentPath As TreeDBClass) Handles mTreeCtrlOfGlobalData.eInitializePanel
        Try
            Select Case vName
                Case "priroRoArrangementType"
                    Call InitializePriroRoArrangementType()
                Case "priroRoArrangement2Type"
                    Call InitializePriroRoArrangementType()
                Case "priroRoArrangementIniType"
                    Call InitializePriroRoArrangementIniType()
                Case "priroRoArrangement2dbType"
                    Call InitializePriroRoArrangementIniType()
                Case "LocalSettingType"
                    Call InitializeLocalSettingType()
                Case "ReserveGlobalDataType"
                    Call InitializePriroRoArrangementIniType()
            End Select
            mPreviousGlobalDataPanel = vName
            mPreviousGlobalDataTargetIniFile = GetPath(mForm.tvIniFileList.SelectedNode)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub InitializeLocalSettingType()
    End Sub

    Private Sub InitializePriroRoArrangementType()
    End Sub
    ''' <summary>
    ''' ListView.Clear drops all columns and all items, so the columns are rebuilt from scratch each
    ''' time. The column Names "Name", "MultiLine" and "String" are the keys that the rest of this
    ''' class uses for subitems. The widths 160 + 80 + 200 come to 440 pixels.
    ''' </summary>
    Private Sub InitializePriroRoArrangementIniType()
        Dim vColumn As System.Windows.Forms.ColumnHeader
        With mForm.livGlobalDataList
            Call .Clear()

            vColumn = .Columns.Add("名前")
            vColumn.Name = "Name"
            vColumn.Width = 160
            vColumn.TextAlign = HorizontalAlignment.Left

            vColumn = .Columns.Add("行")
            vColumn.Name = "MultiLine"
            vColumn.Width = 80
            vColumn.TextAlign = HorizontalAlignment.Left

            vColumn = .Columns.Add("文字列")
            vColumn.Name = "String"
            vColumn.Width = 200
            vColumn.TextAlign = HorizontalAlignment.Left
        End With
        mForm.txtGlobalDataName.Text = ""
        mForm.chkGlobalDataMultiLine.Checked = False
        mForm.txtGlobalDataString.Text = ""
    End Sub
    ''' <summary>
    ''' Stores the controls of the selected node's panel into the local-setting store, and does
    ''' nothing until the controller and the store both exist. Both tests are plain null checks, so
    ''' evaluating both with And is harmless.
    ''' </summary>
    Public Sub SaveGlobalDataPanel()
        If (Not mTreeCtrlOfGlobalData Is Nothing) And (Not mForm.mCurrentGlobalDataLocalSetting Is Nothing) Then
            With mTreeCtrlOfGlobalData
                Call .SavePanelOfSelectedNode(mForm, mForm.mCurrentGlobalDataLocalSetting, mForm.tvGlobalData.SelectedNode)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Must run once before the tree or list raise events, since the handlers call the controller
    ''' it creates. Folder types share panelGlobalDataFolder and data types share
    ''' panelGlobalDataEdit. Each group names the controls saved and loaded for that node type, and
    ''' the three editable types use the same five controls.
    ''' </summary>
    Public Sub InitializeGlobalDataTreeAndPanel()
        mTreeCtrlOfGlobalData = New TreeAndPanelContorlForTreeDBClass(mForm, mForm.tvGlobalData)
        mTreeCtrlOfGlobalData.CreateControlSaveLoad(mForm)
        With mTreeCtrlOfGlobalData
            Call .RegisterPanel("priroRoArrangementType", mForm.panelGlobalDataFolder)
            Call .RegisterPanel("LocalSettingType", mForm.panelGlobalDataFolder)
            Call .RegisterPanel("ReserveGlobalDataType", mForm.panelGlobalDataEdit)
            Call .RegisterPanel("priroRoArrangementIniType", mForm.panelGlobalDataEdit)
            Call .RegisterPanel("priroRoArrangement2Type", mForm.panelGlobalDataFolder)
            Call .RegisterPanel("priroRoArrangement2dbType", mForm.panelGlobalDataEdit)
            Call .FillAllPanel()

            With .Ctrl.Group("priroRoArrangementIniType")
                Call .AddControlName("livGlobalDataList")
                Call .AddControlName("txtGlobalDataName")
                Call .AddControlName("chkGlobalDataMultiLine")
                Call .AddControlName("txtGlobalDataString")
                Call .AddControlName("splitGlobalDataEdit")
            End With
            With .Ctrl.Group("priroRoArrangement2dbType")
                Call .AddControlName("livGlobalDataList")
                Call .AddControlName("txtGlobalDataName")
                Call .AddControlName("chkGlobalDataMultiLine")
                Call .AddControlName("txtGlobalDataString")
                Call .AddControlName("splitGlobalDataEdit")
            End With
            With .Ctrl.Group("ReserveGlobalDataType")
                Call .AddControlName("livGlobalDataList")
                Call .AddControlName("txtGlobalDataName")
                Call .AddControlName("chkGlobalDataMultiLine")
                Call .AddControlName("txtGlobalDataString")
                Call .AddControlName("splitGlobalDataEdit")
            End With

            ' The second argument is the type name that the handlers compare with node Tags. The
            ' last argument of AddNode in ShowGlobalDataTree names one of these registrations.
            Call .RegisterNode("priroRoArrangement", "priroRoArrangementType", "priroRoArrangement16", "")
            Call .RegisterNode("priroRoArrangementIni", "priroRoArrangementIniType", "WritePaper16", "")
            Call .RegisterNode("LocalSetting", "LocalSettingType", "FolderClose16", "")
            Call .RegisterNode("ReserveGlobalData", "ReserveGlobalDataType", "WritePaper16", "")
            Call .RegisterNode("priroRoArrangement2", "priroRoArrangement2Type", "priroRoArrangement16", "")
            Call .RegisterNode("priroRoArrangement2db", "priroRoArrangement2dbType", "WritePaper16", "")
            .BaseKeyName = "設定"
        End With
    End Sub

    ''' <summary>
    ''' Builds the tree only when it is empty, so a tree already restored by LoadGlobalTreeSetting
    ''' is left alone. Three Tag variants of each file choose the ini or the db branch, and
    ''' selecting the leaf node triggers its load. When the Tag matches neither, only the
    ''' LocalSetting root is added.
    ''' </summary>
    Public Sub ShowGlobalDataTree()
        With mForm
            If .tvGlobalData.Nodes.Count <= 0 Then
                If Not mCurrentNodeOfIniFile Is Nothing Then
                    With mTreeCtrlOfGlobalData
                        If mCurrentNodeOfIniFile.Tag = "priroRoArrangement.ini" OrElse mCurrentNodeOfIniFile.Tag = "Users_priroRoArrangement.ini" OrElse mCurrentNodeOfIniFile.Tag = "AllUsers_priroRoArrangement.ini" Then
                            Call .AddNode(mForm.tvGlobalData.Nodes, "priroRoArrangement", "priroRoArrangement", "priroRoArrangement")
                            mForm.tvGlobalData.SelectedNode = .AddNode(.GetNodes("priroRoArrangement"), "priroRoArrangementIni", "priroRoArrangement.ini", "priroRoArrangementIni")
                        ElseIf mCurrentNodeOfIniFile.Tag = "priroRoArrangement2.db" OrElse mCurrentNodeOfIniFile.Tag = "Users_priroRoArrangement2.db" OrElse mCurrentNodeOfIniFile.Tag = "AllUsers_priroRoArrangement2.db" Then
                            Call .AddNode(mForm.tvGlobalData.Nodes, "priroRoArrangement2", "priroRoArrangement2", "priroRoArrangement2")
                            mForm.tvGlobalData.SelectedNode = .AddNode(.GetNodes("priroRoArrangement2"), "priroRoArrangement2db", "priroRoArrangement2.db", "priroRoArrangement2db")
                        End If
                        Call .AddNode(mForm.tvGlobalData.Nodes, "LocalSetting", "LocalSetting", "LocalSetting")
                        mForm.tvGlobalData.ExpandAll()
                    End With
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Group nodes clear the menu so that MouseClick shows none. Each other node type gets a fresh
    ''' menu bound to that node, and every variant sends its clicks to
    ''' ContextMenuOfReserveGlobalDataTree_Click.
    ''' </summary>
    Private Sub CreateContextMenuOfGlobalDataTree(ByVal vNode As TreeNode)
        Dim vTreeNodeTag As Object = vNode.Tag
        If vTreeNodeTag = "priroRoArrangementType" OrElse vTreeNodeTag = "priroRoArrangement2Type" Then
            mContextMenuOfGlobalData = Nothing
        ElseIf vTreeNodeTag = "priroRoArrangementIniType" OrElse vTreeNodeTag = "priroRoArrangement2dbType" Then
            CreateContextMenuOfArrangementGlobalData(vNode)
        ElseIf vTreeNodeTag = "LocalSettingType" Then
            CreateContextMenuOfReserveGlobalDataFolder(vNode)
        ElseIf vTreeNodeTag = "ReserveGlobalDataType" Then
            CreateContextMenuOfReserveGlobalData(vNode)
        End If
    End Sub

    ''' <summary>
    ''' Each of these builders replaces mContextMenuOfGlobalData. The menu keeps the node, and the
    ''' click handler reads it back through TreeNode.
    ''' </summary>
    Private Sub CreateContextMenuOfArrangementGlobalData(ByVal vTreeNode As TreeNode)
        mContextMenuOfGlobalData = New AppMenuOfGlobalDataTreeClass(mForm, vTreeNode, mForm.ImageList1)
        With mContextMenuOfGlobalData
            Call .MenuItemClear()
            Call .AddCustomMenuOfArrangementGlobalDataNode(AddressOf ContextMenuOfReserveGlobalDataTree_Click)
        End With
    End Sub

    Private Sub CreateContextMenuOfReserveGlobalDataFolder(ByVal vTreeNode As TreeNode)
        mContextMenuOfGlobalData = New AppMenuOfGlobalDataTreeClass(mForm, vTreeNode, mForm.ImageList1)
        With mContextMenuOfGlobalData
            Call .MenuItemClear()
            Call .AddCustomMenuOfReserveGlobalDataFolderNode(AddressOf ContextMenuOfReserveGlobalDataTree_Click)
        End With
    End Sub
    Private Sub CreateContextMenuOfReserveGlobalData(ByVal vTreeNode As TreeNode)
        mContextMenuOfGlobalData = New AppMenuOfGlobalDataTreeClass(mForm, vTreeNode, mForm.ImageList1)
        With mContextMenuOfGlobalData
            Call .MenuItemClear()
            Call .AddCustomMenuOfReserveGlobalDataNode(AddressOf ContextMenuOfReserveGlobalDataTree_Click)
        End With
    End Sub

    ''' <summary>
    ''' Saves four panelIniFile controls and then the tree's nodes into the local-setting store;
    ''' without a store it does nothing.
    ''' </summary>
    Public Sub SaveGlobalTreeSetting()
        Try
            If mForm.mCurrentGlobalDataLocalSetting Is Nothing Then
                Exit Sub
            End If
            Dim vCtrl As CtrlSaveLoadForTreeDBClass
            vCtrl = New CtrlSaveLoadForTreeDBClass(mForm)
            With vCtrl.Group("panelIniFile")
                Call .AddControlName("txtGlobalDataInfo")
                Call .AddControlName("tabArrangementInfo")
                Call .AddControlName("splitGlobalDataTree")
                Call .AddControlName("chkSaveLock")
            End With
            Call vCtrl.Save(mForm.mCurrentGlobalDataLocalSetting, "panelIniFile", mForm.panelIniFile.Controls)
            With New TreeViewSaveLoadForTreeDBClass(mForm.tvGlobalData, Nothing)
                .TreeData = mForm.mCurrentGlobalDataLocalSetting
                Call .Save(Nothing)
            End With
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The splitter is added to the group only after the tree is rebuilt, so the second Load
    ''' applies it once the nodes and the selection exist; the first three controls are then loaded
    ''' again.
    ''' </summary>
    Public Sub LoadGlobalTreeSetting()
        Try
            Dim vTreeLoad As TreeViewSaveLoadForTreeDBClass
            Dim vCtrl As CtrlSaveLoadForTreeDBClass
            vCtrl = New CtrlSaveLoadForTreeDBClass(mForm)
            With vCtrl.Group("panelIniFile")
                Call .AddControlName("txtGlobalDataInfo")
                Call .AddControlName("tabArrangementInfo")
                Call .AddControlName("chkSaveLock")
            End With
            Call vCtrl.Load(mForm.mCurrentGlobalDataLocalSetting, "panelIniFile", mForm.panelIniFile.Controls)

            vTreeLoad = New TreeViewSaveLoadForTreeDBClass(mForm.tvGlobalData, Nothing)
            vTreeLoad.TreeData = mForm.mCurrentGlobalDataLocalSetting
            ' Load runs in Add mode, so the old nodes are cleared first; otherwise the restored
            ' nodes would be appended to them.
            mForm.tvGlobalData.Nodes.Clear()
            mForm.tvGlobalData.Refresh()
            Call vTreeLoad.Load(Nothing, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add, False)
            Call vTreeLoad.LoadSelectedNode("\")
            With vCtrl.Group("panelIniFile")
                Call .AddControlName("splitGlobalDataTree")
            End With
            Call vCtrl.Load(mForm.mCurrentGlobalDataLocalSetting, "panelIniFile", mForm.panelIniFile.Controls)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub


    ''' <summary>
    ''' aItems is Nothing for an empty list. An empty list gets the menu variant for no rows, and
    ''' any other list gets the full row menu.
    ''' </summary>
    Private Sub CreateContextMenuOfGlobalData(ByVal aItems As ListViewItemSelectionChangedEventArgs)
        mContextMenuOfGlobalDataList = New AppMenuOfGlobalDataListViewClass(mForm, aItems, mForm.ImageList1)
        With mContextMenuOfGlobalDataList
            .MenuItemClear()
            If mForm.livGlobalDataList.Items.Count = 0 Then
                .AddCustomMenuOfGlobalDataNothing(AddressOf ContextMenuOfGlobalDataList_Click)
            Else
                .AddCustomMenuOfGlobalData(AddressOf ContextMenuOfGlobalDataList_Click)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Disables the clicked entry while its action runs and enables it again after each known
    ''' action. sender.tag is read late-bound. Delete reuses the button handler.
    ''' </summary>
    Private Sub ContextMenuOfGlobalDataList_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CType(sender, System.Windows.Forms.ToolStripMenuItem).Enabled = False
            Select Case sender.tag
                Case "CopyGlobalData"
                    CopyGlobalDataItem()
                    MenuEnabled(sender, True)
                Case "DeleteGlobalData"
                    BtnGlobalDataDelete_Click(Nothing, Nothing)
                    MenuEnabled(sender, True)
                Case "PasteOverRideGlobalData"
                    PasteOverRideGlobalDataItem("GlobalDataItemCopy")
                    MenuEnabled(sender, True)
                Case "PastePreviousGlobalData"
                    PasteGlobalDataItem(eListLocation.PreviousNode)
                    MenuEnabled(sender, True)
                Case "PasteNextGlobalData"
                    PasteGlobalDataItem(eListLocation.NextNode)
                    MenuEnabled(sender, True)
            End Select
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Copies every row into the "UpdateDataTemp" thread in one transaction, for UpdateData to
    ''' paste back. AddData takes the value first and the key second. Subitems are read by index, so
    ''' index 1 must be "MultiLine" and index 2 must be "String", as the column order gives.
    ''' </summary>
    Private Sub CopyAllGlobalDataItem()
        Dim vSaveTree As TreeDBClass
        Dim vTree As TreeDBClass
        vSaveTree = gConfigInfo.CreateThread("UpdateDataTemp")
        Call vSaveTree.Clear()
        Call vSaveTree.BeginTransaction()
        For Each vItem As ListViewItem In mForm.livGlobalDataList.Items
            vTree = vSaveTree.CreateThread("")
            Call vTree.AddData(vItem.Text, "Text")
            Call vTree.AddData(vItem.SubItems(1).Text, vItem.SubItems(1).Name)
            Call vTree.AddData(vItem.SubItems(2).Text, vItem.SubItems(2).Name)
        Next
        Call vSaveTree.Commit()
    End Sub

    ''' <summary>
    ''' Same layout as CopyAllGlobalDataItem, but only the selected rows go into
    ''' "GlobalDataItemCopy". The thread is cleared first, so each copy replaces the one before.
    ''' </summary>
    Private Sub CopyGlobalDataItem()
        Dim vSaveTree As TreeDBClass
        Dim vTree As TreeDBClass
        vSaveTree = gConfigInfo.CreateThread("GlobalDataItemCopy")
        Call vSaveTree.Clear()
        Call vSaveTree.BeginTransaction()
        For Each vItem As ListViewItem In mForm.livGlobalDataList.SelectedItems
            vTree = vSaveTree.CreateThread("")
            Call vTree.AddData(vItem.Text, "Text")
            Call vTree.AddData(vItem.SubItems(1).Text, vItem.SubItems(1).Name)
            Call vTree.AddData(vItem.SubItems(2).Text, vItem.SubItems(2).Name)
        Next
        Call vSaveTree.Commit()
        mMsg.MessageOut("文字列をコピーしました。", "正常", "")
    End Sub

    ''' <summary>
    ''' Merges the stored rows by name. A listed name gets its flag and string overwritten, and a
    ''' new name is appended with named subitems. Rows that exist only in the list stay. aName picks
    ''' the source thread: "GlobalDataItemCopy" for menu pastes or "UpdateDataTemp" for UpdateData.
    ''' </summary>
    Private Sub PasteOverRideGlobalDataItem(ByVal aName As String)
        Dim vSaveTree As TreeDBClass
        Dim vItem As ListViewItem
        vSaveTree = gConfigInfo.CreateThread(aName)
        For Each vString As String In vSaveTree.Keys
            Dim vKey As String
            vKey = vSaveTree.Thread(vString).DataValue("Text")
            If mForm.livGlobalDataList.Items.ContainsKey(vKey) Then
                With mForm.livGlobalDataList.Items(vKey)
                    .SubItems("MultiLine").Text = vSaveTree.Thread(vString).DataValue("MultiLine")
                    .SubItems("String").Text = vSaveTree.Thread(vString).DataValue("String")
                End With
            Else
                vItem = New ListViewItem(vKey)
                ' The item's Name is the key that Items.ContainsKey and Items(key) look up.
                ' Without it, pasted items could never be found again by name.
                vItem.Name = vKey
                vItem.SubItems.Add(vSaveTree.Thread(vString).DataValue("MultiLine")).Name = "MultiLine"
                vItem.SubItems.Add(vSaveTree.Thread(vString).DataValue("String")).Name = "String"
                mForm.livGlobalDataList.Items.Add(vItem)
            End If
        Next
        If aName = "UpdateDataTemp" Then
            mMsg.MessageOut("グローバルデータを上書きしました。", "正常", "")
        Else
            mMsg.MessageOut("文字列を上書き貼り付けしました。", "正常", "")

        End If
        If (mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType") OrElse (mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType") Then
            SaveGlobalDataSetting()
        End If
    End Sub

    ''' <summary>
    ''' The anchor is the row the menu was built for. Previous inserts at its index, Next inserts
    ''' one after it, and with no anchor the start is 0 or 1. Each pasted row goes after the one
    ''' before it, so an anchor at index 2 with Next puts two rows at 3 and 4 in copy order.
    ''' </summary>
    Private Sub PasteGlobalDataItem(ByVal aListLocation As eListLocation)
        Dim vSaveTree As TreeDBClass
        Dim vItem As ListViewItem
        vSaveTree = gConfigInfo.CreateThread("GlobalDataItemCopy")
        Dim vNextIndex As Integer = 0
        If mContextMenuOfGlobalDataList.ListViewItem IsNot Nothing Then
            vNextIndex = mContextMenuOfGlobalDataList.ListViewItem.Index
        End If
        If aListLocation = eListLocation.NextNode Then vNextIndex += 1

        ' Names are made unique against the list, so an insert-paste never merges into an existing
        ' row.
        For Each vString As String In vSaveTree.Keys
            Dim vGlobalData As String
            vGlobalData = GetUniqueNameOfGlobalDataItem(vSaveTree.Thread(vString).DataValue("Text"))
            vItem = New ListViewItem(vGlobalData)
            vItem.Name = vGlobalData
            vItem.SubItems.Add(vSaveTree.Thread(vString).DataValue("MultiLine")).Name = "MultiLine"
            vItem.SubItems.Add(vSaveTree.Thread(vString).DataValue("String")).Name = "String"
            mForm.livGlobalDataList.Items.Insert(vNextIndex, vItem)
            vNextIndex += 1
        Next
        mMsg.MessageOut("文字列を貼り付けしました。", "正常", "")
        ' Non-ini and non-db nodes are saved as a panel instead, which keeps the pasted rows in
        ' the local-setting store.
        If (mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType") OrElse (mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType") Then
            SaveGlobalDataSetting()
        Else
            SaveGlobalDataPanel()
        End If
    End Sub

    ''' <summary>
    ''' Returns aName unchanged if no row has that Name. Otherwise it keeps the leading non-digit
    ''' part and tries numbers from 1 upward. With "Path" and "Path1" listed, pasting "Path" returns
    ''' "Path2". ListView key lookups ignore case.
    ''' </summary>
    Private Function GetUniqueNameOfGlobalDataItem(ByVal aName As String) As String
        Dim vName As String
        Dim vNo As Integer
        vName = CommonLibClass.GetStringWithRegEx(aName, "^([^\d]+)", System.Text.RegularExpressions.RegexOptions.None)
        vNo = 1
        If Not mForm.livGlobalDataList.Items.ContainsKey(aName) Then
            Return aName
        End If
        Do
            If Not mForm.livGlobalDataList.Items.ContainsKey(vName & vNo) Then
                Return vName & vNo
            End If
            vNo += 1
        Loop
    End Function

    '現在選択されているグローバルドキュメントデータに対するグローバルデータメニューのクリック
    Private Sub ContextMenuOfReserveGlobalDataTree_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispatches on the Tag of the clicked tree-menu entry. For copy and clone, the edit
        ' panel's list and splitter are saved into a "Temp" thread before a new node is selected,
        ' because the selection switches the panel. Loading "Temp" afterward gives the new node
        ' the copied rows, and the rename starts once "Temp" is removed.
        Select Case sender.tag
            Case "CopyToReserveGlobalData", "CloneReserveGlobalData"
                Dim vSave As CtrlSaveLoadForTreeDBClass
                vSave = New CtrlSaveLoadForTreeDBClass(mForm)
                With vSave.Group("ReserveGlobalDataType")
                    Call .AddControlName("livGlobalDataList")
                    Call .AddControlName("splitGlobalDataEdit")
                End With
                Dim vKey As String
                vKey = "Temp"
                Call vSave.Save(mForm.mCurrentGlobalDataLocalSetting.CreateThread(vKey), "ReserveGlobalDataType", mForm.panelGlobalDataEdit.Controls)
                With mTreeCtrlOfGlobalData
                    mForm.tvGlobalData.SelectedNode = .AddNode(.GetNodes("LocalSetting"), _
                                                           "ReserveGlobalData", .GetUniqueTextOfNoInAllNode( _
                                                             .GetNode(.GetNode("LocalSetting"), 1).Nodes, "新規データ", True, "", Nothing), _
                                                             "ReserveGlobalData")
                End With
                Call vSave.Load(mForm.mCurrentGlobalDataLocalSetting.CreateThread(vKey), "ReserveGlobalDataType", mForm.panelGlobalDataEdit.Controls)
                Call mForm.mCurrentGlobalDataLocalSetting.RemoveData(vKey)
                mMsg.MessageOut("グローバルデータをコピー作成しました。", "正常", "")
                mForm.tvGlobalData.LabelEdit = True
                mForm.tvGlobalData.SelectedNode.BeginEdit()
            Case "UpdateData"
                ' The whole list is copied before the selection moves, since selecting the target
                ' node reloads the list. The snapshot is then merged into the target by name and
                ' saved there.
                Call CopyAllGlobalDataItem()

                ' The target branch depends only on the Text of the selected ini-file node. Any
                ' text other than this exact one selects the priroRoArrangement2 branch.
                If mForm.tvIniFileList.SelectedNode.Text = "priroRoArrangement.ini" Then
                    mForm.tvGlobalData.SelectedNode = mForm.tvGlobalData.Nodes("priroRoArrangement").Nodes("priroRoArrangementIni")
                Else
                    mForm.tvGlobalData.SelectedNode = mForm.tvGlobalData.Nodes("priroRoArrangement2").Nodes("priroRoArrangement2db")
                End If
                Call PasteOverRideGlobalDataItem("UpdateDataTemp")
            ' Like copy, but the saved list is loaded over the existing ini or db node. This
            ' replaces its rows instead of merging them by name, as UpdateData does, and the
            ' result is then written to the ini or db data.
            Case "ChangeData"
                Dim vSave As CtrlSaveLoadForTreeDBClass
                Dim vKey As String
                vSave = New CtrlSaveLoadForTreeDBClass(mForm)
                With vSave.Group("ReserveGlobalDataType")
                    Call .AddControlName("livGlobalDataList")
                    Call .AddControlName("splitGlobalDataEdit")
                End With
                vKey = "Temp"
                Call vSave.Save(mForm.mCurrentGlobalDataLocalSetting.CreateThread(vKey), "ReserveGlobalDataType", mForm.panelGlobalDataEdit.Controls)
                With mTreeCtrlOfGlobalData
                    If mForm.tvIniFileList.SelectedNode.Text = "priroRoArrangement.ini" Then
                        mForm.tvGlobalData.SelectedNode = .GetNode("\priroRoArrangement\priroRoArrangementIni\")
                    Else
                        mForm.tvGlobalData.SelectedNode = .GetNode("\priroRoArrangement2\priroRoArrangement2db\")
                    End If
                End With
                Call vSave.Load(mForm.mCurrentGlobalDataLocalSetting.CreateThread(vKey), "ReserveGlobalDataType", mForm.panelGlobalDataEdit.Controls)
                Call mForm.mCurrentGlobalDataLocalSetting.RemoveData(vKey)
                mMsg.MessageOut("グローバルデータを差し替えしました。", "正常", "")
                Call SaveGlobalDataSetting()
            ' Adds a child under the node the menu was built for, with a numbered "新規データ" text,
            ' and starts its rename.
            Case "NewReserveGlobalData"
                With mTreeCtrlOfGlobalData
                    mForm.tvGlobalData.SelectedNode = .AddNode(mContextMenuOfGlobalData.TreeNode.Nodes, _
                                                           "ReserveGlobalData", .GetUniqueTextOfNoInAllNode( _
                                                             .GetNode(mContextMenuOfGlobalData.TreeNode, 1).Nodes, "新規データ", True, "", Nothing), _
                                                             "ReserveGlobalData")
                End With
                mForm.tvGlobalData.LabelEdit = True
                mForm.tvGlobalData.SelectedNode.BeginEdit()
            Case "Rename"
                mForm.tvGlobalData.LabelEdit = True
                mContextMenuOfGlobalData.TreeNode.BeginEdit()
            Case "Delete"
                Dim vKeyName As String
                ' The parent is kept before Remove, because a removed node no longer has a parent
                ' to fall back to.
                Dim vParent As TreeNode = mContextMenuOfGlobalData.TreeNode.Parent
                vKeyName = mContextMenuOfGlobalData.TreeNode.Text
                With mTreeCtrlOfGlobalData
                    ' The key path is taken from the node while it is still in the tree. The stored
                    ' panel data is removed after the node, as removing the selected node can save
                    ' its panel back under that path when another node is selected.
                    Dim vPath As String = .GetFullPathOfKey(mContextMenuOfGlobalData.TreeNode)
                    Call mContextMenuOfGlobalData.TreeNode.Remove()
                    Call .RemovePanel(mForm.mCurrentGlobalDataLocalSetting, vPath)
                End With
                ' Mono selects no node after removing the selected last child; Windows selects its
                ' parent.
                If mForm.tvGlobalData.SelectedNode Is Nothing Then mForm.tvGlobalData.SelectedNode = vParent
                mMsg.MessageOut("グローバルデータ(LocalSetting)を削除しました。(" & vKeyName & ")", "正常", "")

            ' Swaps the node with its previous sibling. The expansion of both subtrees is saved
            ' before the move and restored after it. The stored data under the parent is swapped
            ' so that the store keeps the tree's order, and the menu is rebuilt for the moved
            ' node.
            Case "UpData"
                Dim vNode As TreeNode = mContextMenuOfGlobalData.TreeNode
                Dim vNextNode As TreeNode = mContextMenuOfGlobalData.TreeNode.Parent.Nodes(mContextMenuOfGlobalData.TreeNode.Index - 1)
                Dim vTreeLoad As TreeViewSaveLoadClass
                vTreeLoad = New TreeViewSaveLoadClass(mForm.tvGlobalData)
                vTreeLoad.SaveTreeViewExpanded(vNode.Nodes)
                vTreeLoad.SaveTreeViewExpanded(vNextNode.Nodes)
                Call mTreeCtrlOfGlobalData.MoveNode(vNode, vNextNode)
                Call vTreeLoad.LoadTreeViewExpanded()
                mForm.mCurrentGlobalDataLocalSetting.ThreadOfPath(mTreeCtrlOfGlobalData.GetFullPathOfKey(vNode.Parent)).SwapData(vNode.Name, vNextNode.Name)
                Call CreateContextMenuOfReserveGlobalData(vNode)
                mForm.tvGlobalData.ContextMenuStrip = mContextMenuOfGlobalData.ContextMenuStrip
            ' Mirror of UpData, using the next sibling.
            Case "DownData"
                Dim vNode As TreeNode = mContextMenuOfGlobalData.TreeNode
                Dim vNextNode As TreeNode = mContextMenuOfGlobalData.TreeNode.Parent.Nodes(mContextMenuOfGlobalData.TreeNode.Index + 1)
                Dim vTreeLoad As TreeViewSaveLoadClass
                vTreeLoad = New TreeViewSaveLoadClass(mForm.tvGlobalData)
                vTreeLoad.SaveTreeViewExpanded(vNode.Nodes)
                vTreeLoad.SaveTreeViewExpanded(vNextNode.Nodes)
                Call mTreeCtrlOfGlobalData.MoveNode(vNode, vNextNode)
                Call vTreeLoad.LoadTreeViewExpanded()
                mForm.mCurrentGlobalDataLocalSetting.ThreadOfPath(mTreeCtrlOfGlobalData.GetFullPathOfKey(vNode.Parent)).SwapData(vNode.Name, vNextNode.Name)
                Call CreateContextMenuOfReserveGlobalData(vNode)
                mForm.tvGlobalData.ContextMenuStrip = mContextMenuOfGlobalData.ContextMenuStrip
        End Select
    End Sub

    ''' <summary>
    ''' Ini data is cleared and refilled in list order with the row name as key and the string as
    ''' value; the multi-line flag is not stored, as loading recomputes it. For db data, the panel
    ''' must be saved to the local-setting store first, because the db list path is cleared and then
    ''' copied from that stored panel path.
    ''' </summary>
    Private Sub SaveGlobalDataSetting()
        Dim vTree As DataClass
        If mTvGlobalData.SelectedNode.Tag = "priroRoArrangementIniType" Then
            vTree = mForm.mArrangementSettingBasicSet.CreateThread("グローバルデータ")
            Call vTree.Clear()
            For Each vItem As System.Windows.Forms.ListViewItem In mForm.livGlobalDataList.Items
                Call vTree.AddData(vItem.SubItems("String").Text, vItem.Text)
            Next
            vTree = Nothing
        ElseIf (mTvGlobalData.SelectedNode.Tag = "priroRoArrangement2dbType") Then
            Call SaveGlobalDataPanel()
            Call mForm.mArrangement2Setting.ThreadOfPath("\Home\HomeType\livGlobalDataList\").Clear()
            Call mForm.mCurrentGlobalDataLocalSetting.CopyThread("\priroRoArrangement2\priroRoArrangement2db\priroRoArrangement2dbType\livGlobalDataList\", "\Home\HomeType\livGlobalDataList\", mForm.mArrangement2Setting)
        End If

    End Sub
    ''' <summary>
    ''' Re-runs the panel switch for the selected node only when the controller and the store exist
    ''' and the store's database file is on disk. A missing file or no selected node returns without
    ''' committing. When the controller is Nothing, the method goes straight to the commit.
    ''' </summary>
    Public Sub PanelChange()
        If (Not mTreeCtrlOfGlobalData Is Nothing) AndAlso (Not mForm.mCurrentGlobalDataLocalSetting Is Nothing) Then
            If System.IO.File.Exists(mForm.mCurrentGlobalDataLocalSetting.DatabaseFilePath) Then
                If Not mTvGlobalData.SelectedNode Is Nothing Then
                    mTreeCtrlOfGlobalData.ChangePanel(mForm, mTvGlobalData.SelectedNode, mForm.mCurrentGlobalDataLocalSetting)
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If
        If Not mForm.mCurrentGlobalDataLocalSetting Is Nothing Then
            Call mForm.mCurrentGlobalDataLocalSetting.Commit()
        End If
    End Sub
End Class
