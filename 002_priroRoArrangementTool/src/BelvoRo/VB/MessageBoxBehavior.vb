' Declares a message output that returns the dialog result the user chose.
Namespace BelvoRo.VB
''' <summary>
''' メッセージボックス
''' </summary>
Public Interface MessageBoxBehavior
    Function Output(ByVal vMessage As String, Optional ByVal vKey As String = "") As System.Windows.Forms.DialogResult
End Interface
End Namespace
