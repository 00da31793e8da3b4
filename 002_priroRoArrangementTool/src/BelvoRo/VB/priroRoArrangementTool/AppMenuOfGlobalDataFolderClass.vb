' A context menu for the folder tree. The constructor hands the caller's ImageList to the strip so
' items can show images by key. Each AddCustomMenu method empties the strip and fills it for one
' kind of folder node. Every item is built through the click-enabled AddMenu, so all clicks go to
' the one callback passed in, which must tell items apart by Name because every Tag here is empty.
Imports System.Windows.Forms
Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Namespace BelvoRo.VB.priroRoArrangementTool

    '----------------------------------------------------------------------
    ' アプリケーション固有のコンテキストメニュークラス[フォルダツリー用]
    '----------------------------------------------------------------------
    Public Class AppMenuOfGlobalDataFolderClass
        Inherits BaseContextMenuClass


        '---------------------------------------------------------------------------
        ' コンストラクタ
        '---------------------------------------------------------------------------
        Public Sub New(vForm As Form, vImageList As ImageList)
            MyBase.New(vForm)

            '画像付きメニュー用にイメージリストを設定する
            Me.mContextMenuStrip.ImageList = vImageList

        End Sub

        '---------------------------------------------------------------------------
        ' メニュー情報をプログラムから追加する
        '---------------------------------------------------------------------------
        Public Sub AddCustomMenuOfArrangementGlobalDataFolderNode(ByVal pClick As dClick)

            With mContextMenuStrip
                ' Items.Clear removes the earlier items without disposing them or dropping their
                ' callbacks from the base class's dictionary; MenuItemClear does both.
                .Items.Clear()

                ' After the text come Tag and ImageKey; here the tag is empty and the image key
                ' repeats the item name.
                AddMenu(pClick, .Items, "CopyToReserveGlobalDataFolder", "ローカル設定フォルダにコピー作成(&F)", "", "CopyToReserveGlobalDataFolder")
            End With

        End Sub

        Public Sub AddCustomMenuOfReserveGlobalDataFolderNode(ByVal pClick As dClick)

            With mContextMenuStrip
                .Items.Clear()

                AddMenu(pClick, .Items, "NewReserveGlobalDataFolder", "新しいフォルダ(&N)", "", "NewReserveGlobalDataFolder")
                AddMenu(pClick, .Items, "NewReserveGlobalData", "新しいローカル設定(&G)", "", "NewReserveGlobalData")
                ' The empty image key leaves this item without an image.
                AddMenu(pClick, .Items, "RameReserveGlobalDataFolder", "名前を変更", "", "")
                .Items.Add(New ToolStripSeparator())
                ' Keys.Delete fills the shortcut parameter, with no modifier key.
                AddMenu(pClick, .Items, "DeleteReserveGlobalDataFolder", "削除", "", "", Keys.Delete)
            End With

        End Sub

    End Class

End Namespace
