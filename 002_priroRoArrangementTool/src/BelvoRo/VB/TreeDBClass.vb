Imports System.Data.SQLite

Namespace BelvoRo.VB
''' <summary>
''' A tree kept in the SQLite table TreeData. A value is a row whose itempath is its thread's path
''' ("\Home\HomeType\cboCommonLogMaxLine\"), itemkey its name and itemvalue its text; a thread is a
''' row of itemtype 1 in its parent's path. Rows keep the order they were added in. In a path a "\"
''' inside a key is doubled, and Keys gives the keys in that form; every other member takes the
''' key as it is.
''' </summary>
Public Class TreeDBClass
    Public Enum eDataType
        Value = 0
        Thread = 1
    End Enum

    Private mConnection As SQLiteConnection
    Private mPath As String

    ''' <summary>
    ''' Opens (or creates) the database file. vTimeOut is how long, in milliseconds, a statement
    ''' waits for another holder of the file.
    ''' </summary>
    Public Sub New(ByVal vFilePath As String, ByVal vTimeOut As Integer)
        ' Native SQLite does not map "\" the way Mono's System.IO does.
        Dim vPath As String = vFilePath.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        mConnection = New SQLiteConnection("Data Source=" & vPath & ";Pooling=False")
        mConnection.Open()
        mPath = "\"
        Execute("PRAGMA busy_timeout = " & CStr(vTimeOut))
        Execute("CREATE TABLE IF NOT EXISTS TreeData (itempath TEXT NOT NULL, itemkey TEXT NOT NULL, itemvalue TEXT, itemtype INTEGER NOT NULL DEFAULT 0)")
        Execute("CREATE INDEX IF NOT EXISTS TreeDataPath ON TreeData (itempath)")
    End Sub

    Private Sub New(ByVal vConnection As SQLiteConnection, ByVal vPath As String)
        mConnection = vConnection
        mPath = vPath
    End Sub

    Public Sub Disconnect()
        If mConnection IsNot Nothing Then mConnection.Close()
    End Sub

    ''' <summary>
    ''' Threads and values of this thread, in the order they were added, each "\" doubled.
    ''' </summary>
    Public Function Keys() As List(Of String)
        Dim vKeys As New List(Of String)
        For Each vRow As String() In Query("SELECT itemkey FROM TreeData WHERE itempath = @path ORDER BY rowid", mPath)
            vKeys.Add(Escape(vRow(0)))
        Next
        Return vKeys
    End Function

    Public Function Exists(ByVal vKey As String) As Boolean
        Return Query("SELECT itemtype FROM TreeData WHERE itempath = @path AND itemkey = @key", mPath, vKey).Count > 0
    End Function

    Public Function DataType(ByVal vKey As String) As eDataType
        For Each vRow As String() In Query("SELECT itemtype FROM TreeData WHERE itempath = @path AND itemkey = @key", mPath, vKey)
            Return CType(CInt(vRow(0)), eDataType)
        Next
        Return eDataType.Value
    End Function

    ''' <summary>
    ''' The child thread under vKey, or Nothing when there is none.
    ''' </summary>
    Public Function Thread(ByVal vKey As String) As TreeDBClass
        If Query("SELECT 1 FROM TreeData WHERE itempath = @path AND itemkey = @key AND itemtype = 1", mPath, vKey).Count = 0 Then
            Return Nothing
        End If
        Return New TreeDBClass(mConnection, ChildPath(vKey))
    End Function

    ''' <summary>
    ''' The value under vKey; "" when there is none.
    ''' </summary>
    Public Function DataValue(ByVal vKey As String) As String
        For Each vRow As String() In Query("SELECT itemvalue FROM TreeData WHERE itempath = @path AND itemkey = @key AND itemtype = 0", mPath, vKey)
            Return vRow(0)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The thread at vPath below this one ("\a\b\", keys' "\" doubled), whether it exists or not.
    ''' </summary>
    Public Function ThreadOfPath(ByVal vPath As String) As TreeDBClass
        Return New TreeDBClass(mConnection, FullPath(vPath))
    End Function

    Public Function ExistsOfPath(ByVal vPath As String) As Boolean
        Return Query("SELECT 1 FROM TreeData WHERE itemtype = 1 AND itempath || replace(itemkey, '\', '\\') || '\' = @path", FullPath(vPath)).Count > 0
    End Function

    ''' <summary>
    ''' Adds the value under vKey, or replaces the one there.
    ''' </summary>
    Public Sub AddData(ByVal vValue As Object, ByVal vKey As String)
        If vKey = "" Then vKey = NewKey()
        Dim vText As String = If(vValue Is Nothing, "", CStr(vValue))
        If Exists(vKey) Then
            Execute("UPDATE TreeData SET itemvalue = @value WHERE itempath = @path AND itemkey = @key AND itemtype = 0", mPath, vKey, vText)
        Else
            Execute("INSERT INTO TreeData (itempath, itemkey, itemvalue, itemtype) VALUES (@path, @key, @value, 0)", mPath, vKey, vText)
        End If
    End Sub

    ''' <summary>
    ''' Returns the thread under vKey, creating it when absent; an empty key takes the next free
    ''' number.
    ''' </summary>
    Public Function CreateThread(ByVal vKey As String) As TreeDBClass
        If vKey = "" Then vKey = NewKey()
        If Not Exists(vKey) Then
            Execute("INSERT INTO TreeData (itempath, itemkey, itemvalue, itemtype) VALUES (@path, @key, NULL, 1)", mPath, vKey)
        End If
        Return New TreeDBClass(mConnection, ChildPath(vKey))
    End Function

    ''' <summary>
    ''' Runs a query on the whole file and returns, for each row, the columns named in vColumns.
    ''' </summary>
    Public Function CustomSelect(ByVal vSql As String, ByVal vColumns As List(Of String)) As List(Of String())
        Dim vRows As New List(Of String())
        Using vCommand As New SQLiteCommand(vSql, mConnection)
            Using vReader As SQLiteDataReader = vCommand.ExecuteReader()
                While vReader.Read()
                    Dim vRow(vColumns.Count - 1) As String
                    For i As Integer = 0 To vColumns.Count - 1
                        vRow(i) = If(IsDBNull(vReader(vColumns(i))), "", CStr(vReader(vColumns(i))))
                    Next
                    vRows.Add(vRow)
                End While
            End Using
        End Using
        Return vRows
    End Function

    Private Function NewKey() As String
        Dim vNo As Integer = 1
        While Exists(CStr(vNo))
            vNo += 1
        End While
        Return CStr(vNo)
    End Function

    Private Shared Function Escape(ByVal vKey As String) As String
        Return vKey.Replace("\", "\\")
    End Function

    Private Function ChildPath(ByVal vKey As String) As String
        Return mPath & Escape(vKey) & "\"
    End Function

    Private Function FullPath(ByVal vPath As String) As String
        If vPath.StartsWith("\") Then vPath = vPath.Substring(1)
        If vPath <> "" AndAlso Not vPath.EndsWith("\") Then vPath &= "\"
        Return mPath & vPath
    End Function

    ''' <summary>
    ''' Binds vValues in order to @path, @key and @value.
    ''' </summary>
    Private Function CreateCommand(ByVal vSql As String, ByVal vValues() As String) As SQLiteCommand
        Dim vCommand As New SQLiteCommand(vSql, mConnection)
        Dim vNames() As String = {"@path", "@key", "@value"}
        For i As Integer = 0 To vValues.Length - 1
            vCommand.Parameters.AddWithValue(vNames(i), vValues(i))
        Next
        Return vCommand
    End Function

    Private Sub Execute(ByVal vSql As String, ByVal ParamArray vValues() As String)
        Using vCommand As SQLiteCommand = CreateCommand(vSql, vValues)
            vCommand.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Query(ByVal vSql As String, ByVal ParamArray vValues() As String) As List(Of String())
        Dim vRows As New List(Of String())
        Using vCommand As SQLiteCommand = CreateCommand(vSql, vValues)
            Using vReader As SQLiteDataReader = vCommand.ExecuteReader()
                While vReader.Read()
                    vRows.Add({If(IsDBNull(vReader(0)), "", CStr(vReader(0)))})
                End While
            End Using
        End Using
        Return vRows
    End Function
End Class
End Namespace
