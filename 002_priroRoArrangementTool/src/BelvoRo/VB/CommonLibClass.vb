Namespace BelvoRo.VB
Public Class CommonLibClass
    ''' <summary>
    ''' The folder the program runs from, without a trailing separator.
    ''' </summary>
    Public Shared Function GetAppPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar, "\"c)
    End Function

    ''' <summary>
    ''' The first group of the first match of vPattern in vText; "" when nothing matches.
    ''' </summary>
    Public Shared Function GetStringWithRegEx(ByVal vText As String, ByVal vPattern As String, ByVal vOptions As System.Text.RegularExpressions.RegexOptions) As String
        Dim vMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(vText, vPattern, vOptions)
        Return If(vMatch.Success, vMatch.Groups(1).Value, "")
    End Function

    ''' <summary>
    ''' vDate written with the .NET date format vFormat.
    ''' </summary>
    Public Shared Function FormatEx(ByVal vDate As Date, ByVal vFormat As String) As String
        Return vDate.ToString(vFormat)
    End Function

    Public Shared Sub Sleep(ByVal vMilliseconds As Integer)
        System.Threading.Thread.Sleep(vMilliseconds)
    End Sub
End Class
End Namespace
