' A MenuStrip that, while EnableClickThrough is True (the default), lets the click that activates
' an inactive window also reach the menu. The base window procedure runs first. An
' activate-and-discard answer to WM_MOUSEACTIVATE is then rewritten to plain activate, so the
' click is not dropped.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class CustomMenuStripClass
    Inherits MenuStrip
    Private Const WM_MOUSEACTIVATE As Integer = &H21
    Private Const MA_ACTIVATE As Integer = 1
    Private Const MA_ACTIVATEANDEAT As Integer = 2
    Private mEnableClickThrough As Boolean = True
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
