Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' MessageBox.Show that can be held back: with Suppress set nothing is shown, the answer is the
''' next one queued in Answers or else the one the default button gives, and the text is kept in
''' LastMessage.
''' </summary>
Public Class MessageBoxEx
    Public Shared Property Suppress As Boolean = False
    Public Shared Property LastMessage As String = Nothing
    Public Shared ReadOnly Property Answers As New Queue(Of DialogResult)

    Public Shared Function Show(ByVal vOwner As IWin32Window, ByVal vText As String, ByVal vCaption As String, ByVal vButtons As MessageBoxButtons, ByVal vIcon As MessageBoxIcon, ByVal vDefaultButton As MessageBoxDefaultButton) As DialogResult
        LastMessage = vText
        If Not Suppress Then
            Return MessageBox.Show(vOwner, vText, vCaption, vButtons, vIcon, vDefaultButton)
        End If
        If Answers.Count > 0 Then Return Answers.Dequeue()
        Dim vAnswers() As DialogResult
        Select Case vButtons
            Case MessageBoxButtons.OKCancel
                vAnswers = {DialogResult.OK, DialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore
                vAnswers = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
            Case MessageBoxButtons.YesNoCancel
                vAnswers = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
            Case MessageBoxButtons.YesNo
                vAnswers = {DialogResult.Yes, DialogResult.No}
            Case MessageBoxButtons.RetryCancel
                vAnswers = {DialogResult.Retry, DialogResult.Cancel}
            Case Else
                vAnswers = {DialogResult.OK}
        End Select
        Dim vIndex As Integer = CInt(vDefaultButton) \ CInt(MessageBoxDefaultButton.Button2)
        Return vAnswers(Math.Min(vIndex, vAnswers.Length - 1))
    End Function
End Class
End Namespace
