' Declares the abstract database interface the tool works through: transactions, statements
' without results, a raw reader, callback-driven reading, and queries about tables and their
' items. Read and ReadOnce take a fetch delegate that receives an EventArgsRead, plus an optional
' delegate for when no record is found. The caller handles rows inside the callback without
' holding a reader. EventArgsRead bundles the current field accessor, a line counter and a Cancel
' flag.
Imports priroRoArrangementTool.BelvoRo.VB

Namespace BelvoRo.VB
    Public MustInherit Class BaseDatabase

        Public MustOverride Sub BeginTransaction()
        Public MustOverride Sub Commit()
        Public MustOverride Sub Rollback()

        Public MustOverride Sub ExecuteNonQuery(ByVal vSql As String)
        ''' <summary>
        ''' The returned reader is IDisposable, so the caller that obtains it is responsible for
        ''' disposing it.
        ''' </summary>
        Public MustOverride Function GetReader(ByVal vSQL As String) As BaseDataReader

        '読み込み関連メソッド
        Public MustOverride Sub Read(aSql As String, aReadFetchBlock As DelegateReadFetchBlock, Optional aReadNoneRecordBlock As DelegateReadNoneRecordBlock = Nothing)
        ''' <summary>
        ''' Takes the same delegate pair as Read.
        ''' </summary>
        Public MustOverride Sub ReadOnce(aSql As String, aReadFetchBlock As DelegateReadFetchBlock, Optional aReadNoneRecordBlock As DelegateReadNoneRecordBlock = Nothing)


        '---------------------------------------------------------------------------
        ' フェッチイベントメソッドのデリゲート
        '---------------------------------------------------------------------------
        Public Delegate Sub DelegateReadFetchBlock(args As EventArgsRead)

        '---------------------------------------------------------------------------
        ' フェッチイベントメソッドに渡す引数クラス
        '---------------------------------------------------------------------------
        Public Class EventArgsRead
            Inherits EventArgs

            Private ReadOnly mField As BaseDataField
            ''' <summary>
            ''' Long, so the count is not limited to the Integer range.
            ''' </summary>
            Private ReadOnly mLineCounter As Long
            ''' <summary>
            ''' Cancel is the only writable member, so it is the one way a fetch block can report
            ''' back to the code that called it.
            ''' </summary>
            Private mCancel As Boolean

            Public Sub New(ByVal field As BaseDataField, ByVal lineCounter As Long)
                mField = field
                mLineCounter = lineCounter
                mCancel = False
            End Sub

            Public ReadOnly Property Field As BaseDataField
                Get
                    Return mField
                End Get
            End Property

            Public ReadOnly Property LineCounter As Long
                Get
                    Return mLineCounter
                End Get
            End Property

            Public Property Cancel As Boolean
                Get
                    Return mCancel
                End Get
                Set(value As Boolean)
                    mCancel = value
                End Set
            End Property

        End Class

        '---------------------------------------------------------------------------
        ' レコードが存在しないときに実行されるメソッドのデリゲート
        '---------------------------------------------------------------------------
        Public Delegate Sub DelegateReadNoneRecordBlock()

        Public MustOverride Function ExistsTable(ByVal vTableName As String) As Boolean

        Public MustOverride Function GetTableList() As Dictionary(Of String, String)

        ''' <summary>
        ''' Takes a SQL string rather than a table name, so the count is for whatever query the
        ''' caller passes.
        ''' </summary>
        Public MustOverride Function GetRecordCount(ByVal vSql As String) As Integer

        Public MustOverride Function GetTableItemList(ByVal vTableName As String) As DataClass

        Public MustOverride Function GetTableItemList(ByVal vTableName As String, ByVal vData As DataClass) As DataClass

        Public MustOverride Sub Disconnect()

    End Class
End Namespace
