Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Hides and shows the pages of a tab control; a page is named by its place when the manager was
''' made, and comes back at that place.
''' </summary>
Public Class TabPageManagerClass
    Private mTabControl As TabControl
    Private mPages As New List(Of TabPage)

    Public Sub New(ByVal vTabControl As TabControl)
        mTabControl = vTabControl
        For Each vPage As TabPage In vTabControl.TabPages
            mPages.Add(vPage)
        Next
    End Sub

    Public Sub ChangeTabPageVisible(ByVal vIndex As Integer, ByVal vVisible As Boolean)
        Dim vPage As TabPage = mPages(vIndex)
        If Not vVisible Then
            mTabControl.TabPages.Remove(vPage)
        ElseIf Not mTabControl.TabPages.Contains(vPage) Then
            Dim vPlace As Integer = 0
            For i As Integer = 0 To vIndex - 1
                If mTabControl.TabPages.Contains(mPages(i)) Then vPlace += 1
            Next
            mTabControl.TabPages.Insert(vPlace, vPage)
        End If
    End Sub
End Class
End Namespace
