Namespace BelvoRo.VB
''' <summary>
''' An ordered tree held in memory. Each key holds a value, an object reference or a child thread,
''' and keys come back in the order they were added. Keys are used as given; a key may hold "\".
''' Positions (Number, InsertThread, the indexer) count from 1.
''' </summary>
Public Class DataClass
    Public Enum eKeyType
        Name
    End Enum

    Public Enum eValueType
        StringX
    End Enum

    Private mKeys As New List(Of String)
    Private mItems As New Dictionary(Of String, Object)
    Private mAutoNo As Integer = 0
    Private mName As String = ""

    ''' <summary>
    ''' The key this thread has in its parent; "" for a tree's root.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' The position of vKey.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vKey As String) As Object
        Get
            Return Number(vKey)
        End Get
    End Property

    ''' <summary>
    ''' Adds the value under vKey, or replaces it in place when the key is already there. An empty
    ''' key takes the next free number.
    ''' </summary>
    Public Sub AddData(ByVal vValue As Object, ByVal vKey As String)
        SetItem(vKey, vValue)
    End Sub

    ''' <summary>
    ''' Keeps a reference to vObject under vKey; DataReference gives it back.
    ''' </summary>
    Public Sub AddReference(ByVal vObject As Object, ByVal vKey As String)
        SetItem(vKey, New Reference With {.Target = vObject})
    End Sub

    Public Function DataReference(ByVal vKey As String) As Object
        If Exists(vKey) AndAlso TypeOf mItems(vKey) Is Reference Then Return CType(mItems(vKey), Reference).Target
        Return Nothing
    End Function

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
    ''' Creates the threads along the file path vPath ("a\b\c"; the platform's separator counts
    ''' too) and returns the last.
    ''' </summary>
    Public Function CreateThreadOfPath(ByVal vPath As String, ByVal vKeyType As eKeyType) As DataClass
        Dim vThread As DataClass = Me
        For Each vKey As String In vPath.Split({"\"c, System.IO.Path.DirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries)
            vThread = vThread.CreateThread(vKey)
        Next
        Return vThread
    End Function

    ''' <summary>
    ''' Sets vThread under vKey, in place of what the key held or at the end.
    ''' </summary>
    Public Sub SetThread(ByVal vKey As String, ByVal vThread As DataClass)
        SetItem(vKey, vThread)
    End Sub

    ''' <summary>
    ''' Inserts a new thread vKey at position vNumber (past the end: last) and returns it.
    ''' </summary>
    Public Function InsertThread(ByVal vNumber As Integer, ByVal vKey As String) As DataClass
        Dim vThread As DataClass = CreateThread(vKey)
        mKeys.Remove(vThread.Name)
        mKeys.Insert(Math.Max(0, Math.Min(vNumber - 1, mKeys.Count)), vThread.Name)
        Return vThread
    End Function

    ''' <summary>
    ''' The thread under vKey, or Nothing when the key is absent or holds no thread.
    ''' </summary>
    Public Function Thread(ByVal vKey As String) As DataClass
        If Exists(vKey) Then Return TryCast(mItems(vKey), DataClass)
        Return Nothing
    End Function

    ''' <summary>
    ''' The thread at vPath ("\a\b\"; "" is this one), or Nothing when one of its threads is missing.
    ''' </summary>
    Public Function ThreadOfPath(ByVal vPath As String) As DataClass
        Dim vThread As DataClass = Me
        For Each vKey As String In vPath.Split({"\"c}, StringSplitOptions.RemoveEmptyEntries)
            If vThread Is Nothing Then Exit For
            vThread = vThread.Thread(vKey)
        Next
        Return vThread
    End Function

    ''' <summary>
    ''' The value under vKey as text; "" when the key is absent or holds no value.
    ''' </summary>
    Public Function DataValue(ByVal vKey As String) As String
        If Exists(vKey) AndAlso Not TypeOf mItems(vKey) Is DataClass AndAlso Not TypeOf mItems(vKey) Is Reference Then
            Return CStr(mItems(vKey))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Every value of this thread joined by vSeparator.
    ''' </summary>
    Public Function GetAllDataValue(ByVal vSeparator As String) As String
        Return String.Join(vSeparator, mKeys.Where(Function(k) Thread(k) Is Nothing).Select(Function(k) DataValue(k)))
    End Function

    Public Function Exists(ByVal vKey As String) As Boolean
        Return vKey IsNot Nothing AndAlso mItems.ContainsKey(vKey)
    End Function

    ''' <summary>
    ''' The keys in their order.
    ''' </summary>
    Public ReadOnly Property Key() As List(Of String)
        Get
            Return New List(Of String)(mKeys)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mKeys.Count
        End Get
    End Property

    ''' <summary>
    ''' The position of vKey; 0 when absent.
    ''' </summary>
    Public Function Number(ByVal vKey As String) As Integer
        Return mKeys.IndexOf(vKey) + 1
    End Function

    Public Function DataKeyOfNumber(ByVal vNumber As Integer) As String
        Return mKeys(vNumber - 1)
    End Function

    Public Sub RemoveData(ByVal vKey As String)
        If Not Exists(vKey) Then Exit Sub
        mItems.Remove(vKey)
        mKeys.Remove(vKey)
    End Sub

    Public Sub RemoveDataOfNumber(ByVal vNumber As Integer)
        RemoveData(DataKeyOfNumber(vNumber))
    End Sub

    Public Sub Clear()
        mItems.Clear()
        mKeys.Clear()
        mAutoNo = 0
    End Sub

    ''' <summary>
    ''' Swaps the places of two keys; what they hold stays with them.
    ''' </summary>
    Public Sub SwapData(ByVal vKey1 As String, ByVal vKey2 As String, Optional ByVal vValueType As eValueType = eValueType.StringX)
        Dim vIndex1 As Integer = mKeys.IndexOf(vKey1)
        Dim vIndex2 As Integer = mKeys.IndexOf(vKey2)
        If vIndex1 < 0 OrElse vIndex2 < 0 Then Exit Sub
        mKeys(vIndex1) = vKey2
        mKeys(vIndex2) = vKey1
    End Sub

    ''' <summary>
    ''' A copy of this thread. Its threads are copied too, or shared when vShareThreads is True. The
    ''' copy is made into vTarget when given, else into a new thread.
    ''' </summary>
    Public Function Clone(ByVal vShareThreads As Boolean, ByVal vTarget As DataClass) As DataClass
        Dim vCopy As DataClass = If(vTarget, New DataClass)
        For Each vKey As String In mKeys
            Dim vItem As Object = mItems(vKey)
            If TypeOf vItem Is DataClass AndAlso Not vShareThreads Then vItem = CType(vItem, DataClass).Clone(False, Nothing)
            vCopy.SetItem(vKey, vItem)
        Next
        Return vCopy
    End Function

    ''' <summary>
    ''' Keeps vLevel levels of threads and folds each deeper thread into its ancestor at that level
    ''' as flat keys "\a\b\" (a thread) and "\a\b\key" (a value), as the flat sections of a
    ''' priroRoArrangement.ini are kept.
    ''' </summary>
    Public Sub ReStructure(ByVal vLevel As Integer)
        For Each vKey As String In Key
            Dim vThread As DataClass = Thread(vKey)
            If vThread Is Nothing Then Continue For
            If vLevel > 1 Then
                vThread.ReStructure(vLevel - 1)
            Else
                Dim vFlat As New DataClass
                vThread.Flatten(vFlat, "\")
                vThread.Clear()
                vFlat.Clone(True, vThread)
            End If
        Next
    End Sub

    Private Sub Flatten(ByVal vFlat As DataClass, ByVal vPath As String)
        For Each vKey As String In mKeys
            Dim vThread As DataClass = Thread(vKey)
            If vThread Is Nothing Then
                vFlat.SetItem(If(vPath = "\", vKey, vPath & vKey), mItems(vKey))
            Else
                vFlat.CreateThread(vPath & vKey & "\")
                vThread.Flatten(vFlat, vPath & vKey & "\")
            End If
        Next
    End Sub

    Private Sub SetItem(ByVal vKey As String, ByVal vItem As Object)
        If vKey = "" Then
            Do
                mAutoNo += 1
                vKey = CStr(mAutoNo)
            Loop While mItems.ContainsKey(vKey)
        End If
        If Not mItems.ContainsKey(vKey) Then mKeys.Add(vKey)
        mItems(vKey) = vItem
        If TypeOf vItem Is DataClass Then CType(vItem, DataClass).mName = vKey
    End Sub

    Private Class Reference
        Public Target As Object
    End Class
End Class
End Namespace
