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

    ''' <summary>
    ''' What every thread of one opened file shares: the file, its connection (closed by
    ''' CloseTemporarily and opened again on the next use) and the open transaction.
    ''' </summary>
    Private Class Store
        Public FilePath As String
        Public TimeOut As Integer
        Public Connection As SQLiteConnection
        Public Transaction As SQLiteTransaction
    End Class

    Private mStore As Store
    Private mPath As String

    ''' <summary>
    ''' Opens (or creates) the database file. vTimeOut is how long, in milliseconds, a statement
    ''' waits for another holder of the file.
    ''' </summary>
    Public Sub New(ByVal vFilePath As String, ByVal vTimeOut As Integer)
        mStore = New Store With {.FilePath = vFilePath, .TimeOut = vTimeOut}
        mPath = "\"
        Execute("CREATE TABLE IF NOT EXISTS TreeData (itempath TEXT NOT NULL, itemkey TEXT NOT NULL, itemvalue TEXT, itemtype INTEGER NOT NULL DEFAULT 0)")
        Execute("CREATE INDEX IF NOT EXISTS TreeDataPath ON TreeData (itempath)")
    End Sub

    Private Sub New(ByVal vStore As Store, ByVal vPath As String)
        mStore = vStore
        mPath = vPath
    End Sub

    Public ReadOnly Property DatabaseFilePath() As String
        Get
            Return mStore.FilePath
        End Get
    End Property

    Private ReadOnly Property Connection() As SQLiteConnection
        Get
            If mStore.Connection Is Nothing Then
                ' Native SQLite does not map "\" the way Mono's System.IO does.
                Dim vPath As String = mStore.FilePath.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
                Dim vConnection As New SQLiteConnection("Data Source=" & vPath & ";Pooling=False")
                vConnection.Open()
                Using vCommand As New SQLiteCommand("PRAGMA busy_timeout = " & CStr(mStore.TimeOut), vConnection)
                    vCommand.ExecuteNonQuery()
                End Using
                mStore.Connection = vConnection
            End If
            Return mStore.Connection
        End Get
    End Property

    Public Sub Disconnect()
        Rollback()
        CloseTemporarily()
    End Sub

    ''' <summary>
    ''' Starts the file's transaction, which holds the write lock until Commit or Rollback; does
    ''' nothing while one is open. Throws when another holder keeps the file locked.
    ''' </summary>
    Public Sub BeginTransaction()
        If mStore.Transaction Is Nothing Then mStore.Transaction = Connection.BeginTransaction()
    End Sub

    Public Sub Commit()
        If mStore.Transaction Is Nothing Then Exit Sub
        mStore.Transaction.Commit()
        mStore.Transaction = Nothing
    End Sub

    Public Sub Rollback()
        If mStore.Transaction Is Nothing Then Exit Sub
        mStore.Transaction.Rollback()
        mStore.Transaction = Nothing
    End Sub

    ''' <summary>
    ''' Lets the file go until the next use, unless a transaction is open.
    ''' </summary>
    Public Sub CloseTemporarily()
        If mStore.Transaction IsNot Nothing OrElse mStore.Connection Is Nothing Then Exit Sub
        mStore.Connection.Close()
        mStore.Connection = Nothing
    End Sub

    ''' <summary>
    ''' The key of this thread in its parent; "" for the root.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Dim vKeys As List(Of String) = SplitPath(mPath)
            Return If(vKeys.Count = 0, "", vKeys(vKeys.Count - 1))
        End Get
    End Property

    ''' <summary>
    ''' The position (from 1) of vKey in this thread; 0 when absent.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vKey As String) As Integer
        Get
            Return RawKeys().IndexOf(vKey) + 1
        End Get
    End Property

    ''' <summary>
    ''' The thread holding this one; the root for the root.
    ''' </summary>
    Public ReadOnly Property Parent() As TreeDBClass
        Get
            Dim vKeys As List(Of String) = SplitPath(mPath)
            Dim vParent As String = "\"
            For i As Integer = 0 To vKeys.Count - 2
                vParent &= Escape(vKeys(i)) & "\"
            Next
            Return New TreeDBClass(mStore, vParent)
        End Get
    End Property

    ''' <summary>
    ''' This thread's path from the root ("\a\b\", keys' "\" doubled).
    ''' </summary>
    Public Function GetPathOfKey() As String
        Return mPath
    End Function

    Public Function Count() As Integer
        Return RawKeys().Count
    End Function

    Public Function ThreadOfNumber(ByVal vNumber As Integer) As TreeDBClass
        Return Thread(RawKeys()(vNumber - 1))
    End Function

    ''' <summary>
    ''' Threads and values of this thread, in the order they were added, each "\" doubled.
    ''' </summary>
    Public Function Keys() As List(Of String)
        Return RawKeys().Select(Function(k) Escape(k)).ToList()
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
        Return New TreeDBClass(mStore, ChildPath(vKey))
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
        Return New TreeDBClass(mStore, FullPath(vPath))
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
        Return New TreeDBClass(mStore, ChildPath(vKey))
    End Function

    ''' <summary>
    ''' Runs a query on the whole file and returns, for each row, the columns named in vColumns.
    ''' </summary>
    Public Function CustomSelect(ByVal vSql As String, ByVal vColumns As List(Of String)) As List(Of String())
        Dim vRows As New List(Of String())
        Using vCommand As New SQLiteCommand(vSql, Connection, mStore.Transaction)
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

    ''' <summary>
    ''' Creates the threads along vPath below this one ("\a\b\", keys' "\" doubled) and returns the
    ''' last.
    ''' </summary>
    Public Function CreateThreadOfPath(ByVal vPath As String) As TreeDBClass
        Dim vThread As TreeDBClass = Me
        For Each vKey As String In SplitPath(vPath)
            vThread = vThread.CreateThread(vKey)
        Next
        Return vThread
    End Function

    ''' <summary>
    ''' Removes everything this thread holds; the thread itself stays.
    ''' </summary>
    Public Sub Clear()
        Execute("DELETE FROM TreeData WHERE substr(itempath, 1, length(@path)) = @path", mPath)
    End Sub

    ''' <summary>
    ''' Removes the value or the thread (with all it holds) under vKey.
    ''' </summary>
    Public Sub RemoveData(ByVal vKey As String)
        Execute("DELETE FROM TreeData WHERE substr(itempath, 1, length(@path)) = @path", ChildPath(vKey))
        Execute("DELETE FROM TreeData WHERE itempath = @path AND itemkey = @key", mPath, vKey)
    End Sub

    ''' <summary>
    ''' Swaps the places of two keys of this thread; what they hold stays with them.
    ''' </summary>
    Public Sub SwapData(ByVal vKey1 As String, ByVal vKey2 As String)
        Dim vKeys As List(Of String) = RawKeys()
        Dim vIndex1 As Integer = vKeys.IndexOf(vKey1)
        Dim vIndex2 As Integer = vKeys.IndexOf(vKey2)
        If vIndex1 < 0 OrElse vIndex2 < 0 Then Exit Sub
        vKeys(vIndex1) = vKey2
        vKeys(vIndex2) = vKey1
        For i As Integer = Math.Min(vIndex1, vIndex2) To vKeys.Count - 1
            MoveToEnd(vKeys(i))
        Next
    End Sub

    ''' <summary>
    ''' Creates the thread vKey (or takes the one there) and puts it at position vNumber (from 1;
    ''' past the end: last).
    ''' </summary>
    Friend Function InsertThread(ByVal vNumber As Integer, ByVal vKey As String) As TreeDBClass
        Dim vThread As TreeDBClass = CreateThread(vKey)
        Dim vKeys As List(Of String) = RawKeys()
        vKeys.Remove(vThread.Name)
        For i As Integer = Math.Max(0, vNumber - 1) To vKeys.Count - 1
            MoveToEnd(vKeys(i))
        Next
        Return vThread
    End Function

    ''' <summary>
    ''' Copies this thread, with all it holds, into vData and returns vData.
    ''' </summary>
    Public Function ThreadOfDataClass(ByVal vData As DataClass) As DataClass
        Dim vRows As New Dictionary(Of String, List(Of String()))
        Using vCommand As SQLiteCommand = CreateCommand("SELECT itempath, itemkey, itemvalue, itemtype FROM TreeData WHERE substr(itempath, 1, length(@path)) = @path ORDER BY rowid", {mPath})
            Using vReader As SQLiteDataReader = vCommand.ExecuteReader()
                While vReader.Read()
                    Dim vPath As String = CStr(vReader(0))
                    If Not vRows.ContainsKey(vPath) Then vRows(vPath) = New List(Of String())
                    vRows(vPath).Add({CStr(vReader(1)), If(IsDBNull(vReader(2)), "", CStr(vReader(2))), CStr(vReader(3))})
                End While
            End Using
        End Using
        FillDataClass(vData, mPath, vRows)
        Return vData
    End Function

    Private Shared Sub FillDataClass(ByVal vData As DataClass, ByVal vPath As String, ByVal vRows As Dictionary(Of String, List(Of String())))
        If Not vRows.ContainsKey(vPath) Then Exit Sub
        For Each vRow As String() In vRows(vPath)
            If vRow(2) = "1" Then
                FillDataClass(vData.CreateThread(vRow(0)), vPath & Escape(vRow(0)) & "\", vRows)
            Else
                vData.AddData(vRow(1), vRow(0))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies vData, with all it holds, into the thread vTarget. Nothing copies nothing.
    ''' </summary>
    Public Sub ImportData(ByVal vTarget As TreeDBClass, ByVal vData As DataClass)
        If vData Is Nothing Then Exit Sub
        For Each vKey As String In vData.Key
            If vData.Thread(vKey) IsNot Nothing Then
                ImportData(vTarget.CreateThread(vKey), vData.Thread(vKey))
            Else
                vTarget.AddData(vData.DataValue(vKey), vKey)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies what the thread at vFromPath holds into the thread at vToPath of vTarget.
    ''' </summary>
    Public Sub CopyThread(ByVal vFromPath As String, ByVal vToPath As String, ByVal vTarget As TreeDBClass)
        ImportData(vTarget.CreateThreadOfPath(vToPath), ThreadOfPath(vFromPath).ThreadOfDataClass(New DataClass))
    End Sub

    ''' <summary>
    ''' The keys of this thread as they are, in their order.
    ''' </summary>
    Friend Function RawKeys() As List(Of String)
        Return Query("SELECT itemkey FROM TreeData WHERE itempath = @path ORDER BY rowid", mPath).Select(Function(r) r(0)).ToList()
    End Function

    ''' <summary>
    ''' Gives the row of vKey the next rowid, which puts it last among its siblings.
    ''' </summary>
    Friend Sub MoveToEnd(ByVal vKey As String)
        Execute("UPDATE TreeData SET rowid = (SELECT max(rowid) + 1 FROM TreeData) WHERE itempath = @path AND itemkey = @key", mPath, vKey)
    End Sub

    ''' <summary>
    ''' The keys of a path ("\a\b\"), each "\\" in it read as a "\" of a key.
    ''' </summary>
    Private Shared Function SplitPath(ByVal vPath As String) As List(Of String)
        Dim vKeys As New List(Of String)
        Dim vKey As New System.Text.StringBuilder
        Dim i As Integer = 0
        While i < vPath.Length
            If vPath(i) <> "\"c Then
                vKey.Append(vPath(i))
            ElseIf i + 1 < vPath.Length AndAlso vPath(i + 1) = "\"c AndAlso vKey.Length > 0 AndAlso i + 2 < vPath.Length Then
                vKey.Append("\"c)
                i += 1
            Else
                If vKey.Length > 0 Then vKeys.Add(vKey.ToString())
                vKey.Clear()
            End If
            i += 1
        End While
        If vKey.Length > 0 Then vKeys.Add(vKey.ToString())
        Return vKeys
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
        Dim vCommand As New SQLiteCommand(vSql, Connection, mStore.Transaction)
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
