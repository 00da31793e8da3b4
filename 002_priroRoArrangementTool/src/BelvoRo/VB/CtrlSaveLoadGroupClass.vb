' Keeps the DataClass passed at construction and hands each control name straight to its
' CreateThread method.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class CtrlSaveLoadGroupClass
    Private mData As DataClass
    Public Sub New(ByVal vData As DataClass)
        mData = vData
    End Sub
    Public Sub AddControlName(ByVal vName As String)
        mData.CreateThread(vName)
    End Sub
End Class
End Namespace
