Namespace BelvoRo.VB
Public Class CommonLibClass
    ''' <summary>
    ''' The folder the program runs from, without a trailing separator.
    ''' </summary>
    Public Shared Function GetAppPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar, "\"c)
    End Function
End Class
End Namespace
