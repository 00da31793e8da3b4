Namespace BelvoRo.VB
''' <summary>
''' An ordered tree held in memory. Each key holds either a value or a child thread, and keys come
''' back in the order they were added. Keys are used as given; a key may hold "\".
''' </summary>
Public Class DataClass
    Private mKeys As New List(Of String)
    Private mItems As New Dictionary(Of String, Object)
    Private mAutoNo As Integer = 0

    ''' <summary>
    ''' Adds the value under vKey, or replaces it in place when the key is already there. An empty
    ''' key takes the next free number.
    ''' </summary>
    Public Sub AddData(ByVal vValue As Object, ByVal vKey As String)
        SetItem(vKey, vValue)
    End Sub

    ''' <summary>
    ''' Returns the thread under vKey, creating it when absent. An empty key always creates a new
    ''' thread under the next free number.
    ''' </summary>
    Public Function CreateThread(ByVal vKey As String) As DataClass
        Dim vThread As DataClass = Thread(vKey)
        If vThread Is Nothing OrElse vKey = "" Then
            vThread = New DataClass
            SetItem(vKey, vThread)
        End If
        Return vThread
    End Function

    ''' <summary>
    ''' The thread under vKey, or Nothing when the key is absent or holds a value.
    ''' </summary>
    Public Function Thread(ByVal vKey As String) As DataClass
        If vKey IsNot Nothing AndAlso mItems.ContainsKey(vKey) Then
            Return TryCast(mItems(vKey), DataClass)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The value under vKey as text; "" when the key is absent or holds a thread.
    ''' </summary>
    Public Function DataValue(ByVal vKey As String) As String
        If vKey IsNot Nothing AndAlso mItems.ContainsKey(vKey) AndAlso Not TypeOf mItems(vKey) Is DataClass Then
            Return CStr(mItems(vKey))
        End If
        Return ""
    End Function

    Public Function Exists(ByVal vKey As String) As Boolean
        Return vKey IsNot Nothing AndAlso mItems.ContainsKey(vKey)
    End Function

    ''' <summary>
    ''' The keys in the order they were added.
    ''' </summary>
    Public ReadOnly Property Key() As List(Of String)
        Get
            Return New List(Of String)(mKeys)
        End Get
    End Property

    Private Sub SetItem(ByVal vKey As String, ByVal vItem As Object)
        If vKey = "" Then
            Do
                mAutoNo += 1
                vKey = CStr(mAutoNo)
            Loop While mItems.ContainsKey(vKey)
        End If
        If Not mItems.ContainsKey(vKey) Then mKeys.Add(vKey)
        mItems(vKey) = vItem
    End Sub
End Class
End Namespace
