' Shows a modal message box owned by the given form, with its title, buttons and icon fixed at
' construction, and returns the button the user chose.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class MsgboxMessage
    Implements MessageBoxBehavior

    Private mForm As Form = Nothing
    Private mTitle As String
    Private mIcon As MessageBoxIcon
    Private mButtons As MessageBoxButtons

    Public Property Form As Form
        Get
            Return mForm
        End Get
        Set(ByVal value As Form)
            mForm = value
        End Set
    End Property

    Public Sub New(ByVal vTitle As String, ByVal vButtons As MessageBoxButtons, ByVal vIcon As MessageBoxIcon, ByVal vForm As Form)
        mTitle = vTitle
        mButtons = vButtons
        mIcon = vIcon
        mForm = vForm
    End Sub

    Public Function Output(ByVal vMessage As String, Optional ByVal vKey As String = "") As DialogResult Implements MessageBoxBehavior.Output
        ' Button1 is always the default button; MessageControlClass stores the result this
        ' returns.
        Output = MessageBoxEx.Show(mForm, vMessage, mTitle, mButtons, mIcon, MessageBoxDefaultButton.Button1)
    End Function
End Class
End Namespace
