' Collects key/value string pairs in an ArrayList and binds them to a WinForms ListBox that shows
' Value and uses Key as the selected value. AddItem calls only accumulate in DataList, so they
' appear in the box after BindData. Key and Value read the pair that is currently selected.
Namespace BelvoRo.VB
Public Class ListBoxClass
    Private mDataList As New ArrayList
    Private mListBox As ListBox

    Public ReadOnly Property DataList As ArrayList
        Get
            Return mDataList
        End Get
    End Property

    Public ReadOnly Property Key As String
        Get
            Return CType(mListBox.SelectedItem, KeyValuePair(Of String, String)).Key
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return CType(mListBox.SelectedItem, KeyValuePair(Of String, String)).Value
        End Get
    End Property

    Public Sub New(ByVal aListBox As ListBox)
        mListBox = aListBox
    End Sub

    Public Sub AddItem(ByVal aKey As String, ByVal aValue As String)
        mDataList.Add(New KeyValuePair(Of String, String)(aKey, aValue))
    End Sub

    Public Sub AddItem(ByVal aKeyValue As String)
        mDataList.Add(New KeyValuePair(Of String, String)(aKeyValue, aKeyValue))
    End Sub

    Public Sub BindData(Optional ByVal aSelectedValue As String = Nothing)
        With mListBox
            ' The ListBox refuses changes to Items while a DataSource is set, so the binding is
            ' dropped before Items.Clear; rebinding also picks up items added since the last call.
            .DataSource = Nothing
            .Items.Clear()

            ' An empty list leaves the box empty and unbound.
            If mDataList.Count = 0 Then
            Else
                With mListBox
                    .DataSource = mDataList
                    .DisplayMember = "Value"
                    .ValueMember = "Key"
                    If Not (aSelectedValue Is Nothing) Then
                        .SelectedValue = aSelectedValue
                    Else
                        ' -1 undoes the automatic selection of the first row that binding causes.
                        .SelectedIndex = -1
                    End If
                End With
            End If
        End With
    End Sub
End Class
End Namespace
