' A context menu for the working-directory tree. It keeps the node it was built for, which the
' click callback can read through TreeNode, and sets the caller's ImageList so items can show
' images by key. Two builders add items, one for the virtual root node and one for a reserve node.
' Neither clears the strip first, and both send clicks to the one callback given.
Imports System.Windows.Forms
Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Namespace BelvoRo.VB.priroRoArrangementTool

    '---------------------------------------------------------------------------
    ' フォルダー ツリービューに共有するコンテキストメニュークラス
    '---------------------------------------------------------------------------
    Public Class AppMenuOfWorkingDirectoryTreeClass
        Inherits BaseContextMenuClass

        '選択されたノード
        Private mTreeNode As TreeNode
        Property TreeNode As TreeNode
            Get
                Return Me.mTreeNode
            End Get
            Set(ByVal Value As TreeNode)
                Me.mTreeNode = Value
            End Set
        End Property

        '---------------------------------------------------------------------------
        ' コンストラク
        '---------------------------------------------------------------------------
        Public Sub New(vForm As Form, vTreeNode As TreeNode, vImageList As ImageList)
            MyBase.New(vForm)

            ' Stored before any menu is built, so the callback can read the node as soon as an
            ' item is clicked.
            mTreeNode = vTreeNode
            '画像付きメニュー用にイメージリストを設定する
            Me.mContextMenuStrip.ImageList = vImageList

        End Sub

        '---------------------------------------------------------------------------
        ' メニュー情報をプログラムから追加する
        '---------------------------------------------------------------------------
        Public Sub AddCustomMenuOfVirtualWorkingDirectoryRootNode(ByVal pClick As dClick)

            With mContextMenuStrip
                ' The tag is empty, so only the Name identifies this item; its image key matches
                ' the name.
                AddMenu(pClick, .Items, "CreateVirtualWorkingDirectory", "設置作成", "", "CreateVirtualWorkingDirectory")

            End With

        End Sub

        '---------------------------------------------------------------------------
        ' メニュー情報をプログラムから追加する
        '---------------------------------------------------------------------------
        Public Sub AddCustomMenuOfReserveGlobalDataNode(ByVal pClick As dClick)

            With mContextMenuStrip
                ' Here each Tag repeats its Name, so the callback can use either one; Rename has
                ' no image, while Delete shows Delete16 and takes Ctrl+Delete.
                AddMenu(pClick, .Items, "Rename", "名前を変更", "Rename")
                AddMenu(pClick, .Items, "Delete", "削除", "Delete", "Delete16", Keys.Delete Or Keys.Control)
            End With

        End Sub

    End Class

End Namespace
