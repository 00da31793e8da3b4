Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Copies the state of named controls into a DataClass and back, one thread per control name
''' below the thread vPath ("" for the data itself): a form's place and size, a TextBox's Text,
''' a CheckBox's or RadioButton's Checked, a ComboBox's Text and SelectedValue, a TabControl's
''' SelectedIndex, a SplitContainer's SplitterDistance, a ListBox's lines (List\n), a ListView's
''' column widths (Column\name\Width) and items (ListViewItem\item name\ with Text and
''' SubItem\sub-item name, the first sub-item named like the item), a DataGridView's column widths
''' and rows (Row\n\column name). A list view's or grid's option can keep it to its columns.
''' </summary>
Public Class CtrlSaveLoadClass
    ''' <summary>
    ''' The form whose controls are saved and loaded: FindControl returns it for its own name, and
    ''' searches its controls when no collection is given.
    ''' </summary>
    Private mForm As Form
    ''' <summary>
    ''' Each child thread is one group, and ControlNames reads that thread's keys as control names.
    ''' The group thread's name is what Save and Load match against their path.
    ''' </summary>
    Private mGroups As New DataClass
    ''' <summary>
    ''' Options are keyed by control name and are looked up in SaveControls and LoadControls each
    ''' time a control of that name is met.
    ''' </summary>
    Private mListViewOptions As New Dictionary(Of String, ListViewOptionClass)
    Private mDataGridViewOptions As New Dictionary(Of String, DataGridViewOptionClass)

    Public Sub New(ByVal vForm As Form)
        mForm = vForm
    End Sub

    ''' <summary>
    ''' The group of control names called vName. Save and Load take the names of the group named
    ''' like their path, or of every group when there is none of that name.
    ''' </summary>
    Public Function Group(ByVal vName As String) As CtrlSaveLoadGroupClass
        ' CreateThread reuses an existing thread, so asking twice for the same name gives a
        ' wrapper over the same thread. An empty name always makes a new group under the next free
        ' number.
        Return New CtrlSaveLoadGroupClass(mGroups.CreateThread(vName))
    End Function

    Public Function AddListViewOption(ByVal vName As String) As ListViewOptionClass
        ' Repeated calls with one name return the same object, so settings made on it are kept
        ' until Save or Load reads them.
        If Not mListViewOptions.ContainsKey(vName) Then mListViewOptions(vName) = New ListViewOptionClass
        Return mListViewOptions(vName)
    End Function

    Public Function AddDataGridViewOption(ByVal vName As String) As DataGridViewOptionClass
        If Not mDataGridViewOptions.ContainsKey(vName) Then mDataGridViewOptions(vName) = New DataGridViewOptionClass
        Return mDataGridViewOptions(vName)
    End Function

    Public Sub Save(ByVal vData As DataClass, ByVal vPath As String, ByVal vControls As Control.ControlCollection)
        ' vPath serves both as the group name and as a single key of vData; a "\" in it stays part
        ' of the key. The thread is created when absent and reused when present.
        SaveControls(If(vPath = "", vData, vData.CreateThread(vPath)), vPath, vControls)
    End Sub

    Protected Sub SaveControls(ByVal vTarget As DataClass, ByVal vGroup As String, ByVal vControls As Control.ControlCollection)
        ' When several groups are read, their names come in group order and a name listed twice is
        ' visited twice.
        For Each vName As String In ControlNames(vGroup)
            Dim vControl As Control = FindControl(vName, vControls)
            ' Names with no matching control are skipped, so a group may list controls that are
            ' not present here.
            If vControl Is Nothing Then Continue For
            ' Because the thread is reused, values saved earlier under the same keys are replaced
            ' in place, and other keys of that thread stay.
            Dim vThread As DataClass = vTarget.CreateThread(vName)
            If TypeOf vControl Is Form Then
                Dim vForm As Form = CType(vControl, Form)
                ' While a form is minimized or maximized its Bounds are not its normal size, so
                ' RestoreBounds is kept instead. A window loaded later in the normal state then
                ' gets the size it had before it was maximized.
                Dim vBounds As System.Drawing.Rectangle = If(vForm.WindowState = FormWindowState.Normal, vForm.Bounds, vForm.RestoreBounds)
                vThread.AddData(vBounds.Left, "Left")
                vThread.AddData(vBounds.Top, "Top")
                vThread.AddData(vBounds.Width, "Width")
                vThread.AddData(vBounds.Height, "Height")
                ' The state is kept as the enum's name, such as "Maximized", which Load compares
                ' as text.
                vThread.AddData(vForm.WindowState.ToString(), "WindowState")
            ElseIf TypeOf vControl Is CheckBox Then
                ' ToString gives "True" or "False"; Load treats anything but "True" as unchecked.
                vThread.AddData(CType(vControl, CheckBox).Checked.ToString(), "Checked")
            ElseIf TypeOf vControl Is RadioButton Then
                vThread.AddData(CType(vControl, RadioButton).Checked.ToString(), "Checked")
            ElseIf TypeOf vControl Is TextBox Then
                vThread.AddData(vControl.Text, "Text")
            ElseIf TypeOf vControl Is ComboBox Then
                vThread.AddData(vControl.Text, "Text")
                ' With no data source or no selection SelectedValue is Nothing, which is kept as
                ' "".
                vThread.AddData(If(CType(vControl, ComboBox).SelectedValue, "").ToString(), "SelectedValue")
            ElseIf TypeOf vControl Is TabControl Then
                vThread.AddData(CType(vControl, TabControl).SelectedIndex, "SelectedIndex")
            ElseIf TypeOf vControl Is SplitContainer Then
                vThread.AddData(CType(vControl, SplitContainer).SplitterDistance, "SplitterDistance")
            ElseIf TypeOf vControl Is ListBox Then
                ' Each line goes under key "", so lines take the numbers 1, 2, 3… in list order.
                ' GetItemText keeps the displayed text, so loading restores strings rather than
                ' the original item objects.
                Dim vList As DataClass = vThread.CreateThread("List")
                For Each vLine As Object In CType(vControl, ListBox).Items
                    vList.AddData(CType(vControl, ListBox).GetItemText(vLine), "")
                Next
            ElseIf TypeOf vControl Is ListView Then
                ' The option counts only when one was added for this control name; otherwise
                ' columns and items are both saved.
                SaveListView(CType(vControl, ListView), vThread, mListViewOptions.ContainsKey(vName) AndAlso mListViewOptions(vName).HeaderOnly)
            ElseIf TypeOf vControl Is DataGridView Then
                ' Without an option for this name, a new DataGridViewOptionClass is used, so its
                ' default settings apply.
                SaveDataGridView(CType(vControl, DataGridView), vThread, If(mDataGridViewOptions.ContainsKey(vName), mDataGridViewOptions(vName), New DataGridViewOptionClass))
            End If
        Next
    End Sub

    Public Sub Load(ByVal vData As DataClass, ByVal vPath As String, ByVal vControls As Control.ControlCollection)
        ' Thread gives Nothing for a path never saved, and then no control is touched.
        Dim vSource As DataClass = If(vPath = "", vData, vData.Thread(vPath))
        If vSource IsNot Nothing Then LoadControls(vSource, vPath, vControls)
    End Sub

    Protected Sub LoadControls(ByVal vSource As DataClass, ByVal vGroup As String, ByVal vControls As Control.ControlCollection)
        For Each vName As String In ControlNames(vGroup)
            Dim vControl As Control = FindControl(vName, vControls)
            ' A control with no saved thread keeps its current state.
            Dim vThread As DataClass = vSource.Thread(vName)
            If vControl Is Nothing OrElse vThread Is Nothing Then Continue For
            If TypeOf vControl Is Form Then
                Dim vForm As Form = CType(vControl, Form)
                ' Bounds are set only when a width was saved. StartPosition becomes Manual so the
                ' restored Left and Top are used for the window's place.
                If vThread.Exists("Width") Then
                    vForm.StartPosition = FormStartPosition.Manual
                    vForm.Bounds = New System.Drawing.Rectangle(CInt(vThread.DataValue("Left")), CInt(vThread.DataValue("Top")), CInt(vThread.DataValue("Width")), CInt(vThread.DataValue("Height")))
                End If
                ' Only Maximized is brought back; a saved Normal or Minimized state leaves
                ' WindowState as it is.
                If vThread.DataValue("WindowState") = FormWindowState.Maximized.ToString() Then vForm.WindowState = FormWindowState.Maximized
            ElseIf TypeOf vControl Is CheckBox Then
                If vThread.Exists("Checked") Then CType(vControl, CheckBox).Checked = (vThread.DataValue("Checked") = "True")
            ElseIf TypeOf vControl Is RadioButton Then
                If vThread.Exists("Checked") Then CType(vControl, RadioButton).Checked = (vThread.DataValue("Checked") = "True")
            ElseIf TypeOf vControl Is TextBox Then
                If vThread.Exists("Text") Then vControl.Text = vThread.DataValue("Text")
            ElseIf TypeOf vControl Is ComboBox Then
                Dim vCombo As ComboBox = CType(vControl, ComboBox)
                ' A bound combo box is matched by its saved value. An unbound one, or a saved
                ' value of "", falls back to the saved Text.
                If vCombo.DataSource IsNot Nothing AndAlso vThread.DataValue("SelectedValue") <> "" Then
                    vCombo.SelectedValue = vThread.DataValue("SelectedValue")
                ElseIf vThread.Exists("Text") Then
                    vCombo.Text = vThread.DataValue("Text")
                End If
            ElseIf TypeOf vControl Is TabControl Then
                ' Val gives 0 for a missing key, so the first tab is chosen. A saved index of 5
                ' with 3 tabs is ignored.
                Dim vIndex As Integer = CInt(Val(vThread.DataValue("SelectedIndex")))
                If vIndex < CType(vControl, TabControl).TabCount Then CType(vControl, TabControl).SelectedIndex = vIndex
            ElseIf TypeOf vControl Is SplitContainer Then
                If vThread.Exists("SplitterDistance") Then
                    Try
                        CType(vControl, SplitContainer).SplitterDistance = CInt(vThread.DataValue("SplitterDistance"))
                    Catch ex As ArgumentException
                        ' A distance the container can no longer take leaves it as it is.
                    End Try
                End If
            ElseIf TypeOf vControl Is ListBox Then
                If vThread.Thread("List") IsNot Nothing Then
                    ' Items are replaced only when a List thread was saved, and they are added
                    ' back in key order.
                    CType(vControl, ListBox).Items.Clear()
                    For Each vKey As String In vThread.Thread("List").Key
                        CType(vControl, ListBox).Items.Add(vThread.Thread("List").DataValue(vKey))
                    Next
                End If
            ElseIf TypeOf vControl Is ListView Then
                LoadListView(CType(vControl, ListView), vThread, mListViewOptions.ContainsKey(vName) AndAlso mListViewOptions(vName).HeaderOnly)
            ElseIf TypeOf vControl Is DataGridView Then
                LoadDataGridView(CType(vControl, DataGridView), vThread, If(mDataGridViewOptions.ContainsKey(vName), mDataGridViewOptions(vName), New DataGridViewOptionClass))
            End If
        Next
    End Sub

    Private Sub SaveListView(ByVal vList As ListView, ByVal vThread As DataClass, ByVal vHeaderOnly As Boolean)
        For Each vColumn As ColumnHeader In vList.Columns
            ' Each width goes under Column\key\Width, with the key from ColumnKey.
            SaveWidth(vThread, ColumnKey(vColumn.Name, vColumn.Index), vColumn.Width)
        Next
        ' HeaderOnly stops here, after the widths.
        If vHeaderOnly Then Exit Sub
        Dim vItems As DataClass = vThread.CreateThread("ListViewItem")
        For Each vItem As ListViewItem In vList.Items
            ' An item's key is its Name, else its Text. Two items with the same key share one
            ' thread, so the later one's values replace the earlier one's.
            Dim vKey As String = If(vItem.Name <> "", vItem.Name, vItem.Text)
            Dim vItemThread As DataClass = vItems.CreateThread(vKey)
            vItemThread.AddData(vItem.Text, "Text")
            Dim vSubItems As DataClass = vItemThread.CreateThread("SubItem")
            For i As Integer = 0 To vItem.SubItems.Count - 1
                Dim vSubKey As String = vKey
                ' Sub-item 0 is the item's own text and takes the item's key. Later ones take
                ' their own name, else their column's name, else their index. For example, with
                ' columns "", "Size", "" and unnamed sub-items, the keys are item key, "Size",
                ' "2".
                If i > 0 Then vSubKey = If(vItem.SubItems(i).Name <> "", vItem.SubItems(i).Name, ColumnKey(If(i < vList.Columns.Count, vList.Columns(i).Name, ""), i))
                vSubItems.AddData(vItem.SubItems(i).Text, vSubKey)
            Next
        Next
    End Sub

    Private Sub LoadListView(ByVal vList As ListView, ByVal vThread As DataClass, ByVal vHeaderOnly As Boolean)
        For Each vColumn As ColumnHeader In vList.Columns
            ' SavedWidth gives "" when no width was kept, and the column then keeps its width.
            Dim vWidth As String = SavedWidth(vThread, ColumnKey(vColumn.Name, vColumn.Index))
            If vWidth <> "" Then vColumn.Width = CInt(vWidth)
        Next
        ' Widths are restored even with HeaderOnly. Items are replaced only when a ListViewItem
        ' thread exists.
        If vHeaderOnly OrElse vThread.Thread("ListViewItem") Is Nothing Then Exit Sub
        vList.Items.Clear()
        Dim vItems As DataClass = vThread.Thread("ListViewItem")
        For Each vKey As String In vItems.Key
            Dim vItem As New ListViewItem(vItems.Thread(vKey).DataValue("Text"))
            Dim vSubItems As DataClass = vItems.Thread(vKey).Thread("SubItem")
            If vSubItems IsNot Nothing Then
                ' Skip(1) drops the first sub-item key, whose text the constructor already gave
                ' the item. The rest are added in saved order, not matched to columns, and keep
                ' their saved keys as names.
                For Each vSubKey As String In vSubItems.Key.Skip(1)
                    vItem.SubItems.Add(vSubItems.DataValue(vSubKey)).Name = vSubKey
                Next
            End If
            ' The name is set to the key so that saving again yields the same key.
            vItem.Name = vKey
            vList.Items.Add(vItem)
        Next
    End Sub

    Private Sub SaveDataGridView(ByVal vGrid As DataGridView, ByVal vThread As DataClass, ByVal vOption As DataGridViewOptionClass)
        ' ListOnly skips the widths and HeaderOnly skips the rows; with both set, only an empty
        ' thread is left for the grid.
        If Not vOption.ListOnly Then
            For Each vColumn As DataGridViewColumn In vGrid.Columns
                SaveWidth(vThread, ColumnKey(vColumn.Name, vColumn.Index), vColumn.Width)
            Next
        End If
        If vOption.HeaderOnly Then Exit Sub
        Dim vRows As DataClass = vThread.CreateThread("Row")
        For Each vRow As DataGridViewRow In vGrid.Rows
            ' The empty row an editable grid shows for new input is not data, so it is left out.
            If vRow.IsNewRow Then Continue For
            ' Each row goes under the next free number, 1, 2, 3…, in grid order.
            Dim vRowThread As DataClass = vRows.CreateThread("")
            For Each vCell As DataGridViewCell In vRow.Cells
                ' An empty cell (Nothing) is kept as "".
                vRowThread.AddData(If(vCell.Value, "").ToString(), ColumnKey(vGrid.Columns(vCell.ColumnIndex).Name, vCell.ColumnIndex))
            Next
        Next
    End Sub

    Private Sub LoadDataGridView(ByVal vGrid As DataGridView, ByVal vThread As DataClass, ByVal vOption As DataGridViewOptionClass)
        If Not vOption.ListOnly Then
            For Each vColumn As DataGridViewColumn In vGrid.Columns
                Dim vWidth As String = SavedWidth(vThread, ColumnKey(vColumn.Name, vColumn.Index))
                If vWidth <> "" Then vColumn.Width = CInt(vWidth)
            Next
        End If
        If vOption.HeaderOnly OrElse vThread.Thread("Row") Is Nothing Then Exit Sub
        vGrid.Rows.Clear()
        For Each vKey As String In vThread.Thread("Row").Key
            ' Rows.Add returns the index of the row it added, which is then used to fetch that
            ' row.
            Dim vRow As DataGridViewRow = vGrid.Rows(vGrid.Rows.Add())
            For Each vColumn As DataGridViewColumn In vGrid.Columns
                ' Cells are matched by column key. A column with no saved value, such as one added
                ' after saving, gets "" from DataValue.
                vRow.Cells(vColumn.Index).Value = vThread.Thread("Row").Thread(vKey).DataValue(ColumnKey(vColumn.Name, vColumn.Index))
            Next
        Next
    End Sub

    Private Shared Sub SaveWidth(ByVal vThread As DataClass, ByVal vColumnKey As String, ByVal vWidth As Integer)
        ' Both CreateThread calls reuse existing threads, so saving again replaces the width in
        ' place.
        vThread.CreateThread("Column").CreateThread(vColumnKey).AddData(vWidth, "Width")
    End Sub

    ''' <summary>
    ''' The width kept for the column vColumnKey; "" when none is.
    ''' </summary>
    Private Shared Function SavedWidth(ByVal vThread As DataClass, ByVal vColumnKey As String) As String
        ' The null-conditional call yields Nothing when there is no Column thread, so either
        ' missing level gives "".
        Dim vColumn As DataClass = vThread.Thread("Column")?.Thread(vColumnKey)
        Return If(vColumn Is Nothing, "", vColumn.DataValue("Width"))
    End Function

    ''' <summary>
    ''' A column's name, or its place when it has none.
    ''' </summary>
    Private Shared Function ColumnKey(ByVal vName As String, ByVal vIndex As Integer) As String
        ' An unnamed column at index 2 gets key "2", the same key a column actually named "2"
        ' would have.
        Return If(vName <> "", vName, CStr(vIndex))
    End Function

    Private Function ControlNames(ByVal vGroup As String) As List(Of String)
        ' When no group has vGroup's name, which is usual for an empty path, every group's names
        ' are gathered in group order, duplicates included.
        If mGroups.Exists(vGroup) Then Return mGroups.Thread(vGroup).Key
        Dim vNames As New List(Of String)
        For Each vKey As String In mGroups.Key
            vNames.AddRange(mGroups.Thread(vKey).Key)
        Next
        Return vNames
    End Function

    ''' <summary>
    ''' The form itself when vName is its name, else the first control of that name at any depth
    ''' of vControls (the form's controls when Nothing).
    ''' </summary>
    Private Function FindControl(ByVal vName As String, ByVal vControls As Control.ControlCollection) As Control
        ' The form's own name is checked before its children are searched.
        If vName = mForm.Name Then Return mForm
        ' Find with True searches every depth; the first match in collection order is used.
        Dim vFound() As Control = If(vControls, mForm.Controls).Find(vName, True)
        Return If(vFound.Length > 0, vFound(0), Nothing)
    End Function
End Class
End Namespace
