' Chains a DataGridView column, cell and editing control so that the cell editor keeps Tab, Enter,
' Escape and the arrow keys for itself while editing. The column's CellTemplate yields the custom
' cell, and the cell's EditType names the custom editing control, which the grid then creates for
' editing. The grid subclass also opens the current cell for editing when a key with value 229
' arrives.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace BelvoRo.VB
#Region "DataGridView Custom Class"
Public Class DataGridViewMyColumn
    Inherits DataGridViewTextBoxColumn

    'Ovverride the cell template
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            ' Each read builds a new DataGridViewMyCell, so cells cloned from this column always
            ' use the custom editing control.
            Return New DataGridViewMyCell()
        End Get
        Set(ByVal value As DataGridViewCell)
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

Public Class DataGridViewMyCell
    Inherits DataGridViewTextBoxCell

    'Ovveride the editing control type
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(DataGridViewMyEditingControl)
        End Get
    End Property
End Class

'Ovverride the control so it will consume the key press as required 
Public Class DataGridViewMyEditingControl
    Inherits DataGridViewTextBoxEditingControl

    Public Overrides Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean
        Select Case keyData
            Case Keys.Tab, _
                 Keys.[Return], _
                 Keys.Escape, _
                 Keys.Left, _
                 Keys.Up, _
                 Keys.Right, _
                 Keys.Down
                ' Claiming these keys keeps them inside the text box; returning False would let
                ' the grid handle them itself, for example by moving to another cell.
                Return True
            Case Else
                Return MyBase.EditingControlWantsInputKey(keyData, dataGridViewWantsInputKey)
        End Select
    End Function
End Class
#End Region

#Region "DataGridView Extension Class"
Partial Public Class CustomDataGridView
    Inherits DataGridView

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(ByVal e As PreviewKeyDownEventArgs)
        ' Key value 229 opens the current cell for editing without selecting its text (False), and
        ' the base handler still runs afterwards.
        If e.KeyValue = 229 Then
            BeginEdit(False)
        End If
        MyBase.OnPreviewKeyDown(e)
    End Sub
End Class
#End Region

End Namespace
