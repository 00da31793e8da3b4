' A context menu for the list view. It keeps the item from the selection-change event it was
' created with and offers two layouts: one for a selected item and one for empty space. Both
' layouts build items through the click-enabled AddMenu with one shared callback. Neither clears
' the strip first, so rebuilding needs MenuItemClear beforehand.
Imports System.Windows.Forms
Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Namespace BelvoRo.VB.priroRoArrangementTool

    '----------------------------------------------------------------------
    ' アプリケーション固有のコンテキストメニュークラス[リストビュー用]
    '----------------------------------------------------------------------
    Public Class AppMenuOfGlobalDataListViewClass
        Inherits BaseContextMenuClass

        '選択されたアイテム
        Private mListViewItem As ListViewItem
        Property ListViewItem As ListViewItem
            Get
                Return Me.mListViewItem
            End Get
            Set(ByVal Value As ListViewItem)
                Me.mListViewItem = Value
            End Set
        End Property

        '---------------------------------------------------------------------------
        ' コンストラクタ
        '---------------------------------------------------------------------------
        Public Sub New(vForm As Form, aItems As ListViewItemSelectionChangedEventArgs, vImageList As ImageList)

            MyBase.New(vForm)

            '画像付きメニュー用にイメージリストを設定する
            Me.mContextMenuStrip.ImageList = vImageList

            ' aItems may be Nothing, and ListViewItem then stays Nothing.
            If Not IsNothing(aItems) Then
                Me.ListViewItem = aItems.Item
            End If

        End Sub

        Public Sub AddCustomMenuOfGlobalData(ByVal pClick As dClick)

            With mContextMenuStrip

                AddMenu(pClick, .Items, "CopyGlobalData", "コピー(&C)", "CopyGlobalData", "", Keys.C Or Keys.Control)

                ' With no arguments, AddSeparator puts the separator on the strip's top level.
                AddSeparator()

                ' Shows the Delete16 image and uses Ctrl+Delete; copy uses Ctrl+C, overwrite-paste
                ' Ctrl+D, paste-before Ctrl+V, and paste-after has no shortcut.
                AddMenu(pClick, .Items, "DeleteGlobalData", "削除(&D)", "DeleteGlobalData", "Delete16", Keys.Delete Or Keys.Control)

                AddSeparator()

                ' Three paste items share the Name PasteGlobalData, so the callback has to tell
                ' them apart by Tag (override, previous, next), and Node would only find the
                ' first.
                AddMenu(pClick, .Items, "PasteGlobalData", "上書き貼り付け(&O)", "PasteOverRideGlobalData", "", Keys.D Or Keys.Control)

                AddSeparator()

                AddMenu(pClick, .Items, "PasteGlobalData", "直前に貼り付け(&P)", "PastePreviousGlobalData", "", Keys.V Or Keys.Control)
                AddMenu(pClick, .Items, "PasteGlobalData", "直後に貼り付け(&K)", "PasteNextGlobalData")

            End With

        End Sub

        Public Sub AddCustomMenuOfGlobalDataNothing(ByVal pClick As dClick)

            With mContextMenuStrip
                ' Uses the same tag as paste-before, so the callback treats pasting into empty
                ' space as a paste before.
                AddMenu(pClick, .Items, "PasteGlobalData", "貼り付け(&P)", "PastePreviousGlobalData")
            End With

        End Sub

    End Class

End Namespace
