' Holds two independent Boolean options, HeaderOnly and ListOnly, both False by default; nothing
' here prevents both from being True together.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class DataGridViewOptionClass
    Private mHeaderOnly As Boolean = False
    Public Property HeaderOnly() As Boolean
        Get
            Return mHeaderOnly
        End Get
        Set(ByVal value As Boolean)
            mHeaderOnly = value
        End Set
    End Property
    Private mListOnly As Boolean = False
    Public Property ListOnly() As Boolean
        Get
            Return mListOnly
        End Get
        Set(ByVal value As Boolean)
            mListOnly = value
        End Set
    End Property
End Class
End Namespace
