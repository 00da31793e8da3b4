' Declares four escaping functions for numeric, string, LIKE-pattern and date-time values, each
' taking a string and returning a string.
Namespace BelvoRo.VB
Public Interface SqlModuleInterface
    Function EscapeNumeric(ByVal aValue As String) As String
    Function EscapeString(ByVal aValue As String) As String
    Function EscapeLike(ByVal aValue As String, Optional ByVal aLikeFormat As String = "") As String
    Function EscapeDateTime(ByVal aValue As String) As String
End Interface
End Namespace
