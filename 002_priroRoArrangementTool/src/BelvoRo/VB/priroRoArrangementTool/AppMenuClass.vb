' Builds the right-click menus for the nodes of a tree view, with one builder method for each kind
' of node (INI and DB files, AppData folders, folders, setting lists, settings, mail servers and
' process nodes). Each builder appends items to the inherited mContextMenuStrip through the base
' class's AddMenu and AddSeparator, and hands every item the same click delegate it was given.
' Items that share a name and label, such as the several "Copy" entries, differ only in the fifth
' string argument (for example "CopyIniFile" or "UpProc"). Callers construct the object with the
' form, the node and an image list, then call one builder. The Up/Down enabled states, and the
' folder menu's Paste state, are worked out from the node's position and the clipboard at that
' moment and are not refreshed later.
Imports System.Text.RegularExpressions

Namespace BelvoRo.VB.priroRoArrangementTool
''' <summary>
''' アプリケーション用カスタムコンテキストメニュークラス
''' </summary>
Public Class AppMenuClass
    Inherits BaseContextMenuClass

    ''' <summary>
    ''' 対象のTreeNode
    ''' </summary>
    Private mTreeNode As TreeNode

    ''' <summary>
    ''' 対象のTreeNodeを取得・設定します
    ''' </summary>
    ''' <value>TreeNode</value>
    ''' <returns>TreeNode</returns>
    Public Property TreeNode() As TreeNode
        Get
            Return mTreeNode
        End Get
        Set(ByVal vTreeNode As TreeNode)
            ' Replacing the node only affects builders called afterwards; Up/Down items already
            ' added keep the enabled state computed from the previous node.
            mTreeNode = vTreeNode
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New(ByVal vForm As Form, ByVal vTreeNode As TreeNode, ByVal vImageList As ImageList)
        ' The base constructor runs first, so mContextMenuStrip exists before the ImageList is
        ' assigned to it below.
        MyBase.New(vForm)
        mTreeNode = vTreeNode
        ' The image list is attached before any builder runs, so the image names passed to AddMenu
        ' ("Copy16", "Delete16", "Up16" and so on) are given with the list already in place; an
        ' empty string is passed where an item has no image.
        mContextMenuStrip.ImageList = vImageList
    End Sub


    ''' <summary>
    ''' コンテキストメニューに[コピー]を追加します（priroRoArrangement.ini）
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfArrangementIniInAppDataNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' Differs from the DB builder below only in passing "CopyIniFile" rather than
            ' "CopyDbFile", which tells the click handler what kind of file to copy.
            AddMenu(pClick, .Items, "Copy", "コピー(&C)", "CopyIniFile", "Copy16", Keys.Control Or Keys.C, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューに[コピー]を追加します（priroRoArrangement.db）
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfArrangement2DbInAppDataNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' Same name, label, image and Ctrl+C shortcut as the INI copy item; only "CopyDbFile"
            ' separates the two.
            AddMenu(pClick, .Items, "Copy", "コピー(&C)", "CopyDbFile", "Copy16", Keys.Control Or Keys.C, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューに[この設定を適用],[コピー],[削除]を追加します
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfArrangementIniNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' Keys.None gives this item no shortcut, unlike Copy (Ctrl+C) and Delete (Ctrl+Delete)
            ' below, which do have one.
            AddMenu(pClick, .Items, "UpdateIniFile", "この設定を適用する(&U)", "UpdateIniFile", "", Keys.None, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "Copy", "コピー(&C)", "CopyIniFile", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteIniFile", "Delete16", Keys.Control Or Keys.Delete, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューに[この設定を適用],[コピー],[削除]を追加します(priroRoArrangement2.db)
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfArrangement2DbNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' The DB node menu has an extra group for converting to text, placed between "apply"
            ' and copy/delete, each group set off by its own separator.
            AddMenu(pClick, .Items, "UpdateDbFile", "この設定を適用する(&U)", "UpdateDbFile", "", Keys.None, True)
            AddSeparator(Nothing, "")
            ' The label's access key is &U, the same as the "apply" item above.
            AddMenu(pClick, .Items, "DbToText", "この設定をテキストファイルに変換(&U)", "DbToText", "", Keys.None, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "Copy", "コピー(&C)", "CopyDbFile", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteDbFile", "Delete16", Keys.Control Or Keys.Delete, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューに[エクスプローラーで開く]を追加します
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfUserAppDataFolderNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' The four "open in Explorer" builders add one identical-looking item and differ only
            ' in the fifth argument (user or all-users folder, with or without V2), which is what
            ' tells the folders apart for the handler.
            AddMenu(pClick, .Items, "OpenExplorer", "エクスプローラーで開く(&E)", "OpenExplorerFromUserAppDataFolder", "", Keys.None, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューに[エクスプローラーで開く]を追加します
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfAllUsersAppDataFolderNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' All-users variant of the item above; only the fifth argument changes.
            AddMenu(pClick, .Items, "OpenExplorer", "エクスプローラーで開く(&E)", "OpenExplorerFromAllUserAppDataFolder", "", Keys.None, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューに[エクスプローラーで開く]を追加します
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfUserAppDataFolderNodeV2(ByVal pClick As dClick)
        With mContextMenuStrip
            ' V2 variant of the per-user folder item.
            AddMenu(pClick, .Items, "OpenExplorer", "エクスプローラーで開く(&E)", "OpenExplorerFromUserAppDataFolderV2", "", Keys.None, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューに[エクスプローラーで開く]を追加します
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfAllUsersAppDataFolderNodeV2(ByVal pClick As dClick)
        With mContextMenuStrip
            ' V2 variant of the all-users folder item.
            AddMenu(pClick, .Items, "OpenExplorer", "エクスプローラーで開く(&E)", "OpenExplorerFromAllUserAppDataFolderV2", "", Keys.None, True)
        End With
    End Sub

    ''' <summary>
    ''' コンテキストメニューにフォルダ操作に関するメニューを追加します
    ''' </summary>
    ''' <param name="pClick">クリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfFolderTopNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' The top folder node has no rename, paste or Up/Down entries, so this builder never
            ' reads mTreeNode.
            AddMenu(pClick, .Items, "OpenExplorer", "エクスプローラーで開く(&E)", "OpenExplorer", "", Keys.None, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "CreateFolder", "フォルダ作成", "CreateFolder", "", Keys.None, True)
        End With
    End Sub

    ''' <summary>
    ''' フォルダNode用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    ''' <param name="vTreeNode">選択されたTreeNode</param>
    Public Sub AddCustomMenuOfFolderNode(ByVal pClick As dClick, ByVal vTreeNode As TreeNode)
        With mContextMenuStrip
            ' The vTreeNode argument is not read here; like the other builders, this one works
            ' only from mContextMenuStrip and the delegate.
            AddMenu(pClick, .Items, "OpenExplorer", "エクスプローラーで開く(&E)", "OpenExplorer", "", Keys.None, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameFolder", "", Keys.None, True)
            AddMenu(pClick, .Items, "CreateFolder", "フォルダ作成", "CreateFolder", "", Keys.None, True)
            AddSeparator(Nothing, "")

            ' Despite its name, this flag is also set by a matching .db file; it becomes True if
            ' any entry on the clipboard matches either pattern, and the loop does not stop at the
            ' first match.
            Dim ContainsIniFile As Boolean = False

            ' The clipboard is read while the menu is built, so Paste reflects what was copied
            ' before the right-click. If the clipboard holds no file list, for example only text,
            ' the loop is skipped and Paste is added disabled.
            If (Clipboard.ContainsFileDropList) Then
                For Each clipSubject As String In Clipboard.GetFileDropList()
                    ' A non-empty result counts as a match. The pattern is anchored only at the
                    ' end and is case-sensitive: "C:\x\priroRoArrangement.ini" and
                    ' "C:\x\OldeDocArrangement.ini" match, but "priroRoArrangement.ini.bak" and
                    ' "EDOCARRANGEMENT.INI" do not.
                    If Not CommonLibClass.GetStringWithRegEx(clipSubject, "(priroRoArrangement\.ini)$", RegexOptions.None) = "" Then
                        ContainsIniFile = True
                    End If
                    If Not CommonLibClass.GetStringWithRegEx(clipSubject, "(priroRoArrangement2\.db)$", RegexOptions.None) = "" Then
                        ContainsIniFile = True
                    End If
                Next
            End If

            ' Paste is always added, so the menu layout stays the same either way; only Enabled
            ' changes. For example, a drop list of "C:\a\priroRoArrangement2.db" and
            ' "C:\a\readme.txt" enables it, while a list of only "C:\a\readme.txt" disables it.
            If (ContainsIniFile) Then
                AddMenu(pClick, .Items, "Paste", "貼り付け(&V)", "PasteIniFile", "", Keys.Control Or Keys.V, True)
            Else
                ' AddMenu returns the item it created, so Enabled can be set on the call's result
                ' without keeping a variable.
                AddMenu(pClick, .Items, "Paste", "貼り付け(&V)", "PasteIniFile", "", Keys.Control Or Keys.V, True).Enabled = False
            End If
            AddSeparator(Nothing, "")

            ' Ctrl+I, Ctrl+E and Ctrl+L are assigned here. The setting-list and setting menus
            ' reuse Ctrl+E and Ctrl+L for their own expand and collapse items, with different
            ' fifth arguments ("Expand" rather than "ExpandAll").
            AddMenu(pClick, .Items, "ExpandAllIni", "設定ファイルのあるフォルダを全て展開する(&I)", "ExpandAllIni", "", Keys.Control Or Keys.I, True)
            AddMenu(pClick, .Items, "ExpandAll", "全て展開する(&E)", "ExpandAll", "", Keys.Control Or Keys.E, True)
            AddMenu(pClick, .Items, "CollapseAll", "全て折りたたむ(&L)", "CollapseAll", "", Keys.Control Or Keys.L, True)

        End With
    End Sub

    ''' <summary>
    ''' 設定リストノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    ''' <param name="version">Batch Version</param>
    Public Sub AddCustomMenuOfSettingListNode(ByVal pClick As dClick, ByVal version As Integer)
        With mContextMenuStrip
            ' Only version 1 gets the monitor on/off group and its separator; any other value,
            ' such as 2 or 0, starts the menu at "copy only checked".
            If version = 1 Then
                AddMenu(pClick, .Items, "CheckMonitorOn", "チェックされている設定の監視をオンにする(&N)", "CheckMonitorOn", "", Keys.None, True)
                AddMenu(pClick, .Items, "CheckMonitorOff", "チェックされている設定の監視をオフにする(&F)", "CheckMonitorOff", "", Keys.None, True)
                AddSeparator(Nothing, "")
            End If
            ' The setting-list menu has no Up/Down pair, so it does not read mTreeNode and places
            ' no demand on the node's parent.
            AddMenu(pClick, .Items, "CopyOnlyChecked", "チェックされている設定のみコピー(&T)", "CopyBatchOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.C, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "PasteBatchInner", "中に設定を貼り付け(&I)", "PasteBatchInner", "", Keys.None, True)
            AddSeparator(Nothing, "")
            ' Check and uncheck all use Ctrl+A and Ctrl+U and the Check16 and CheckOff16 images,
            ' as in the setting, folder and loop-process menus.
            AddMenu(pClick, .Items, "AllSettingCheckOn", "全ての設定をチェックする(&A)", "AllBatchCheck", "Check16", Keys.Control Or Keys.A, True)
            AddMenu(pClick, .Items, "AllSettingCheckOff", "全ての設定のチェックを外す(&U)", "AllBatchCheckOff", "CheckOff16", Keys.Control Or Keys.U, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "DeleteOnlyChecked", "チェックされている設定・フォルダのみ削除(&T)", "DeleteBatchOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.D, True)
            AddSeparator(Nothing, "")
            ' The expand and collapse items pass "Expand" and "Collapse" as the fifth argument,
            ' unlike "ExpandAll" and "CollapseAll" in the folder-tree menu.
            AddMenu(pClick, .Items, "Expand", "全て展開する(&B)", "Expand", "", Keys.Control Or Keys.E, True)
            AddMenu(pClick, .Items, "Collapse", "全て折りたたむ(&M)", "Collapse", "", Keys.Control Or Keys.L, True)
        End With
    End Sub

    ''' <summary>
    ''' メールサーバーノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    ''' <param name="version">Batch Version</param>
    Public Sub AddCustomMenuOfMailServerNode(ByVal pClick As dClick, ByVal version As Integer)
        With mContextMenuStrip
            ' Rename uses F2 here, as in every builder from this one down to the process menus;
            ' the folder-tree rename above has no shortcut.
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameBatch", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteBatch", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "BatchNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "CopyBatch", "設定をコピー(&C)", "CopyBatch", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "PasteBatchBefore", "直前に設定を貼り付け(&P)", "PasteBatchBefore", "", Keys.Control Or Keys.V, True)
            AddMenu(pClick, .Items, "PasteBatchAfter", "直後に設定を貼り付け(&K)", "PasteBatchAfter", "", Keys.None, True)
            AddSeparator(Nothing, "")
            ' Up is disabled for the first child. mTreeNode must be set before this builder is
            ' called, or reading Index fails.
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpBatch", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpBatch", "Up16", Keys.Control Or Keys.Up, True)
            End If
            ' Down is disabled when the node is the last of its siblings. For example, with 3
            ' siblings Count - 1 = 2, so the node at Index 2 gets Down disabled; a single child at
            ' Index 0 gets both Up and Down disabled. mTreeNode.Parent must not be Nothing, so
            ' this builder needs a node below the root.
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownBatch", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownBatch", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 設定ノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfSettingNode(ByVal pClick As dClick, ByVal version As Integer)

        With mContextMenuStrip
            ' Same version rule as the setting-list menu: only version 1 adds the monitor items
            ' and their separator.
            If version = 1 Then
                AddMenu(pClick, .Items, "MonitorOn", "監視をオンにする(&O)", "MonitorOn", "", Keys.None, True)
                AddMenu(pClick, .Items, "MonitorOff", "監視をオフにする(&F)", "MonitorOff", "", Keys.None, True)
                AddSeparator(Nothing, "")
            End If
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameBatch", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteBatch", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "BatchNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "CopyBatch", "設定をコピー(&C)", "CopyBatch", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "PasteBatchBefore", "直前に設定を貼り付け(&P)", "PasteBatchBefore", "", Keys.Control Or Keys.V, True)
            AddMenu(pClick, .Items, "PasteBatchAfter", "直後に設定を貼り付け(&K)", "PasteBatchAfter", "", Keys.None, True)
            AddSeparator(Nothing, "")
            ' A setting node accepts processes pasted inside it, and it also carries the
            ' process-level check and copy items (AllProcCheck, CopyProcOnlyChecked).
            AddMenu(pClick, .Items, "PasteProcInner", "中に処理を貼り付け(&I)", "PasteProcInner", "", Keys.None, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "AllProcCheck", "全ての処理をチェック(&A)", "AllProcCheck", "Check16", Keys.Control Or Keys.A, True)
            AddMenu(pClick, .Items, "AllProcCheckOff", "全ての処理のチェックを外す(&U)", "AllProcCheckOff", "CheckOff16", Keys.Control Or Keys.U, True)
            AddMenu(pClick, .Items, "CopyOnlyChecked", "チェックされている処理のみコピー(&T)", "CopyProcOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.C, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "Expand", "全て展開する(&B)", "Expand", "", Keys.Control Or Keys.E, True)
            AddMenu(pClick, .Items, "Collapse", "全て折りたたむ(&M)", "Collapse", "", Keys.Control Or Keys.L, True)
            AddSeparator(Nothing, "")
            ' This builder ends with the same Up/Down rule as the mail-server builder and has the
            ' same need for a non-null mTreeNode with a parent.
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpBatch", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpBatch", "Up16", Keys.Control Or Keys.Up, True)
            End If
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownBatch", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownBatch", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' フォルダノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfFolderNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' The folder overload that takes only the delegate; it has the same name as the
            ' folder-tree builder above, and VB picks between them by the argument count.
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameBatch", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteBatch", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "BatchNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "CopyOnlyChecked", "チェックされている設定のみコピー(&T)", "CopyBatchOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.C, True)
            AddMenu(pClick, .Items, "CopyBatch", "設定フォルダをコピー(&C)", "CopyBatch", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "PasteBatchBefore", "直前に設定を貼り付け(&P)", "PasteBatchBefore", "", Keys.Control Or Keys.V, True)
            AddMenu(pClick, .Items, "PasteBatchAfter", "直後に設定を貼り付け(&K)", "PasteBatchAfter", "", Keys.None, True)
            ' A setting folder accepts settings pasted before it, after it or inside it, all three
            ' in one group.
            AddMenu(pClick, .Items, "PasteBatchInner", "中に設定を貼り付け(&I)", "PasteBatchInner", "", Keys.None, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "AllProcCheck", "全ての設定をチェック(&A)", "AllProcCheck", "Check16", Keys.Control Or Keys.A, True)
            AddMenu(pClick, .Items, "AllProcCheckOff", "全ての設定のチェックを外す(&U)", "AllProcCheckOff", "CheckOff16", Keys.Control Or Keys.U, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "DeleteOnlyChecked", "チェックされている設定・フォルダのみ削除(&L)", "DeleteBatchOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.D, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "Expand", "全て展開する(&B)", "Expand", "", Keys.Control Or Keys.E, True)
            AddMenu(pClick, .Items, "Collapse", "全て折りたたむ(&M)", "Collapse", "", Keys.Control Or Keys.L, True)
            AddSeparator(Nothing, "")
            ' First-child check for Up, as in the other builders that move nodes.
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpBatch", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpBatch", "Up16", Keys.Control Or Keys.Up, True)
            End If
            ' Last-child check for Down; it also needs mTreeNode.Parent to be non-null.
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownBatch", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownBatch", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 処理ノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfProcNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' Process menus pass the Proc-suffixed strings (RenameProc, DeleteProc, UpProc,
            ' DownProc) rather than the Batch ones, so the handler can tell a process node from a
            ' setting node.
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameProc", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteProc", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "ProcNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "Copy", "処理をコピー(&C)", "CopyProc", "Copy16", Keys.Control Or Keys.C, True)
            ' Both paste items use the name "Add" and are told apart by PasteProcBefore and
            ' PasteProcAfter. Only the "before" item gets Ctrl+V.
            AddMenu(pClick, .Items, "Add", "直前に処理を貼り付け(&P)", "PasteProcBefore", "", Keys.Control Or Keys.V, True)
            AddMenu(pClick, .Items, "Add", "直後に処理を貼り付け(&K)", "PasteProcAfter", "", Keys.None, True)
            AddSeparator(Nothing, "")
            ' A process is moved with UpProc and DownProc, under the same first-child and
            ' last-child rules as the setting nodes.
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True)
            End If
            ' As in the other builders, a process node without a parent would fail here on
            ' Parent.Nodes.
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 処理ノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfProcNodeV2(ByVal pClick As dClick)
        With mContextMenuStrip
            ' Builds the same items in the same order as AddCustomMenuOfProcNode.
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameProc", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteProc", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "ProcNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "Copy", "処理をコピー(&C)", "CopyProc", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "Add", "直前に処理を貼り付け(&P)", "PasteProcBefore", "", Keys.Control Or Keys.V, True)
            AddMenu(pClick, .Items, "Add", "直後に処理を貼り付け(&K)", "PasteProcAfter", "", Keys.None, True)
            AddSeparator(Nothing, "")
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True)
            End If
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' ループ可能処理ノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    ''' <remarks>ループ処理の有無で処理を分ける機能を追加（親ノードがループ処理なら「直前」「直後」にペーストのメニューを表示しない）</remarks>
    Public Sub AddCustomMenuOfLoopProcNode(ByVal pClick As dClick, ByVal aParentTag As String)
        With mContextMenuStrip
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameProc", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteProc", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "BatchNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "Copy", "処理をコピー(&C)", "CopyProc", "Copy16", Keys.Control Or Keys.C, True)
            ' aParentTag is compared as a whole string. A value that is not in the list, including
            ' an empty string, falls through to Case Else and gets both paste items.
            Select Case aParentTag
                Case "OpenXdwType", "ReadTextType", "SearchFileType", "SearchProcessType", "XdwGetAnnotationType", "ExecuteSqlType"
                    '指定された処理は1つしか追加できないため、以下の処理を行わない。
                Case Else
                    ' Reached only when the tag is outside the listed types. For example, with
                    ' aParentTag "ReadTextType" the menu goes straight from Copy to the separator
                    ' and PasteProcInner, with no before/after items.
                    AddMenu(pClick, .Items, "Add", "直前に処理を貼り付け(&P)", "PasteProcBefore", "", Keys.Control Or Keys.V, True)
                    AddMenu(pClick, .Items, "Add", "直後に処理を貼り付け(&K)", "PasteProcAfter", "", Keys.None, True)
            End Select
            AddSeparator(Nothing, "")
            ' Pasting inside stays available whatever the tag is, so a loop process can still take
            ' child processes.
            AddMenu(pClick, .Items, "PasteProcInner", "中に処理を貼り付け(&I)", "PasteProcInner", "", Keys.None, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "AllProcCheck", "全ての処理をチェック(&A)", "AllProcCheck", "Check16", Keys.Control Or Keys.A, True)
            AddMenu(pClick, .Items, "AllProcCheckOff", "全ての処理のチェックを外す(&U)", "AllProcCheckOff", "CheckOff16", Keys.Control Or Keys.U, True)
            AddMenu(pClick, .Items, "CopyOnlyChecked", "チェックされている処理のみコピー(&T)", "CopyProcOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.C, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "DeleteOnlyChecked", "チェックされている処理のみ削除(&L)", "DeleteBatchOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.D, True)
            AddSeparator(Nothing, "")
            ' The Up/Down rule does not depend on aParentTag; only the position among siblings
            ' decides it.
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True)
            End If
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' ループ内の処理を持つ内部処理ノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfProcWithLoopNode(ByVal pClick As dClick)
        ' The same as the plain process menu, with a PasteProcInner group added before Up/Down.
        With mContextMenuStrip
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameProc", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteProc", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "ProcNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "Copy", "処理をコピー(&C)", "CopyProc", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "Add", "直前に処理を貼り付け(&P)", "PasteProcBefore", "", Keys.Control Or Keys.V, True)
            AddMenu(pClick, .Items, "Add", "直後に処理を貼り付け(&K)", "PasteProcAfter", "", Keys.None, True)
            AddSeparator(Nothing, "")
            ' The separator that follows keeps the inner-paste item in its own group, apart from
            ' the move items.
            AddMenu(pClick, .Items, "PasteProcInner", "中に処理を貼り付け(&I)", "PasteProcInner", "", Keys.None, True)
            AddSeparator(Nothing, "")
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True)
            End If
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 分岐処理、条件ノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfIfProcNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' The branch/condition menu has the same items as the plain process menu, including
            ' Up/Down.
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameProc", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteProc", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "NextAllCheck", "次のチェックまで全てチェック(&N)", "ProcNextAllCheck", "NextCheck16", Keys.Control Or Keys.Shift Or Keys.A, True)
            AddMenu(pClick, .Items, "Copy", "処理をコピー(&C)", "CopyProc", "Copy16", Keys.Control Or Keys.C, True)
            AddMenu(pClick, .Items, "Add", "直前に処理を貼り付け(&P)", "PasteProcBefore", "", Keys.Control Or Keys.V, True)
            AddMenu(pClick, .Items, "Add", "直後に処理を貼り付け(&K)", "PasteProcAfter", "", Keys.None, True)
            AddSeparator(Nothing, "")
            If (mTreeNode.Index = 0) Then
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Up", "上へ", "UpProc", "Up16", Keys.Control Or Keys.Up, True)
            End If
            If (mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1) Then
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True).Enabled = False
            Else
                AddMenu(pClick, .Items, "Down", "下へ", "DownProc", "Down16", Keys.Control Or Keys.Down, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 分岐処理、条件IfElse-Then ノード用カスタムコンテキストメニュー追加
    ''' </summary>
    ''' <param name="pClick">ノードクリック時実行デリゲートメソッド</param>
    Public Sub AddCustomMenuOfIfElseThenProcNode(ByVal pClick As dClick)
        With mContextMenuStrip
            ' The IfElse-Then menu has no Up/Down and no before/after paste, so it never reads
            ' mTreeNode and works for a node whose Parent is Nothing.
            AddMenu(pClick, .Items, "Rename", "名前を変更(&R)", "RenameProc", "", Keys.F2, True)
            AddMenu(pClick, .Items, "Delete", "削除", "DeleteProc", "Delete16", Keys.Control Or Keys.Delete, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "AllProcCheck", "全ての処理をチェック(&A)", "AllProcCheck", "Check16", Keys.Control Or Keys.A, True)
            AddMenu(pClick, .Items, "AllProcCheckOff", "全ての処理のチェックを外す(&U)", "AllProcCheckOff", "CheckOff16", Keys.Control Or Keys.U, True)
            AddMenu(pClick, .Items, "CopyOnlyChecked", "チェックされている処理のみコピー(&T)", "CopyProcOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.C, True)
            AddSeparator(Nothing, "")
            AddMenu(pClick, .Items, "DeleteOnlyChecked", "チェックされている処理のみ削除(&L)", "DeleteBatchOnlyChecked", "", Keys.Control Or Keys.Shift Or Keys.D, True)
            AddSeparator(Nothing, "")
            ' Unlike the other builders, the inner-paste item comes last here, with no separator
            ' after it.
            AddMenu(pClick, .Items, "PasteProcInner", "中に処理を貼り付け(&I)", "PasteProcInner", "", Keys.None, True)
        End With
    End Sub

End Class
End Namespace
