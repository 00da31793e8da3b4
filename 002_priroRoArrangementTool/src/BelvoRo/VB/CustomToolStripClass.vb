' A ToolStrip that, while EnableClickThrough is True (the default), lets the first click on an
' inactive window act on a button. After the base window procedure answers WM_MOUSEACTIVATE with
' activate-and-discard, the result is swapped for plain activate, so the click is kept.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class CustomToolStripClass
    Inherits ToolStrip

    Private Const WM_MOUSEACTIVATE As Integer = &H21
    Private Const MA_ACTIVATE As Integer = 1
    Private Const MA_ACTIVATEANDEAT As Integer = 2
    Private mEnableClickThrough As Boolean = True

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property EnableClickThrough() As Boolean
        Get
            Return mEnableClickThrough
        End Get
        Set(ByVal value As Boolean)
            mEnableClickThrough = value
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        If mEnableClickThrough AndAlso m.Msg = WM_MOUSEACTIVATE AndAlso m.Result = CType(MA_ACTIVATEANDEAT, IntPtr) Then
            m.Result = CType(MA_ACTIVATE, IntPtr)
        End If
    End Sub
End Class
End Namespace
