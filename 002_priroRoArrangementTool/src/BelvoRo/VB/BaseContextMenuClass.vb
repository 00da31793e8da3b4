' Builds and owns a ContextMenuStrip for a form, and gives subclasses helpers to fill it. Items
' built with the click-enabled AddMenu send every Click through one private dispatcher. The
' dispatcher looks up the callback stored for that item in a dictionary. The built-in text-box
' items (undo, cut, copy, paste, delete, select all) are WithEvents fields instead, wired by
' Handles clauses. Their handlers act on the strip's source control when its type is TextBox, or
' else on the form's active control, stepping down through SplitContainers. Opening, Opened and
' Closed keep the recorded source control and the showing flag current, and MenuItemClear and
' AllClear tear the items down.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace BelvoRo.VB

    '---------------------------------------------------------------------------
    ' コンテキストメニューの基底クラス
    '---------------------------------------------------------------------------
    Public MustInherit Class BaseContextMenuClass

        ''' <summary>
        ''' Same shape as a Click event handler, so a callback receives the clicked ToolStripItem as
        ''' sender and can tell items apart by its Name or Tag.
        ''' </summary>
        Public Delegate Sub dClick(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' The delegate each click-enabled AddMenu was given, kept per item.
        ''' </summary>
        Private mClick As New Dictionary(Of ToolStripItem, dClick)

        ''' <summary>
        ''' The owning form; it is only used as the fallback source of the active control when the
        ''' strip has no SourceControl.
        ''' </summary>
        Protected mForm As Form
        ''' <summary>
        ''' A copy of the strip's SourceControl taken in Opening and exposed through SourceControl;
        ''' the edit handlers below read the strip's own SourceControl instead.
        ''' </summary>
        Protected mSourceControl As Control

        ''' <summary>
        ''' WithEvents, so the Opening, Opened and Closed handlers attach to whatever strip is
        ''' assigned here.
        ''' </summary>
        Protected WithEvents mContextMenuStrip As ContextMenuStrip
        ''' <summary>
        ''' The built-in text-box items, filled in by AddDefaultMenuOfTextBox; their clicks reach
        ''' the Handles methods below and never go through the mClick dispatcher.
        ''' </summary>
        Protected WithEvents mAllSelect As ToolStripMenuItem
        Protected WithEvents mUndo As ToolStripMenuItem
        Protected WithEvents mCut As ToolStripMenuItem
        Protected WithEvents mCopy As ToolStripMenuItem
        Protected WithEvents mPaste As ToolStripMenuItem
        Protected WithEvents mDelete As ToolStripMenuItem

        ''' <summary>
        ''' The item most recently created by the click-enabled AddMenu; it is used only while that
        ''' call builds and registers the item.
        ''' </summary>
        Private mItem As ToolStripMenuItem

        '表示中かどうか
        Private mShowing As Boolean

        ''' <summary>
        ''' True between the strip's Opened and Closed events, and False before the first opening.
        ''' </summary>
        Public ReadOnly Property IsShowing As Boolean
            Get
                Return mShowing
            End Get
        End Property

        Public ReadOnly Property SourceControl As Control
            Get
                Return mSourceControl
            End Get
        End Property

        Public ReadOnly Property ContextMenuStrip As ContextMenuStrip
            Get
                Return mContextMenuStrip
            End Get
        End Property

        '---------------------------------------------------------------------------
        ' コンストラクタ
        '---------------------------------------------------------------------------
        Public Sub New(ByVal vForm As Form)
            mShowing = False
            mForm = vForm
            ' The strip starts empty; subclasses set its ImageList and callers add items
            ' afterwards.
            mContextMenuStrip = New ContextMenuStrip()
        End Sub

        '---------------------------------------------------------------------------
        ' すべてクリアする
        '---------------------------------------------------------------------------
        Public Sub AllClear()
            ' The items are torn down before the strip itself is disposed, and then the image list
            ' and source control references are dropped.
            MenuItemClear()
            mContextMenuStrip.ImageList = Nothing
            mContextMenuStrip.Dispose()
            mSourceControl = Nothing
        End Sub

        '---------------------------------------------------------------------------
        ' メニュー項目をクリアする
        '---------------------------------------------------------------------------
        Public Sub MenuItemClear()
            ' Walks from the last index down, because disposing a ToolStripItem removes it from
            ' its owner's collection and a forward loop would skip items. RemoveHandler has no
            ' effect on items that never had the dispatcher attached, such as the built-in
            ' text-box items.
            For i As Integer = mContextMenuStrip.Items.Count - 1 To 0 Step -1
                If TypeOf mContextMenuStrip.Items(i) Is ToolStripMenuItem Then
                    CType(mContextMenuStrip.Items(i), ToolStripMenuItem).ShortcutKeys = Keys.None
                    CType(mContextMenuStrip.Items(i), ToolStripMenuItem).Image = Nothing
                    RemoveHandler CType(mContextMenuStrip.Items(i), ToolStripMenuItem).Click, AddressOf mItem_Click
                    CType(mContextMenuStrip.Items(i), ToolStripMenuItem).Dispose()
                ElseIf TypeOf mContextMenuStrip.Items(i) Is ToolStripSeparator Then
                    CType(mContextMenuStrip.Items(i), ToolStripSeparator).Dispose()
                End If
            Next
            ' Clear removes whatever is still left, and clearing mClick forgets every stored
            ' callback, including those of submenu items that this loop does not visit one by one.
            mContextMenuStrip.Items.Clear()
            mClick.Clear()
        End Sub

        '---------------------------------------------------------------------------
        ' セパレータを追加する
        '---------------------------------------------------------------------------
        Public Sub AddSeparator(Optional ByVal vItems As ToolStripItemCollection = Nothing, Optional ByVal vName As String = "")
            ' With no collection given, the separator goes on the top level of the strip; pass a
            ' submenu's DropDownItems to place it inside that submenu. An empty name leaves the
            ' separator unnamed.
            Dim separator As New ToolStripSeparator()
            If vName <> "" Then
                separator.Name = vName
            End If
            If vItems Is Nothing Then
                mContextMenuStrip.Items.Add(separator)
            Else
                vItems.Add(separator)
            End If
        End Sub

        '---------------------------------------------------------------------------
        ' テキストボックス用の標準メニューを追加する
        '---------------------------------------------------------------------------
        Public Sub AddDefaultMenuOfTextBox()
            ' Each item comes back through AddMenu's ByRef parameter into its WithEvents field,
            ' and assigning the field is what attaches the Handles methods below. ShortcutKeys is
            ' set on the returned item, which is the same object; Delete gets no shortcut.
            With mContextMenuStrip
                AddMenu(.Items, mUndo, "元に戻す", "元に戻す(&U)").ShortcutKeys = Keys.Z Or Keys.Control
                .Items.Add(New ToolStripSeparator())
                AddMenu(.Items, mCut, "切り取り", "切り取り(&T)").ShortcutKeys = Keys.X Or Keys.Control
                AddMenu(.Items, mCopy, "コピー", "コピー(&C)").ShortcutKeys = Keys.C Or Keys.Control
                AddMenu(.Items, mPaste, "貼り付け", "貼り付け(&P)").ShortcutKeys = Keys.V Or Keys.Control
                AddMenu(.Items, mDelete, "削除", "削除(&D)")
                .Items.Add(New ToolStripSeparator())
                AddMenu(.Items, mAllSelect, "すべて選択", "すべて選択(&A)").ShortcutKeys = Keys.A Or Keys.Control
            End With
        End Sub

        '---------------------------------------------------------------------------
        ' 名前でメニュー項目を取得する
        '---------------------------------------------------------------------------
        Protected Function Node(ByVal vItems As ToolStripItemCollection, ByVal vName As String) As ToolStripMenuItem
            ' Finds the item by its Name key; the string indexer gives Nothing when no item has
            ' that name. The cast to ToolStripMenuItem fails if the name belongs to a separator.
            Return CType(vItems(vName), ToolStripMenuItem)
        End Function

        '---------------------------------------------------------------------------
        ' サブメニューを追加する
        '---------------------------------------------------------------------------
        Protected Function AddSubMenu(ByVal vItems As ToolStripItemCollection, ByVal vName As String, ByVal vText As String, Optional ByVal vImageKey As String = "") As ToolStripMenuItem
            ' Creates a parent item with no click callback; children are added by passing its
            ' DropDownItems to AddMenu or AddSeparator.
            Dim subMenu As New ToolStripMenuItem()
            With subMenu
                .Name = vName
                .Text = vText
                If vImageKey <> "" Then
                    .ImageKey = vImageKey
                End If
            End With
            vItems.Add(subMenu)
            Return subMenu
        End Function

        '---------------------------------------------------------------------------
        ' クリックイベント付きのメニューを追加する
        '---------------------------------------------------------------------------
        Protected Function AddMenu(ByVal vClick As dClick, ByVal vItems As ToolStripItemCollection, ByVal vName As String, ByVal vText As String, Optional ByVal vTag As String = "", Optional ByVal vImageKey As String = "", Optional ByVal vShortCutkeys As Keys = Keys.None, Optional ByVal vEnabled As Boolean = True) As ToolStripMenuItem
            ' The item is added to the collection before its properties are set. Tag always
            ' receives a String, so an omitted tag becomes an empty string, not Nothing.
            mItem = New ToolStripMenuItem()
            vItems.Add(mItem)
            With mItem
                .Name = vName
                .Text = vText
                .Tag = vTag
                If vImageKey <> "" Then
                    ' ImageKey names an image in the ImageList the subclasses assign to the strip.
                    .ImageKey = vImageKey
                End If
                ' The default Keys.None means no shortcut.
                .ShortcutKeys = vShortCutkeys
                .Enabled = vEnabled
            End With
            ' The callback is stored before the handler is attached, so the dispatcher always
            ' finds an entry for this item.
            mClick(mItem) = vClick
            ' Every item gets the same dispatcher, which forwards to the item's own delegate.
            AddHandler mItem.Click, AddressOf mItem_Click
            Return mItem
        End Function

        '---------------------------------------------------------------------------
        ' メニューを追加する
        '---------------------------------------------------------------------------
        Protected Function AddMenu(ByVal vItems As ToolStripItemCollection, ByRef vItem As ToolStripMenuItem, ByVal vName As String, ByVal vText As String, Optional ByVal vTag As String = "") As ToolStripMenuItem
            ' Unlike the overload above, this one stores no callback and attaches no handler; the
            ' caller's variable receives the new item, so a WithEvents field passed here gets its
            ' Handles methods.
            vItem = New ToolStripMenuItem()
            vItems.Add(vItem)
            With vItem
                .Name = vName
                .Text = vText
                .Tag = vTag
            End With
            Return vItem
        End Function

        ''' <summary>
        ''' Every item made by the click-enabled AddMenu arrives here; the sender itself is the
        ''' dictionary key.
        ''' </summary>
        Private Sub mItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' The item's delegate is always stored before this handler is attached, but it is
            ' Nothing if the caller passed Nothing.
            mClick(CType(sender, ToolStripItem)).Invoke(sender, e)
        End Sub

        ''' <summary>
        ''' Records which control opened the menu; SourceControl keeps returning it after the strip
        ''' closes, until AllClear sets it to Nothing.
        ''' </summary>
        Private Sub mContextMenuStrip_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles mContextMenuStrip.Opening
            mSourceControl = mContextMenuStrip.SourceControl
        End Sub

        ''' <summary>
        ''' The type name must be exactly TextBox, so a class derived from TextBox, or any other
        ''' control, is left untouched. Undo is followed by ClearUndo so that choosing Undo again
        ''' does not bring back the undone text.
        ''' </summary>
        Private Sub mUndo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mUndo.Click
            If mContextMenuStrip.SourceControl Is Nothing Then
                With CType(GetActiveControl(mForm.ActiveControl), TextBox)
                    If .CanUndo Then
                        .Undo()
                        .ClearUndo()
                    End If
                End With
            ElseIf mContextMenuStrip.SourceControl.GetType().Name = "TextBox" Then
                With CType(mContextMenuStrip.SourceControl, TextBox)
                    If .CanUndo Then
                        .Undo()
                        .ClearUndo()
                    End If
                End With
            End If
        End Sub

        ''' <summary>
        ''' Cut, Copy, Paste and Select All choose their target the same way as Undo and call the
        ''' TextBox method of the same name.
        ''' </summary>
        Private Sub mCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mCut.Click
            If mContextMenuStrip.SourceControl Is Nothing Then
                CType(GetActiveControl(mForm.ActiveControl), TextBox).Cut()
            ElseIf mContextMenuStrip.SourceControl.GetType().Name = "TextBox" Then
                CType(mContextMenuStrip.SourceControl, TextBox).Cut()
            End If
        End Sub

        Private Sub mCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mCopy.Click
            If mContextMenuStrip.SourceControl Is Nothing Then
                CType(GetActiveControl(mForm.ActiveControl), TextBox).Copy()
            ElseIf mContextMenuStrip.SourceControl.GetType().Name = "TextBox" Then
                CType(mContextMenuStrip.SourceControl, TextBox).Copy()
            End If
        End Sub

        Private Sub mPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mPaste.Click
            If mContextMenuStrip.SourceControl Is Nothing Then
                CType(GetActiveControl(mForm.ActiveControl), TextBox).Paste()
            ElseIf mContextMenuStrip.SourceControl.GetType().Name = "TextBox" Then
                CType(mContextMenuStrip.SourceControl, TextBox).Paste()
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the text from the parts before and after the selection. Example: Text abcdef,
        ''' SelectionStart 2, SelectionLength 2 gives ab &amp; ef = abef. With an empty selection
        ''' the same text is assigned back.
        ''' </summary>
        Private Sub mDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mDelete.Click
            Dim text As String
            If mContextMenuStrip.SourceControl Is Nothing Then
                With CType(GetActiveControl(mForm.ActiveControl), TextBox)
                    text = .Text.Substring(0, .SelectionStart) & .Text.Substring(.SelectionStart + .SelectionLength, .Text.Length - (.SelectionStart + .SelectionLength))
                    .Text = text
                End With
            ElseIf mContextMenuStrip.SourceControl.GetType().Name = "TextBox" Then
                With CType(mContextMenuStrip.SourceControl, TextBox)
                    text = .Text.Substring(0, .SelectionStart) & .Text.Substring(.SelectionStart + .SelectionLength, .Text.Length - (.SelectionStart + .SelectionLength))
                    .Text = text
                End With
            End If
        End Sub

        Private Sub mAllSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mAllSelect.Click
            If mContextMenuStrip.SourceControl Is Nothing Then
                CType(GetActiveControl(mForm.ActiveControl), TextBox).SelectAll()
            ElseIf mContextMenuStrip.SourceControl.GetType().Name = "TextBox" Then
                ' Focus is given only in this branch; in the fallback branch the target is already
                ' the form's active control.
                With CType(mContextMenuStrip.SourceControl, TextBox)
                    .SelectAll()
                    .Focus()
                End With
            End If
        End Sub

        '---------------------------------------------------------------------------
        ' テキストボックスに文字列を貼り付ける
        '---------------------------------------------------------------------------
        Protected Sub PasteText(ByVal vTextBox As TextBox, ByVal vText As String)
            ' Replaces the selection with vText and puts the caret after it. The start is saved
            ' first because assigning Text resets the selection, so SelectionStart is restored
            ' before Insert. Example: Text hello, start 1, length 3 becomes ho, then XY goes in at
            ' 1, giving hXYo with the caret at 3.
            With vTextBox
                Dim position As Integer = .SelectionStart
                If .SelectionLength > 0 Then
                    .Text = .Text.Remove(.SelectionStart, .SelectionLength)
                    .SelectionStart = position
                End If
                .Text = .Text.Insert(.SelectionStart, vText)
                .SelectionStart = position + vText.Length
                vTextBox.ScrollToCaret()
            End With
        End Sub

        '---------------------------------------------------------------------------
        ' アクティブなコントロールを取得する
        '---------------------------------------------------------------------------
        Private Function GetActiveControl(ByRef vControl As Control) As Control
            ' Recursion follows nested SplitContainers down to their own active control; any other
            ' control, or Nothing, is returned as it is.
            Dim result As Control
            If TypeOf vControl Is SplitContainer Then
                result = GetActiveControl(CType(vControl, SplitContainer).ActiveControl)
            Else
                result = vControl
            End If
            Return result
        End Function

        Private Sub mContextMenuStrip_Opened(ByVal sender As Object, ByVal e As EventArgs) Handles mContextMenuStrip.Opened
            mShowing = True
        End Sub

        Private Sub mContextMenuStrip_Closed(ByVal sender As Object, ByVal e As ToolStripDropDownClosedEventArgs) Handles mContextMenuStrip.Closed
            mShowing = False
        End Sub

    End Class

End Namespace
