Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Output target that adds each message as a line of a list box. The key is ignored.
''' </summary>
Public Class ListBoxMessage
    Implements MessageBehavior

    Private mListBox As ListBox

    Public Sub New(ByVal vListBox As ListBox)
        mListBox = vListBox
    End Sub

    Public Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "") Implements MessageBehavior.Output
        mListBox.Items.Add(vMessage)
    End Sub

    Public Sub Clear()
        mListBox.Items.Clear()
    End Sub
End Class
End Namespace
