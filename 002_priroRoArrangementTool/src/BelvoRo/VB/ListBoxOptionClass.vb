' Holds one Boolean option, SaveListItems, which starts False and is stored exactly as set.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class ListBoxOptionClass
    Private mSaveListItems As Boolean = False
    Public Property SaveListItems() As Boolean
        Get
            Return mSaveListItems
        End Get
        Set(ByVal value As Boolean)
            mSaveListItems = value
        End Set
    End Property
End Class
End Namespace
