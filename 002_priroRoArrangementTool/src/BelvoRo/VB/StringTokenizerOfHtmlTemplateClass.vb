Namespace BelvoRo.VB
''' <summary>
''' Cuts an HTML template into tokens: plain text, and tags written "{{...}}" (given with their
''' braces). A "{{" without its "}}" stays text.
''' </summary>
Public Class StringTokenizerOfHtmlTemplateClass
    Private mText As String
    Private mPosition As Integer = 0

    Public Sub New(ByVal vText As String)
        mText = If(vText, "")
    End Sub

    Public Function HasMoreTokens() As Boolean
        Return mPosition < mText.Length
    End Function

    Public Function NextToken() As String
        Dim vStart As Integer = mPosition
        Dim vOpen As Integer = mText.IndexOf("{{", mPosition, StringComparison.Ordinal)
        Dim vClose As Integer = If(vOpen < 0, -1, mText.IndexOf("}}", vOpen + 2, StringComparison.Ordinal))
        If vOpen = mPosition AndAlso vClose >= 0 Then
            mPosition = vClose + 2
        ElseIf vOpen > mPosition AndAlso vClose >= 0 Then
            mPosition = vOpen
        Else
            mPosition = mText.Length
        End If
        Return mText.Substring(vStart, mPosition - vStart)
    End Function

    ''' <summary>
    ''' True for a tag token.
    ''' </summary>
    Public Shared Function IsTag(ByVal vToken As String) As Boolean
        Return vToken.StartsWith("{{") AndAlso vToken.EndsWith("}}") AndAlso vToken.Length >= 4
    End Function
End Class
End Namespace
