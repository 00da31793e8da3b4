Imports System.Windows.Forms
Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Namespace BelvoRo.VB.priroRoArrangementTool

    '----------------------------------------------------------------------
    ' アプリケーション固有のコンテキストメニュークラス[ツリー用]
    '----------------------------------------------------------------------
    Public Class AppMenuOfGlobalDataTreeClass
        Inherits BaseContextMenuClass

        '選択されたノード
        Private mTreeNode As TreeNode
        ''' <summary>
        ''' Setting this after AddCustomMenuOfReserveGlobalDataNode has run does not change the Up
        ''' and Down items, because their enabled state is fixed from mTreeNode when they are added.
        ''' </summary>
        Property TreeNode As TreeNode
            Get
                Return Me.mTreeNode
            End Get
            Set(ByVal Value As TreeNode)
                Me.mTreeNode = Value
            End Set
        End Property

        '---------------------------------------------------------------------------
        ' コンストラクタ
        '---------------------------------------------------------------------------
        Public Sub New(vForm As Form, vTreeNode As TreeNode, vImageList As ImageList)
            ' Runs before the ImageList assignment below, which reads mContextMenuStrip from the
            ' base class.
            MyBase.New(vForm)

            ' The node is kept for the Up/Down checks, which read its position among its siblings.
            mTreeNode = vTreeNode
            '画像付きメニュー用にイメージリストを設定する
            Me.mContextMenuStrip.ImageList = vImageList

        End Sub

        '---------------------------------------------------------------------------
        ' メニュー情報をプログラムから追加する
        '---------------------------------------------------------------------------
        Public Sub AddCustomMenuOfArrangementGlobalDataNode(ByVal pClick As dClick)

            With mContextMenuStrip
                ' Items are appended without clearing, so call one builder per fresh instance.
                AddMenu(pClick, .Items, "CopyToReserveGlobalData", "ローカル設定にコピー作成(&C)", "CopyToReserveGlobalData", "")

            End With

        End Sub

        '---------------------------------------------------------------------------
        ' メニュー情報をプログラムから追加する
        '---------------------------------------------------------------------------
        Public Sub AddCustomMenuOfReserveGlobalDataFolderNode(ByVal pClick As dClick)

            With mContextMenuStrip
                ' The folder node menu offers only the creation of a new local setting.
                AddMenu(pClick, .Items, "NewReserveGlobalData", "ローカル設定を新規作成(&N)", "NewReserveGlobalData", "")
            End With

        End Sub

        '---------------------------------------------------------------------------
        ' メニュー情報をプログラムから追加する
        '---------------------------------------------------------------------------
        Public Sub AddCustomMenuOfReserveGlobalDataNode(ByVal pClick As dClick)

            ' Builds the menu for one local setting node in three groups split by separators: data
            ' actions, then rename and delete, then moving among its siblings.
            With mContextMenuStrip
                AddMenu(pClick, .Items, "UpdateData", "設定ファイルのグローバルデータを上書き(&U)", "UpdateData", "")
                AddMenu(pClick, .Items, "ChangeData", "設定ファイルのグローバルデータを差し替え(&H)", "ChangeData", "")
                AddMenu(pClick, .Items, "CloneReserveGlobalData", "コピー作成(&C)", "CloneReserveGlobalData", "")
                AddSeparator()
                AddMenu(pClick, .Items, "Rename", "名前を変更", "Rename", "")
                ' Keys values are flags, so Or joins Delete and Control into one Ctrl+Delete
                ' combination.
                AddMenu(pClick, .Items, "Delete", "削除", "Delete", "Delete16", Keys.Delete Or Keys.Control)

                AddSeparator()

                '上へ
                If mTreeNode.Index = 0 Then
                    'Index=0のとき非活性にする
                    AddMenu(pClick, .Items, "Up", "上へ(&U)", "UpData", "Up16", Keys.Up Or Keys.Control).Enabled = False
                Else
                    ' AddMenu returns the created item, which is why the Index 0 branch above can
                    ' disable Up on the result directly; every later node has a sibling above it,
                    ' so with three siblings, Index 1 and 2 get an active Up.
                    AddMenu(pClick, .Items, "Up", "上へ(&U)", "UpData", "Up16", Keys.Up Or Keys.Control)
                End If

                '下へ
                '同レベルの最終Index時非活性にする
                If mTreeNode.Index = mTreeNode.Parent.Nodes.Count - 1 Then
                    ' mTreeNode.Parent must not be Nothing, so this builder suits only nodes that
                    ' have a parent; with three siblings, Index 2 equals Count - 1 and Down is
                    ' disabled, and a lone child gets both Up and Down disabled.
                    AddMenu(pClick, .Items, "Down", "下へ(&W)", "DownData", "Down16", Keys.Down Or Keys.Control).Enabled = False
                Else
                    ' Any node before the last sibling can still move down.
                    AddMenu(pClick, .Items, "Down", "下へ(&W)", "DownData", "Down16", Keys.Down Or Keys.Control)
                End If

            End With

        End Sub

    End Class

End Namespace
