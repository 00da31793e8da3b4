' Opens a SQLite database file and uses a transaction on that connection as an edit lock. The
' constructor opens the connection and retries on failure. DoLock begins the transaction and
' DoUnlock disposes it, while mStatus records which state holds and Status reports it. Dispose
' releases the connection.
Imports System.Data.SQLite

Namespace BelvoRo.VB
Public Class LockDbClass
    Implements IDisposable

    Private mConnectionStringBuilder As SQLiteConnectionStringBuilder
    Private mConnection As SQLiteConnection
    Private mTrans As SQLiteTransaction
    Private mStatus As Int16 = 0
    Private mFilePath As String = ""
    ''' <summary>ファイルパスを取得します。</summary>
    Public ReadOnly Property FilePath As String
        Get
            Return mFilePath
        End Get
    End Property

    Public ReadOnly Property Status() As Boolean
        Get
            Return mStatus <> [Declare].編集状態.編集可能
        End Get
    End Property

    Public Sub New(ByVal aFilePath As String)

        ' The caller's path is kept here unchanged; only the local copy is rewritten for the
        ' connection string.
        mFilePath = aFilePath

        ' Native SQLite does not map "\" the way Mono's System.IO does.
        aFilePath = aFilePath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        ' Where the separator is a backslash, the first replace changes nothing. This one then
        ' doubles each pair of backslashes, such as a UNC prefix, before the path goes into the
        ' connection string.
        aFilePath = aFilePath.Replace("\\", "\\\\")

        mConnectionStringBuilder = New SQLiteConnectionStringBuilder With {
            .DataSource = aFilePath,
            .DefaultTimeout = 0
        }
        mConnection = New SQLiteConnection(mConnectionStringBuilder.ToString())

        With mConnection
            ' A failed open pauses through CommonLibClass.Sleep(100) and is retried; a failure on
            ' the fifth attempt throws, so at most five opens are tried.
            For i As Integer = 1 To 7
                Try
                    .Open()
                    Exit For
                Catch ex As Exception
                    CommonLibClass.Sleep(100)
                    If 4 < i Then
                        Throw New Exception("SQLiteClass._New:" + ex.Message + " Path=""" + mConnectionStringBuilder.DataSource + """")
                    End If
                End Try
            Next
        End With

    End Sub

    Public Function DoLock() As Boolean

        Dim lResult As Boolean

        ' Calling DoLock again while a transaction is held returns False and leaves mStatus as it
        ' is.
        If mTrans Is Nothing Then
            Try
                mTrans = mConnection.BeginTransaction()
                mStatus = [Declare].編集状態.排他中
                lResult = True
            Catch ex As Exception
                mStatus = [Declare].編集状態.編集可能
                lResult = False
            End Try
        Else
            lResult = False
        End If

        DoLock = lResult

    End Function

    Public Sub DoUnlock()

        ' The transaction is disposed without a Commit, and calling this with no lock held does
        ' nothing.
        If Not mTrans Is Nothing Then
            mTrans.Dispose()
            mStatus = [Declare].編集状態.編集可能
            mTrans = Nothing
        End If

    End Sub


    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not mConnection Is Nothing Then
                    mConnection.Dispose()
                    mConnection = Nothing
                End If
            End If
        End If
        ' This is set even when disposing is False, so any later call skips the cleanup.
        Me.disposedValue = True
    End Sub

    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します。
        Dispose(True)
    End Sub

End Class
End Namespace
