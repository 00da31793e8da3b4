' Holds one Boolean option, HeaderOnly, which starts False and is stored exactly as set.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class ListViewOptionClass
    Private mHeaderOnly As Boolean = False
    Public Property HeaderOnly() As Boolean
        Get
            Return mHeaderOnly
        End Get
        Set(ByVal value As Boolean)
            mHeaderOnly = value
        End Set
    End Property
End Class
End Namespace
