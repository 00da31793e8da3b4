' Keeps a WinForms TreeView of arrangement settings in step with three ordered data stores on the
' main form: the per-setting process list, the property set holding display Text, and the detail
' set, whose entries are keyed \setting\ and \setting\process\. ShowSettingList rebuilds the whole
' tree from those stores. Tree events and a per-node context menu drive edits that change the
' stores first and then either patch the affected nodes or rebuild the tree, saving and restoring
' expansion state around the rebuild. Copy commands write settings or processes into the ProcCopy
' and SettingCopy areas of gConfigInfo, and paste commands read them back under unique names. Both
' InitializeSettingListTreeAndPanel and the TvSettingList property must run before the handlers
' and menu commands can work.
Imports System.Text.RegularExpressions
Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Public Class AppTreeAndPanelSetting
	Inherits AppBaseTreeAndPanel

	''' <summary>
	''' Tree helper for tvSettingList, created by InitializeSettingListTreeAndPanel. Label-edit
	''' uniqueness checks, check propagation, expand and collapse, and node moves all go through it,
	''' so it must exist before any of those run.
	''' </summary>
	Private WithEvents mTreeCtrlOfSettingList As BelvoRo.VB.TreeAndPanelContorlForTreeDBClass
	''' <summary>
	''' Event source for the handlers below. Because it is WithEvents, the AfterSelect, MouseClick,
	''' KeyUp and label-edit handlers only fire after the TvSettingList property assigns it.
	''' </summary>
	Private WithEvents mTvSettingList As TreeView
	''' <summary>
	''' Menu for the node that was last selected or right-clicked. It is replaced on every build,
	''' and its TreeNode is the node that every menu command acts on.
	''' </summary>
	Private mContextMenu As AppMenuClass

	Sub New(aForm As FormMain)
		MyBase.New(aForm)
	End Sub

	Public WriteOnly Property TvSettingList As TreeView
		Set(value As TreeView)
			mTvSettingList = value
		End Set
	End Property

	Private Sub TvSettingList_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles mTvSettingList.AfterSelect
		Try
			'キー操作も処理するのでコンテキストメニューの表示中は処理しない
			If mContextMenu Is Nothing Or (mContextMenu IsNot Nothing AndAlso mContextMenu.IsShowing = False) Then
				'ノードの選択時メニューを作成
				CreateContextMenuOfSettingList(mTvSettingList.SelectedNode)
				' CreateContextMenuOfSettingList has just assigned a fresh menu for the selected
				' node. It becomes the tree's ContextMenuStrip, so the next right-click or menu
				' key opens the menu for this node.
				If mContextMenu IsNot Nothing Then
					mTvSettingList.ContextMenuStrip = mContextMenu.ContextMenuStrip
				Else
					mTvSettingList.ContextMenuStrip = Nothing
				End If
				mTvSettingList.Focus()
			End If
		Catch ex As Exception
			' Exceptions are passed to ErrorMessage instead of escaping the event handler. Every
			' handler in this class follows the same pattern.
			ErrorMessage(ex)
		End Try
	End Sub

	Private Sub TvSettingList_MouseClick(sender As Object, e As MouseEventArgs) Handles mTvSettingList.MouseClick
		Try
			' Selecting the clicked node first makes the right-click menu act on the node under
			' the cursor. A change of selection also raises AfterSelect, which builds the menu
			' too. A click on empty space keeps the selection and its menu.
			If mTvSettingList.GetNodeAt(e.X, e.Y) Is Nothing Then Exit Sub
			mTvSettingList.SelectedNode = mTvSettingList.GetNodeAt(e.X, e.Y)
			' On a right click the menu is built again here, because AfterSelect does not fire
			' when the clicked node was already selected. The strip is then shown at the click
			' point, in the tree's client coordinates.
			If e.Button = MouseButtons.Right Then
				'右クリック時メニューを作成
				CreateContextMenuOfSettingList(mTvSettingList.SelectedNode)
				If mContextMenu IsNot Nothing Then
					mTvSettingList.ContextMenuStrip = mContextMenu.ContextMenuStrip
					mContextMenu.ContextMenuStrip.Show(mTvSettingList, New Point(e.X, e.Y))
				End If
			End If
		Catch ex As Exception
			ErrorMessage(ex)
		End Try
	End Sub

	Private Sub TvSettingList_KeyUp(sender As Object, e As KeyEventArgs) Handles mTvSettingList.KeyUp
		Try
			Dim aTreeView As TreeView = CType(sender, TreeView)
			' F2 starts inline editing only for settings (level 1) and processes (level 2). The
			' root at level 0 has no editable name.
			If e.KeyCode = Keys.F2 Then
				If aTreeView.SelectedNode IsNot Nothing Then
					If aTreeView.SelectedNode.Level = 1 OrElse aTreeView.SelectedNode.Level = 2 Then
						aTreeView.SelectedNode.BeginEdit()
					End If
				End If
			End If
		Catch ex As Exception
			ErrorMessage(ex)
		End Try
	End Sub

	Private Sub TvSettingList_BeforeLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles mTvSettingList.BeforeLabelEdit
		Try
			' This guards every edit start, including the BeginEdit calls from the rename menu
			' commands, so only levels 1 and 2 can ever be edited.
			If e.Node.Level <> 1 AndAlso e.Node.Level <> 2 Then
				e.CancelEdit = True
			End If
		Catch ex As Exception
			ErrorMessage(ex)
		End Try
	End Sub

	Private Sub TvSettingList_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles mTvSettingList.AfterLabelEdit
		Try
			' Label is Nothing when the edit is cancelled or the text is left unchanged, so
			' nothing is written in that case.
			If e.Label IsNot Nothing Then
				' A setting keeps its key and only its display Text changes. The new text is first
				' checked against the sibling settings, and a duplicate cancels the edit.
				If e.Node.Level = 1 Then
					If mTreeCtrlOfSettingList.ExistsUniqueText(e.Node.Parent.Nodes, e.Label, "", Nothing) Then
						mMsg.MessageOut("既に使用されている名前です。[" & e.Label & "]", "エラー", "")
						e.CancelEdit = True
					Else
						RenameBatch(e.Node.Name, e.Label)
					End If
				Else
					' A process name is the key in all three stores. The name is therefore checked
					' with the all-node variant of the helper, and RenameProc then renames it in
					' place.
					If mTreeCtrlOfSettingList.ExistsUniqueTextInAllNode(e.Node.Parent.Nodes, e.Label, "", Nothing) Then
						mMsg.MessageOut("既に使用されている名前です。[" & e.Label & "]", "エラー", "")
						e.CancelEdit = True
					Else
						RenameProc(e.Node.Parent.Tag, e.Node.Name, e.Label)
						' The node's key follows, as ShowSettingList would set it.
						e.Node.Name = e.Label
						e.Node.Tag = e.Label
					End If
				End If
			End If
		Catch ex As Exception
			' Cancelling on failure puts the old label back, so the tree never shows a name the
			' stores did not receive.
			e.CancelEdit = True
			ErrorMessage(ex)
		End Try
	End Sub

	Public Sub InitializeSettingListTreeAndPanel()
		' Must run before the tree events or menu commands that use mTreeCtrlOfSettingList.
		mTreeCtrlOfSettingList = New BelvoRo.VB.TreeAndPanelContorlForTreeDBClass(mForm, mForm.tvSettingList)
	End Sub

	Public Sub ShowSettingList()
		' Clearing the nodes loses their expansion state. Callers that want to keep it save it
		' with TreeViewSaveLoadClass before calling this method and load it afterwards.
		mForm.tvSettingList.Nodes.Clear()
		Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
		Dim vTreeDb As New BelvoRo.VB.DataClass

		' The Settings thread becomes the single level-0 node. Its name is also the first segment
		' of full key paths, which is why NodeMove strips it off.
		Dim vRootNode As DataClass = vTreeDb.CreateThread("Settings")
		vRootNode.AddData("Node", "ThreadType")
		vRootNode.AddData("設定一覧", "Text")
		vRootNode.AddData("FolderClose16", "ImageKey")
		vRootNode.AddData("設定一覧", "Tag")
		vRootNode.AddData("FolderClose16", "SelectedImageKey")
		vRootNode.AddData("FolderClose16", "StateImageKey")
		vRootNode.AddData("True", "IsExpanded")

		With mForm.mArrangementSettingProcSet
			' Level-1 nodes follow the key order of mArrangementSettingProcSet, so reordering that
			' store reorders the tree on the next rebuild.
			For Each vNodeName In .Key
				Dim vProcessNode As DataClass = vTreeDb.Thread("Settings").CreateThread(vNodeName)
				vProcessNode.AddData("Node", "ThreadType")
				' Display text comes from the \name\ property entry, while the Tag entry keeps the
				' setting key. A rename therefore changes only the text.
				vProcessNode.AddData(mForm.mArrangementSettingProcPropertySet.Thread("\" & vNodeName & "\").DataValue("Text"), "Text")
				' A schedule switch Value of "1" shows BatchOn16, and any other value shows
				' BatchOff16. ChangeIcon switches between the same two keys.
				If mForm.mArrangementSettingDetailSet.Thread("\" & vNodeName & "\").Thread("chkProcScheduleSw").DataValue("Value") = "1" Then
					vProcessNode.AddData("BatchOn16", "ImageKey")
					vProcessNode.AddData("BatchOn16", "SelectedImageKey")
					vProcessNode.AddData("BatchOn16", "StateImageKey")
				Else
					vProcessNode.AddData("BatchOff16", "ImageKey")
					vProcessNode.AddData("BatchOff16", "SelectedImageKey")
					vProcessNode.AddData("BatchOff16", "StateImageKey")
				End If
				vProcessNode.AddData(vNodeName, "Tag")
				vProcessNode.AddData("False", "IsExpanded")

				' Level-2 nodes use the process name for both Text and Tag. The ProcType in the
				' \setting\process\ detail entry picks the icon.
				For Each vSubNodeName In mForm.mArrangementSettingProcSet.Thread(vNodeName).Key
					Dim vSubProcessNode As DataClass = vTreeDb.Thread("Settings").Thread(vNodeName).CreateThread(vSubNodeName)
					vSubProcessNode.AddData("Node", "ThreadType")
					vSubProcessNode.AddData(vSubNodeName, "Text")
					vSubProcessNode.AddData(vSubNodeName, "Tag")
					' Each listed ProcType maps to one icon key, and
					' CreateContextMenuOfSettingList uses these keys to choose the process menu. A
					' type not listed here gets no image keys, and so it gets none of the custom
					' menus.
					Select Case mForm.mArrangementSettingDetailSet.Thread("\" & vNodeName & "\" & vSubNodeName & "\").DataValue("ProcType")
						Case "MOVE"
							vSubProcessNode.AddData("FileMove16", "ImageKey")
							vSubProcessNode.AddData("FileMove16", "SelectedImageKey")
							vSubProcessNode.AddData("FileMove16", "StateImageKey")
						Case "COPY"
							vSubProcessNode.AddData("FileCopy16", "ImageKey")
							vSubProcessNode.AddData("FileCopy16", "SelectedImageKey")
							vSubProcessNode.AddData("FileCopy16", "StateImageKey")
						Case "ANNO"
							vSubProcessNode.AddData("Anno16", "ImageKey")
							vSubProcessNode.AddData("Anno16", "SelectedImageKey")
							vSubProcessNode.AddData("Anno16", "StateImageKey")
						Case "OCR"
							vSubProcessNode.AddData("Ocr16", "ImageKey")
							vSubProcessNode.AddData("Ocr16", "SelectedImageKey")
							vSubProcessNode.AddData("Ocr16", "StateImageKey")
						Case "COMMAND"
							vSubProcessNode.AddData("Command16", "ImageKey")
							vSubProcessNode.AddData("Command16", "SelectedImageKey")
							vSubProcessNode.AddData("Command16", "StateImageKey")
						Case "Script"
							vSubProcessNode.AddData("Script16", "ImageKey")
							vSubProcessNode.AddData("Script16", "SelectedImageKey")
							vSubProcessNode.AddData("Script16", "StateImageKey")
						Case "Macro"
							vSubProcessNode.AddData("Macro16", "ImageKey")
							vSubProcessNode.AddData("Macro16", "SelectedImageKey")
							vSubProcessNode.AddData("Macro16", "StateImageKey")
						Case "QR"
							vSubProcessNode.AddData("Qr16", "ImageKey")
							vSubProcessNode.AddData("Qr16", "SelectedImageKey")
							vSubProcessNode.AddData("Qr16", "StateImageKey")
						Case "CreateDw"
							vSubProcessNode.AddData("Xdw16", "ImageKey")
							vSubProcessNode.AddData("Xdw16", "SelectedImageKey")
							vSubProcessNode.AddData("Xdw16", "StateImageKey")
					End Select
					vSubProcessNode.AddData("True", "IsExpanded")
				Next
			Next
		End With

		' The loader builds nodes from the description in Add mode. The root's checkbox is then
		' hidden, so only settings and processes take part in the checkbox-based bulk commands.
		vSaveLoad.TreeData = vTreeDb
		vSaveLoad.Load(Nothing, BelvoRo.VB.TreeViewSaveLoadClass.eCreateMode.Add, False)
		mForm.tvSettingList.HideCheckBox(mForm.tvSettingList.Nodes(0))
	End Sub

	''' <summary>
	''' aValue is the stored switch value: "0" turns monitoring off and any other value turns it on,
	''' matching ShowSettingList. The node's icon is changed directly, so no rebuild is needed.
	''' </summary>
	Private Sub ChangeMonitor(aValue As String, aNode As TreeNode)
		mForm.mArrangementSettingDetailSet.Thread("\" & aNode.Tag & "\").Thread("chkProcScheduleSw").AddData(aValue, "Value")
		If aValue = "0" Then
			ChangeIcon(False, aNode)
		Else
			ChangeIcon(True, aNode)
		End If
		mMsg.MessageOut(aNode.Text & "の監視を" & IIf(aValue = "0", "オフ", "オン") & "にしました。", "正常", "")
	End Sub

	Private Sub ChangeMonitorAll(aValue As String)
		With mContextMenu.TreeNode
			' Only checked direct children of the menu's node are switched; unchecked children and
			' deeper levels keep their values.
			For Each vNode As TreeNode In .Nodes
				If vNode.Checked Then
					ChangeMonitor(aValue, vNode)
				End If
			Next
		End With
	End Sub

	''' <summary>
	''' vRange is -1 to swap with the previous sibling or +1 to swap with the next one. The sibling
	''' is read by index without a bounds check, so callers must confirm it exists first.
	''' </summary>
	Private Sub NodeMove(vRange As Integer, aTreeView As TreeView, aTreeCtrl As BelvoRo.VB.TreeAndPanelContorlForTreeDBClass)
		Dim vNode1 As TreeNode = mContextMenu.TreeNode
		Dim vNode2 As TreeNode = mContextMenu.TreeNode.Parent.Nodes.Item(mContextMenu.TreeNode.Index + vRange)

		Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(aTreeView)
		' The expansion state of both subtrees is saved before the move and restored after it, so
		' it survives MoveNode.
		vSaveLoad.SaveTreeViewExpanded(vNode1.Nodes)
		vSaveLoad.SaveTreeViewExpanded(vNode2.Nodes)

		aTreeCtrl.MoveNode(vNode1, vNode2)
		vSaveLoad.LoadTreeViewExpanded()
		'データも入れ替え
		Dim vKey As String = aTreeCtrl.GetFullPathOfKey(vNode1.Parent)
		vKey = Regex.Replace(vKey, "^\\Settings", "")

		' The two names are swapped in the process-list store, which is the order ShowSettingList
		' follows on the next rebuild.
		mForm.mArrangementSettingProcSet.ThreadOfPath(vKey).SwapData(vNode1.Name, vNode2.Name, BelvoRo.VB.DataClass.eValueType.StringX)
		' Process entries are swapped one for one. For settings, each entry owns a run of process
		' entries, so the SwapData helper moves whole runs instead.
		If vKey <> "" Then
			mForm.mArrangementSettingProcPropertySet.SwapData(vKey & "\" & vNode1.Name & "\", vKey & "\" & vNode2.Name & "\", BelvoRo.VB.DataClass.eValueType.StringX)
			mForm.mArrangementSettingDetailSet.SwapData(vKey & "\" & vNode1.Name & "\", vKey & "\" & vNode2.Name & "\", BelvoRo.VB.DataClass.eValueType.StringX)
		Else
			SwapData(mForm.mArrangementSettingProcPropertySet, vNode1, vNode2)
			SwapData(mForm.mArrangementSettingDetailSet, vNode1, vNode2)
		End If
		vNode1.EnsureVisible()
	End Sub

	''' <summary>
	''' Swaps two neighbouring runs in a flat, ordered store. Each run is a setting entry \name\
	''' followed by its \name\process\ entries, with the process names read from
	''' mArrangementSettingProcSet.
	''' </summary>
	Private Sub SwapData(aTargetThread As DataClass, aNode1 As TreeNode, aNode2 As TreeNode)
		Dim vChanged As Boolean = False
		Dim vNode1Path = "\" & aNode1.Name & "\"
		Dim vNode2Path = "\" & aNode2.Name & "\"
		' Indexing the store with a key yields that key's position number. These two numbers mark
		' where the two runs start.
		Dim vNumber1 As Integer = aTargetThread(vNode1Path)
		Dim vNumber2 As Integer = aTargetThread(vNode2Path)

		'降順だったら入れ替え
		If vNumber1 > vNumber2 Then
			Dim vWorkNumber As Integer = vNumber2
			vNumber2 = vNumber1
			vNumber1 = vWorkNumber
			' vChanged records that aNode1 was the later one, which decides which run is written
			' back first.
			vChanged = True
		End If

		' Each run is cloned into a scratch store and then removed. Nothing before the earlier run
		' is removed, so vNumber1 stays the insertion point for both runs.
		Dim vMovingNodes1 As New DataClass
		vMovingNodes1.SetThread(vNode1Path, aTargetThread.Thread(vNode1Path).Clone(False, Nothing))
		aTargetThread.RemoveData(vNode1Path)
		For Each vName In mForm.mArrangementSettingProcSet.Thread(aNode1.Name).Key
			Dim vProcNodePath As String = vNode1Path & vName & "\"
			vMovingNodes1.SetThread(vProcNodePath, aTargetThread.Thread(vProcNodePath).Clone(False, Nothing))
			aTargetThread.RemoveData(vProcNodePath)
		Next

		Dim vMovingNodes2 As New DataClass
		vMovingNodes2.SetThread(vNode2Path, aTargetThread.Thread(vNode2Path).Clone(False, Nothing))
		aTargetThread.RemoveData(vNode2Path)
		For Each vName In mForm.mArrangementSettingProcSet.Thread(aNode2.Name).Key
			Dim vProcNodePath As String = vNode2Path & vName & "\"
			vMovingNodes2.SetThread(vProcNodePath, aTargetThread.Thread(vProcNodePath).Clone(False, Nothing))
			aTargetThread.RemoveData(vProcNodePath)
		Next

		' The run that was later is written first at vNumber1, and the other follows right after
		' it. Example: the order \A\, \A\p\, \B\, \B\q\, \B\r\ has A at 1 and B at 3. Both runs
		' are removed, B's three entries go to positions 1 to 3, vCount becomes 4, and A's two
		' entries go to 4 and 5.
		If vChanged = False Then
			Dim vCount As Integer = 0
			For Each vName In vMovingNodes2.Key
				' InsertThread places the key at the position, and SetThread then stores the
				' cloned content under it.
				aTargetThread.InsertThread(vNumber1 + vCount, vName)
				aTargetThread.SetThread(vName, vMovingNodes2.Thread(vName).Clone(False, Nothing))
				vCount += 1
			Next

			vCount += vNumber1

			Dim vCount2 As Integer = 0
			For Each vName In vMovingNodes1.Key
				aTargetThread.InsertThread(vCount + vCount2, vName)
				aTargetThread.SetThread(vName, vMovingNodes1.Thread(vName).Clone(False, Nothing))
				vCount2 += 1
			Next
		Else
			' In this branch aNode1's run was the later one, so it is written first.
			Dim vCount As Integer = 0
			For Each vName In vMovingNodes1.Key
				aTargetThread.InsertThread(vNumber1 + vCount, vName)
				aTargetThread.SetThread(vName, vMovingNodes1.Thread(vName).Clone(False, Nothing))
				vCount += 1
			Next

			vCount += vNumber1

			Dim vCount2 As Integer = 0
			For Each vName In vMovingNodes2.Key
				aTargetThread.InsertThread(vCount + vCount2, vName)
				aTargetThread.SetThread(vName, vMovingNodes2.Thread(vName).Clone(False, Nothing))
				vCount2 += 1
			Next
		End If
	End Sub

	''' <summary>
	''' A new menu is built on every call, bound to aNode. The node's icon key decides the item set:
	''' setting icons give the setting menu, the folder icon gives the root menu, and process icons
	''' give the process menu.
	''' </summary>
	Private Sub CreateContextMenuOfSettingList(aNode As TreeNode)
		'Callbackの定義
		Dim vCallBack As New BaseContextMenuClass.dClick(AddressOf ContextMenuOfSettingList_Click)

		'コンテキストメニューのインスタンス生成
		mContextMenu = New AppMenuClass(mForm, aNode, mForm.ImageList1)

		With mContextMenu
			.MenuItemClear()
			Select Case aNode.ImageKey
				Case "BatchOn16", "BatchOff16"
					'処理系
					.AddCustomMenuOfSettingNode(vCallBack, 1)
				Case "FolderClose16"
					'フォルダ系
					.AddCustomMenuOfSettingListNode(vCallBack, 1)
				Case "FileMove16", "FileCopy16", "Anno16", "Ocr16", "Command16", "Script16", "Macro16", "Qr16", "Xdw16"
					'処理部品系
					.AddCustomMenuOfProcNode(vCallBack)
			End Select
		End With
	End Sub

	Private Sub ContextMenuOfSettingList_Click(sender As Object, e As EventArgs)
		Try
			CType(sender, ToolStripMenuItem).Enabled = False
			' Dispatches on the Tag of the clicked item, read late-bound from sender. The item is
			' disabled first. The selection, monitor and successful move cases call MenuEnabled
			' afterwards; the rename, delete, copy and paste cases do not.
			Select Case sender.tag


				'##########処理監視スケジュール##########
				Case "CheckMonitorOn"	'一括監視オン
					ChangeMonitorAll("1")
					MenuEnabled(sender, True)
				Case "CheckMonitorOff"	'一括監視オフ
					ChangeMonitorAll("0")
					MenuEnabled(sender, True)
				Case "MonitorOn"	'監視オン
					ChangeMonitor("1", mContextMenu.TreeNode)
					MenuEnabled(sender, True)
				Case "MonitorOff"	'監視オフ
					ChangeMonitor("0", mContextMenu.TreeNode)
					MenuEnabled(sender, True)


				'##########選択系##########
				Case "AllBatchCheck", "AllProcCheck"	'すべて選択
					' The node is expanded so the changed checkboxes are visible, and then each
					' direct child is checked. Deeper levels are left as they are.
					With mContextMenu.TreeNode
						.Expand()
						For Each vNode As TreeNode In .Nodes
							vNode.Checked = True
						Next
					End With
					MenuEnabled(sender, True)

					'すべて選択解除
				Case "AllBatchCheckOff", "AllProcCheckOff"
					With mContextMenu.TreeNode
						.Expand()
						For Each vNode As TreeNode In .Nodes
							vNode.Checked = False

						Next
					End With
					MenuEnabled(sender, True)

					'次段をすべて選択
				Case "BatchNextAllCheck", "ProcNextAllCheck"
					' Check spreading is delegated to the tree helper and limited to the current
					' layer.
					mTreeCtrlOfSettingList.CheckToNextCheck(mContextMenu.TreeNode, BelvoRo.VB.TreeAndPanelContorlForTreeDBClass.eNodeRange.CurrentLayer)
					MenuEnabled(sender, True)

					'展開
				Case "Expand"
					mTreeCtrlOfSettingList.ExpandAllNode(mContextMenu.TreeNode)
					MenuEnabled(sender, True)

					'折りたたみ
				Case "Collapse"
					' After collapsing, the node is expanded again so its direct children stay in
					' view.
					mTreeCtrlOfSettingList.CollapseAllNode(mContextMenu.TreeNode)
					mContextMenu.TreeNode.Expand()
					MenuEnabled(sender, True)


				'##########移動系##########
				Case "UpBatch", "UpProc"	'上に移動
					' Moving up needs a previous sibling, so nothing happens for the first node.
					If mContextMenu.TreeNode.Index > 0 Then
						NodeMove(-1, mForm.tvSettingList, mTreeCtrlOfSettingList)
						MenuEnabled(sender, True)
						'コンテキストメニューの再作成
						CreateContextMenuOfSettingList(mForm.tvSettingList.SelectedNode)
						If mContextMenu IsNot Nothing Then
							mForm.tvSettingList.ContextMenuStrip = mContextMenu.ContextMenuStrip
						End If
					End If

				Case "DownBatch", "DownProc"	'下に移動
					' Moving down needs a next sibling, so nothing happens for the last node.
					If mContextMenu.TreeNode.Index < mContextMenu.TreeNode.Parent.Nodes.Count - 1 Then
						NodeMove(1, mForm.tvSettingList, mTreeCtrlOfSettingList)
						MenuEnabled(sender, True)
						'コンテキストメニューの再作成
						CreateContextMenuOfSettingList(mForm.tvSettingList.SelectedNode)
						If mContextMenu IsNot Nothing Then
							mForm.tvSettingList.ContextMenuStrip = mContextMenu.ContextMenuStrip
						End If
					End If


				'##########Batch操作系##########
				Case "RenameBatch"	'Batch名変更
					' Starts inline editing. As with F2, BeforeLabelEdit and AfterLabelEdit then
					' validate and store the name.
					mContextMenu.TreeNode.BeginEdit()

				Case "DeleteBatch"	'Batch削除
					' Deleting changes only the stores, so the tree is rebuilt from them.
					' Expansion state is saved before the rebuild and restored after it.
					DeleteBatch()
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()

				Case "DeleteBatchOnlyChecked"	'チェックしたBatch削除
					DeleteBatchOnlyChecked()
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()

				Case "CopyBatch"	'Batchコピー
					' Copying touches only the clipboard area, so the tree is not rebuilt.
					CopyBatch()

				Case "CopyBatchOnlyChecked"	'チェックしたBatchコピー
					CopyBatchOnlyChecked()

				Case "PasteBatchBefore"	'Batch貼り付け（前）
					PasteBatch(eNodeLocation.PreviousNode)
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					' The selected node's index is read before the rebuild. Afterwards, selecting
					' that same index under the root picks the first pasted setting, which now
					' sits where the target was.
					Dim vIndex As Integer = mForm.tvSettingList.SelectedNode.Index
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()
					mForm.tvSettingList.SelectedNode = mForm.tvSettingList.Nodes.Item(0).Nodes.Item(vIndex)

				Case "PasteBatchAfter"	'Batch貼り付け（後）
					PasteBatch(eNodeLocation.NextNode)
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					Dim vIndex As Integer = mForm.tvSettingList.SelectedNode.Index
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()
					' The first pasted setting lands right after the target, hence vIndex + 1.
					mForm.tvSettingList.SelectedNode = mForm.tvSettingList.Nodes.Item(0).Nodes.Item(vIndex + 1)

				Case "PasteBatchInner"	'Batch貼り付け（内部）
					' The last child's index is read before pasting, and the first pasted setting
					' follows it. For example, 3 existing settings give index 2, so the selection
					' goes to index 3. With no children, vIndex is -1 and index 0 is chosen.
					Dim vIndex As Integer = mContextMenu.TreeNode.Nodes.Count - 1
					PasteBatch(eNodeLocation.InnerEndNode)
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()
					mForm.tvSettingList.SelectedNode = mForm.tvSettingList.Nodes.Item(0).Nodes.Item(vIndex + 1)

				'##########処理系##########
				Case "RenameProc"	'処理部品名変更
					mContextMenu.TreeNode.BeginEdit()

				Case "DeleteProc"	'処理部品削除
					DeleteProc()
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()

				Case "CopyProc"	'処理部品コピー
					CopyProc()

				Case "CopyProcOnlyChecked"	'チェックした処理部品コピー
					CopyProcOnlyChecked()

				Case "PasteProcBefore"	'処理部品貼り付け（前）
					PasteProc(eNodeLocation.PreviousNode)
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					Dim vIndex As Integer = mForm.tvSettingList.SelectedNode.Index
					' The parent index is kept as well, because after the rebuild process nodes
					' can only be reached through their setting.
					Dim vParentIndex As Integer = mForm.tvSettingList.SelectedNode.Parent.Index
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()
					mForm.tvSettingList.SelectedNode = mForm.tvSettingList.Nodes.Item(0).Nodes.Item(vParentIndex).Nodes.Item(vIndex)

				Case "PasteProcAfter"	'処理部品貼り付け（後）
					PasteProc(eNodeLocation.NextNode)
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					Dim vIndex As Integer = mForm.tvSettingList.SelectedNode.Index
					Dim vParentIndex As Integer = mForm.tvSettingList.SelectedNode.Parent.Index
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()
					' vIndex is the target's own index, so the selection returns to the target,
					' and the pasted processes follow it.
					mForm.tvSettingList.SelectedNode = mForm.tvSettingList.Nodes.Item(0).Nodes.Item(vParentIndex).Nodes.Item(vIndex)

				Case "PasteProcInner"	'処理部品貼り付け（内部）
					PasteProc(eNodeLocation.InnerEndNode)
					Dim vSaveLoad As New BelvoRo.VB.TreeViewSaveLoadClass(mForm.tvSettingList)
					vSaveLoad.SaveTreeViewExpanded(mForm.tvSettingList.Nodes)
					' Here the selected node is the setting itself. It is reselected by index and
					' expanded to show the pasted processes.
					Dim vIndex As Integer = mForm.tvSettingList.SelectedNode.Index
					ShowSettingList()
					vSaveLoad.LoadTreeViewExpanded()
					mForm.tvSettingList.SelectedNode = mForm.tvSettingList.Nodes.Item(0).Nodes.Item(vIndex)
					mForm.tvSettingList.SelectedNode.Expand()

			End Select
		Catch ex As Exception
			ErrorMessage(ex)
		End Try
	End Sub

	''' <summary>
	''' Removes one process from all three stores: its name from the setting's list, and its
	''' \setting\process\ property and detail entries. No other entries are searched for the name,
	''' which is what the warning message tells the user.
	''' </summary>
	Private Sub DeleteProc()
		Dim vSettingName As String = mContextMenu.TreeNode.Parent.Tag
		Dim vProcName As String = mContextMenu.TreeNode.Tag

		mForm.mArrangementSettingProcSet.Thread(vSettingName).RemoveData(vProcName)
		mForm.mArrangementSettingProcPropertySet.RemoveData("\" & vSettingName & "\" & vProcName & "\")
		mForm.mArrangementSettingDetailSet.RemoveData("\" & vSettingName & "\" & vProcName & "\")

		mMsg.MessageOut("処理(" & vProcName & ")を削除しました。", "正常", "")
		mMsg.MessageOut("処理は文書移動の処理などが処理名を参照している場合があるので、該当する場合はeDocArrangementの設定画面を開いて再選択後に保存してください。", "警告", "")
	End Sub

	''' <summary>
	''' Renames a process key in all three stores while keeping its position. The new key is
	''' inserted at the old key's position, filled, and then the old key is removed. Example: with
	''' \A\P1\ at 5, \A\P2\ is inserted at 5 and cloned from \A\P1\, now at 6; removing \A\P1\
	''' leaves \A\P2\ at 5.
	''' </summary>
	Private Sub RenameProc(aSettingName As String, aProcName As String, aProcText As String)
		Dim vNumber As Integer

		With mForm.mArrangementSettingProcSet
			vNumber = .Thread(aSettingName).Number(aProcName)

			.Thread(aSettingName).InsertThread(vNumber, aProcText)
			.Thread(aSettingName).RemoveData(aProcName)
		End With
		With mForm.mArrangementSettingProcPropertySet
			vNumber = .Number("\" & aSettingName & "\" & aProcName & "\")
			.InsertThread(vNumber, "\" & aSettingName & "\" & aProcText & "\")
			' The clone must be taken before RemoveData, because the old entry is its only source.
			.SetThread("\" & aSettingName & "\" & aProcText & "\", .Thread("\" & aSettingName & "\" & aProcName & "\").Clone(False, Nothing))
			' The stored Text follows the new name, so it matches the new key.
			.Thread("\" & aSettingName & "\" & aProcText & "\").AddData(aProcText, "Text")
			.RemoveData("\" & aSettingName & "\" & aProcName & "\")
		End With
		With mForm.mArrangementSettingDetailSet
			vNumber = .Number("\" & aSettingName & "\" & aProcName & "\")
			.InsertThread(vNumber, "\" & aSettingName & "\" & aProcText & "\")
			.SetThread("\" & aSettingName & "\" & aProcText & "\", .Thread("\" & aSettingName & "\" & aProcName & "\").Clone(False, Nothing))
			.RemoveData("\" & aSettingName & "\" & aProcName & "\")
		End With

		mMsg.MessageOut("処理名の変更は文書移動の処理などが処理名を参照している場合があるので、該当する場合はeDocArrangementの設定画面を開いて再選択後に保存してください。", "警告", "")
	End Sub

	Private Sub DeleteBatch()
		DeleteBatchSub(mContextMenu.TreeNode.Tag)
	End Sub

	Private Sub DeleteBatchOnlyChecked()
		' Only checked direct children of the menu's node are deleted. The caller rebuilds the
		' tree afterwards.
		With mContextMenu.TreeNode
			For Each vNode1 As TreeNode In .Nodes
				If vNode1.Checked Then
					DeleteBatchSub(vNode1.Tag)
				End If
			Next
		End With
	End Sub

	''' <summary>
	''' Removes the setting from the process list, then removes every property and detail entry
	''' whose key starts with \name\. This covers the setting entry and all of its process entries,
	''' and the trailing backslash keeps \A\ from matching \AB\.
	''' </summary>
	Private Sub DeleteBatchSub(aSettingName As String)
		mForm.mArrangementSettingProcSet.RemoveData(aSettingName)

		Dim vCount As Integer = mForm.mArrangementSettingProcPropertySet.Count
		' Positions are scanned from the last down to 1, so a removal never shifts an entry that
		' is still to be visited. Scanning upward would skip the entry that follows each removed
		' one.
		Do While vCount > 0
			If mForm.mArrangementSettingProcPropertySet.DataKeyOfNumber(vCount).IndexOf("\" & aSettingName & "\") = 0 Then
				mForm.mArrangementSettingProcPropertySet.RemoveDataOfNumber(vCount)
			End If
			vCount -= 1
		Loop

		vCount = mForm.mArrangementSettingDetailSet.Count
		Do While vCount > 0
			If mForm.mArrangementSettingDetailSet.DataKeyOfNumber(vCount).IndexOf("\" & aSettingName & "\") = 0 Then
				mForm.mArrangementSettingDetailSet.RemoveDataOfNumber(vCount)
			End If
			vCount -= 1
		Loop

		mMsg.MessageOut("設定(" & aSettingName & ")を削除しました。", "正常", "")
	End Sub

	''' <summary>
	''' Pastes the processes stored by CopyProc into the menu node's setting, in all three stores.
	''' They go before or after the target process, or at the end of the setting.
	''' </summary>
	Private Sub PasteProc(nodeLocation As eNodeLocation)
		Dim vProcCopyClipboard = gConfigInfo.CreateThread("ProcCopy")
		Dim vTargetNode As TreeNode = mContextMenu.TreeNode
		Dim vSettingName As String
		' Pasting inside a setting that already has processes is turned into pasting after its
		' last process. Only an empty setting keeps InnerEndNode, and there entries are appended
		' and names are kept as copied.
		If nodeLocation = eNodeLocation.InnerEndNode Then
			vSettingName = vTargetNode.Tag
			If vTargetNode.Nodes.Count > 0 Then
				vTargetNode = vTargetNode.Nodes.Item(vTargetNode.Nodes.Count - 1)
				nodeLocation = eNodeLocation.NextNode
			End If
		Else
			vSettingName = vTargetNode.Parent.Tag
		End If
		Dim vCount As Integer = 0

		For Each vKey In vProcCopyClipboard.Keys()
			' Keys are normalized by collapsing doubled backslashes before they are used to read
			' the stored entry.
			vKey = vKey.Replace("\\", "\")
			Dim vProcName As String = vProcCopyClipboard.Thread(vKey).DataValue("ProcName")
			Dim vSettingNameOnClipBoard As String = vProcCopyClipboard.Thread(vKey).DataValue("SettingName")
			Dim vNumber As Integer = 0
			Dim vNewProcName As String = ""

			If nodeLocation <> eNodeLocation.InnerEndNode Then
				' The target's position is read again on each pass. With PreviousNode, each item
				' therefore goes right before the target, and the copied order is kept.
				vNumber = mForm.mArrangementSettingProcSet.Thread(vSettingName).Number(vTargetNode.Tag)
				vNewProcName = GetUniqueProcName(vTargetNode.Parent.Tag, vProcName)
			Else
				vNewProcName = vProcName
			End If

			Select Case nodeLocation
				Case eNodeLocation.InnerEndNode
					mForm.mArrangementSettingProcSet.Thread(vSettingName).CreateThread(vNewProcName)
				Case eNodeLocation.PreviousNode
					mForm.mArrangementSettingProcSet.Thread(vSettingName).InsertThread(vNumber, vNewProcName)
				Case eNodeLocation.NextNode
					' With NextNode the target does not move, so the vCount items already pasted
					' are skipped. For example, a target at 2 with three items gives positions 3,
					' 4 and 5.
					mForm.mArrangementSettingProcSet.Thread(vSettingName).InsertThread(vNumber + vCount + 1, vNewProcName)
			End Select

			' CopyProcSub stored the data under the original full key \setting\process\, which is
			' rebuilt here to read it. The new key uses the destination setting and the unique
			' name.
			Dim vProcNameOnClipBoard As String = "\" & vSettingNameOnClipBoard & "\" & vProcName & "\"
			Dim vProcNameOnMemory As String = "\" & vSettingName & "\" & vNewProcName & "\"

			Dim vKeyOfTreeNodeTarget As String = ""
			If nodeLocation <> eNodeLocation.InnerEndNode Then
				vKeyOfTreeNodeTarget = "\" & vSettingName & "\" & vTargetNode.Tag & "\"
				vNumber = mForm.mArrangementSettingProcPropertySet.Number(vKeyOfTreeNodeTarget)
			End If

			Select Case nodeLocation
				Case eNodeLocation.InnerEndNode
					' The stored property data is carried through ThreadOfDataClass into the new
					' entry, which is created or inserted at a position chosen the same way as for
					' the process list.
					vProcCopyClipboard.Thread(vKey).Thread("ProcPropertySet").Thread(vProcNameOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingProcPropertySet.CreateThread(vProcNameOnMemory))
				Case eNodeLocation.PreviousNode
					vProcCopyClipboard.Thread(vKey).Thread("ProcPropertySet").Thread(vProcNameOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingProcPropertySet.InsertThread(vNumber, vProcNameOnMemory))
				Case eNodeLocation.NextNode
					vProcCopyClipboard.Thread(vKey).Thread("ProcPropertySet").Thread(vProcNameOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingProcPropertySet.InsertThread(vNumber + vCount + 1, vProcNameOnMemory))
			End Select

			' The Text entry is reset to the new name, because the copied data still carries the
			' original one.
			mForm.mArrangementSettingProcPropertySet.Thread(vProcNameOnMemory).AddData(vNewProcName, "Text")

			If nodeLocation <> eNodeLocation.InnerEndNode Then
				vNumber = mForm.mArrangementSettingDetailSet.Number(vKeyOfTreeNodeTarget)
			End If

			Select Case nodeLocation
				Case eNodeLocation.InnerEndNode
					vProcCopyClipboard.Thread(vKey).Thread("DetailSet").Thread(vProcNameOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingDetailSet.CreateThread(vProcNameOnMemory))
				Case eNodeLocation.PreviousNode
					vProcCopyClipboard.Thread(vKey).Thread("DetailSet").Thread(vProcNameOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingDetailSet.InsertThread(vNumber, vProcNameOnMemory))
				Case eNodeLocation.NextNode
					vProcCopyClipboard.Thread(vKey).Thread("DetailSet").Thread(vProcNameOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingDetailSet.InsertThread(vNumber + vCount + 1, vProcNameOnMemory))
			End Select
			vCount += 1

			mMsg.MessageOut("処理(" & vNewProcName & ")を貼り付けました。", "正常", "")
			mMsg.MessageOut("処理は文書移動の処理などが処理名を参照している場合があるので、該当する場合はeDocArrangementの設定画面を開いて再選択後に保存してください。", "警告", "")
			mMsg.MessageOut("ファイル間のコピーではグローバルデータの参照エラーにご注意ください。", "警告", "")
		Next
	End Sub

	''' <summary>
	''' Pastes the settings stored by CopyBatch under new setting names, each with its process list
	''' and its property and detail entries.
	''' </summary>
	Private Sub PasteBatch(nodeLocation As eNodeLocation)
		Dim vSettingCopyClipboard = gConfigInfo.CreateThread("SettingCopy")
		Dim vTargetNode As TreeNode = mContextMenu.TreeNode

		' As in PasteProc, pasting inside the root when settings already exist becomes pasting
		' after the last setting.
		If nodeLocation = eNodeLocation.InnerEndNode Then
			If vTargetNode.Nodes.Count > 0 Then
				vTargetNode = vTargetNode.Nodes.Item(vTargetNode.Nodes.Count - 1)
				nodeLocation = eNodeLocation.NextNode
			End If
		End If
		Dim vCount As Integer = 0

		For Each vKey In vSettingCopyClipboard.Keys()
			vKey = vKey.Replace("\\", "\")

			Dim vSettingName As String = vSettingCopyClipboard.Thread(vKey).DataValue("SettingName")
			Dim vSettingText As String = vSettingCopyClipboard.Thread(vKey).DataValue("SettingText")
			Dim vNumber As Integer = 0
			Dim vNewSettingName As String = ""
			If nodeLocation <> eNodeLocation.InnerEndNode Then
				' The target's position is read again for each setting. PreviousNode therefore
				' keeps the copied order, and NextNode uses vCount to skip the settings already
				' pasted.
				vNumber = mForm.mArrangementSettingProcSet.Number(vTargetNode.Tag)
				' The new name is always built from the non-digit prefix plus a number. For
				' example, Setting3 becomes Setting1 when that name is free.
				vNewSettingName = GetUniqueSettingName(vSettingName)
			Else
				vNewSettingName = GetUniqueSettingName(vSettingName)
			End If

			'設定とグルーバルデータ内部連番用のインデックス部分設定
			Dim vThread As Object = Nothing
			' Only the process-list store places the setting by position. Its property and detail
			' entries below are appended with CreateThread.
			Select Case nodeLocation
				Case eNodeLocation.InnerEndNode
					vThread = mForm.mArrangementSettingProcSet.CreateThread(vNewSettingName)
				Case eNodeLocation.PreviousNode
					vThread = mForm.mArrangementSettingProcSet.InsertThread(vNumber, vNewSettingName)
				Case eNodeLocation.NextNode
					vThread = mForm.mArrangementSettingProcSet.InsertThread(vNumber + vCount + 1, vNewSettingName)
			End Select
			vCount += 1
			' The stored process list is carried into the new setting entry.
			vSettingCopyClipboard.Thread(vKey).Thread("ProcSet").ThreadOfDataClass(vThread)

			Dim vText As String = ""
			For Each vReplaceKey In vSettingCopyClipboard.Thread(vKey).Thread("ProcPropertySet").Keys
				vReplaceKey = vReplaceKey.Replace("\\", "\")
				' The pattern drops the first path segment so the rest can be re-rooted under the
				' new name. For example, with new name A2, \A\P1\ becomes \A2\P1\ and \A\ becomes
				' \A2\.
				Dim vReplaceKeyOnClipBoard As String = "\" & vSettingName & CommonLibClass.GetStringWithRegEx(vReplaceKey, "\\[^\\]+(.+)", RegexOptions.None)
				Dim vReplaceKeyOnMemory As String = "\" & vNewSettingName & CommonLibClass.GetStringWithRegEx(vReplaceKey, "\\[^\\]+(.+)", RegexOptions.None)
				vSettingCopyClipboard.Thread(vKey).Thread("ProcPropertySet").Thread(vReplaceKeyOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingProcPropertySet.CreateThread(vReplaceKeyOnMemory))
				' The setting's own entry gets a Text that is unique among the other settings. It
				' is kept in vText for the message.
				If vReplaceKeyOnClipBoard = "\" & vSettingName & "\" Then
					mForm.mArrangementSettingProcPropertySet.Thread(vReplaceKeyOnMemory).AddData(GetUniqueSettingText(vReplaceKeyOnMemory, vSettingText), "Text")
					vText = mForm.mArrangementSettingProcPropertySet.Thread(vReplaceKeyOnMemory).DataValue("Text")
				End If
			Next
			For Each vReplaceKey In vSettingCopyClipboard.Thread(vKey).Thread("DetailSet").Keys
				vReplaceKey = vReplaceKey.Replace("\\", "\")
				Dim vReplaceKeyOnClipBoard As String = "\" & vSettingName & CommonLibClass.GetStringWithRegEx(vReplaceKey, "\\[^\\]+(.+)", RegexOptions.None)
				Dim vReplaceKeyOnMemory As String = "\" & vNewSettingName & CommonLibClass.GetStringWithRegEx(vReplaceKey, "\\[^\\]+(.+)", RegexOptions.None)
				vSettingCopyClipboard.Thread(vKey).Thread("DetailSet").Thread(vReplaceKeyOnClipBoard).ThreadOfDataClass(mForm.mArrangementSettingDetailSet.CreateThread(vReplaceKeyOnMemory))
			Next

			mMsg.MessageOut("設定(" & vText & ")を貼り付けました。", "正常", "")
		Next
		mMsg.MessageOut("ファイル間のコピーではグローバルデータの参照エラーにご注意ください。", "警告", "")
	End Sub

	''' <summary>
	''' Returns the copied name when the setting has no process by that name. Otherwise it returns
	''' the non-digit prefix plus the first free number: if Move2 is taken, Move1 is returned, or
	''' Move3 if Move1 is also taken.
	''' </summary>
	Private Function GetUniqueProcName(aSettingName As String, aProcName As String) As String
		Dim vBaseName As String = CommonLibClass.GetStringWithRegEx(aProcName, "^([^\d]+)", RegexOptions.None)
		Dim vNumber As Integer = 1

		While True
			If mForm.mArrangementSettingProcSet.Thread(aSettingName).Exists(aProcName) = False Then
				Return aProcName
			End If
			If mForm.mArrangementSettingProcSet.Thread(aSettingName).Exists(vBaseName & vNumber) = False Then
				Return vBaseName & vNumber
			End If
			vNumber += 1
		End While
	End Function

	''' <summary>
	''' Unlike GetUniqueProcName, this never tries the name as given. It starts at prefix plus 1 and
	''' counts up until the process list has no such setting.
	''' </summary>
	Private Function GetUniqueSettingName(aName As String) As String
		Dim vBaseName As String = CommonLibClass.GetStringWithRegEx(aName, "^([^\d]+)", RegexOptions.None)
		Dim vNumber As Integer = 1

		While True
			If mForm.mArrangementSettingProcSet.Exists(vBaseName & vNumber) = False Then
				Return vBaseName & vNumber
			End If
			vNumber += 1
		End While
	End Function

	''' <summary>
	''' aName is the new setting's own \name\ key, left out so that its copied Text does not count
	''' against itself. aText is kept when no other setting uses it; otherwise the prefix gets the
	''' first free number.
	''' </summary>
	Private Function GetUniqueSettingText(aName As String, aText As String) As String
		Dim vBaseName As String = CommonLibClass.GetStringWithRegEx(aText, "^([^\d]+)", RegexOptions.None)
		Dim vNumber As Integer = 1

		'既存のSettingTextのリストアップ
		With mForm.mArrangementSettingProcSet
			Dim vNameText As New Dictionary(Of String, String)
			For Each vKey In .Key
				Dim vThreadPath As String = "\" & vKey & "\"
				Dim vSettingText As String = mForm.mArrangementSettingProcPropertySet.Thread(vThreadPath).DataValue("Text")
				If vThreadPath <> aName Then
					If vNameText.ContainsKey(vSettingText) = False Then
						vNameText.Add(vSettingText, "")
					End If
				End If
			Next

			If vNameText.ContainsKey(aText) = False Then
				Return aText
			End If
			While True
				If vNameText.ContainsKey(vBaseName & vNumber) = False Then
					Return vBaseName & vNumber
				End If
				vNumber += 1
			End While
		End With
	End Function

	Private Sub CopyProc()
		' The ProcCopy area is cleared and then filled inside one transaction, so each copy
		' replaces the previous one.
		Dim vCopyArea As BelvoRo.VB.TreeDBClass = gConfigInfo.CreateThread("ProcCopy")

		vCopyArea.Clear()
		vCopyArea.BeginTransaction()
		CopyProcSub(vCopyArea, mContextMenu.TreeNode)
		vCopyArea.Commit()
	End Sub

	Private Sub CopyProcOnlyChecked()
		Dim vCopyArea As BelvoRo.VB.TreeDBClass = gConfigInfo.CreateThread("ProcCopy")

		vCopyArea.Clear()
		vCopyArea.BeginTransaction()
		With mContextMenu.TreeNode
			For Each vNode1 As TreeNode In .Nodes
				If vNode1.Checked Then
					CopyProcSub(vCopyArea, vNode1)
				End If
			Next
		End With
		vCopyArea.Commit()
	End Sub

	''' <summary>
	''' Each copied process becomes one new entry holding ProcName, SettingName, and its property
	''' and detail data. Both are stored under the full \setting\process\ key that PasteProc looks
	''' up.
	''' </summary>
	Private Sub CopyProcSub(aTreeDb As BelvoRo.VB.TreeDBClass, aTargetNode As TreeNode)
		Dim vProcInfo As BelvoRo.VB.TreeDBClass = aTreeDb.CreateThread("")

		vProcInfo.AddData(aTargetNode.Tag, "ProcName")
		vProcInfo.AddData(aTargetNode.Parent.Tag, "SettingName")
		Dim vKey As String = "\" & aTargetNode.Parent.Tag & "\" & aTargetNode.Tag & "\"

		aTreeDb.ImportData(vProcInfo.CreateThread("ProcPropertySet").CreateThread(vKey), mForm.mArrangementSettingProcPropertySet.Thread(vKey))
		aTreeDb.ImportData(vProcInfo.CreateThread("DetailSet").CreateThread(vKey), mForm.mArrangementSettingDetailSet.Thread(vKey))

		mMsg.MessageOut("処理(" & aTargetNode.Text & ")をコピーしました。", "正常", "")
	End Sub

	Private Sub CopyBatch()
		Dim vCopyArea As BelvoRo.VB.TreeDBClass = gConfigInfo.CreateThread("SettingCopy")

		vCopyArea.Clear()
		vCopyArea.BeginTransaction()
		CopyBatchSub(vCopyArea, mContextMenu.TreeNode)
		vCopyArea.Commit()
	End Sub

	Private Sub CopyBatchOnlyChecked()
		Dim vCopyArea As BelvoRo.VB.TreeDBClass = gConfigInfo.CreateThread("SettingCopy")

		vCopyArea.Clear()
		vCopyArea.BeginTransaction()
		With mContextMenu.TreeNode
			For Each vNode1 As TreeNode In .Nodes
				If vNode1.Checked Then
					CopyBatchSub(vCopyArea, vNode1)
				End If
			Next
		End With
		vCopyArea.Commit()
	End Sub

	''' <summary>
	''' Stores SettingName, SettingText and the process list, then the property and detail entries
	''' for the setting and for each of its processes. This is the layout PasteBatch walks.
	''' </summary>
	Private Sub CopyBatchSub(aTreeDb As BelvoRo.VB.TreeDBClass, aTargetNode As TreeNode)
		Dim vProcInfo As BelvoRo.VB.TreeDBClass = aTreeDb.CreateThread("")

		vProcInfo.AddData(aTargetNode.Tag, "SettingName")
		vProcInfo.AddData(aTargetNode.Text, "SettingText")

		'処理情報設定
		aTreeDb.ImportData(vProcInfo.CreateThread("ProcSet"), mForm.mArrangementSettingProcSet.Thread(aTargetNode.Tag))
		Dim vKey As String = "\" & aTargetNode.Tag & "\"
		aTreeDb.ImportData(vProcInfo.CreateThread("ProcPropertySet").CreateThread(vKey), mForm.mArrangementSettingProcPropertySet.Thread(vKey))
		For Each vProcName In mForm.mArrangementSettingProcSet.Thread(aTargetNode.Tag).Key
			Dim vProcKey As String = vKey & vProcName & "\"
			aTreeDb.ImportData(vProcInfo.CreateThread("ProcPropertySet").CreateThread(vProcKey), mForm.mArrangementSettingProcPropertySet.Thread(vProcKey))
		Next

		'処理詳細設定
		aTreeDb.ImportData(vProcInfo.CreateThread("DetailSet").CreateThread(vKey), mForm.mArrangementSettingDetailSet.Thread(vKey))
		For Each vProcName In mForm.mArrangementSettingProcSet.Thread(aTargetNode.Tag).Key
			Dim vProcKey As String = vKey & vProcName & "\"
			aTreeDb.ImportData(vProcInfo.CreateThread("DetailSet").CreateThread(vProcKey), mForm.mArrangementSettingDetailSet.Thread(vProcKey))
		Next

		mMsg.MessageOut("設定(" & aTargetNode.Text & ")をコピーしました。", "正常", "")
	End Sub

	''' <summary>
	''' Only the display Text changes. The setting key, which the other stores and the node Tags
	''' use, stays the same.
	''' </summary>
	Private Sub RenameBatch(aBatchName As String, aBatchText As String)
		mForm.mArrangementSettingProcPropertySet.Thread("\" & aBatchName & "\").AddData(aBatchText, "Text")
	End Sub

	''' <summary>
	''' Sets all three image keys, so the icon is the same whether or not the node is selected. The
	''' two keys are the same pair ShowSettingList chooses from.
	''' </summary>
	Private Sub ChangeIcon(aMonitorMode As Boolean, aNode As TreeNode)
		If aMonitorMode Then
			aNode.ImageKey = "BatchOn16"
			aNode.SelectedImageKey = "BatchOn16"
			aNode.StateImageKey = "BatchOn16"
			Return
		End If
		aNode.ImageKey = "BatchOff16"
		aNode.SelectedImageKey = "BatchOff16"
		aNode.StateImageKey = "BatchOff16"
	End Sub

End Class
