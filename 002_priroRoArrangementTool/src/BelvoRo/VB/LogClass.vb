' Writes tab-separated, timestamped lines to a log file in one of two modes, with Shift_JIS as the
' default encoding. Append mode opens the file once in the constructor, naming it with a date
' stamp that depends on FileCycle, and keeps the StreamWriter until Close. Cyclic mode reads and
' rewrites the file at the given name on every Write, so it never holds more than MaxLine lines
' and retries when the file is busy. In Append mode, Close must be called to release the file; it
' also deletes the file if nothing was written.
Imports System.Text
Imports System.IO
Imports priroRoArrangementTool.BelvoRo.VB.FileStreamClass

Namespace BelvoRo.VB
Public Class LogClass
    ''' <summary>
    ''' Default line limit for Cyclic mode, copied into mMaxLine.
    ''' </summary>
    Private Const MAX_LINE = 500

    Private mFileName As String
    Private mRealFileName As String
    Private mLogType As eLogType = eLogType.Append
    Private mFileCycle As eFileCycle = eFileCycle.None
    Private mMaxLine As Integer = MAX_LINE
    Private mEncoding As Encoding
    Enum eLogType
        Append
        Cyclic
    End Enum

    Enum eFileCycle
        None
        Day
        Month
        Year
    End Enum

    Private mWriterHandle As StreamWriter
    Private mFs As FileStream

    ''' <summary>
    ''' サイクリックログのログ行数を取得・設定します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxLine As Integer
        Get
            Return mMaxLine
        End Get
        Set(value As Integer)
            mMaxLine = value
        End Set
    End Property

    ''' <summary>
    ''' ログのタイプを取得・設定します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LogType As eLogType
        Get
            Return mLogType
        End Get
        Set(value As eLogType)
            mLogType = value
        End Set
    End Property

    ''' <summary>
    ''' ログファイルの区切り時間を取得・設定します。
    ''' この時間ごとに新しいファイルを作成します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FileCycle As eFileCycle
        Get
            Return mFileCycle
        End Get
        Set(value As eFileCycle)
            mFileCycle = value
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="vFileName">ファイル名</param>
    ''' <param name="vLogType">ログのタイプ</param>
    ''' <param name="vFileCycle">ログの更新タイプ</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal vFileName As String, Optional ByVal vLogType As eLogType = eLogType.Append, Optional ByVal vFileCycle As eFileCycle = eFileCycle.Day, Optional vEncoding As System.Text.Encoding = Nothing)
        If vEncoding Is Nothing Then
            mEncoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Else
            mEncoding = vEncoding
        End If
        With My.Computer.FileSystem
            ' The folder is created before any stream is opened, so the first write does not fail
            ' on a missing directory.
            If Not .DirectoryExists(Path.GetDirectoryName(vFileName)) Then
                .CreateDirectory(Path.GetDirectoryName(vFileName))
            End If
        End With
        mFileCycle = vFileCycle
        mLogType = vLogType
        mFileName = vFileName

        ' Cyclic mode opens nothing here and never uses FileCycle; it always writes to the file
        ' name exactly as given.
        If mLogType = eLogType.Append Then
            mRealFileName = GetDateFileName()

            ' The dated name is fixed here, so one instance keeps writing to the same file after
            ' the period changes; FileShare.Read lets other programs read the log while it is
            ' open.
            mFs = New FileStream(mRealFileName, FileMode.Append, IO.FileAccess.Write, FileShare.Read)

            mWriterHandle = New System.IO.StreamWriter(mFs, mEncoding)
        End If
    End Sub

    Public Sub Write(ByVal vString As String)

        If mLogType = eLogType.Cyclic Then
            Dim vFileStream As New FileStreamClass

            ' Up to 50 attempts 100 ms apart, about five seconds, on any exception such as a
            ' locked file; when all of them fail, control reaches the throw below.
            For i As Integer = 1 To 50
                Try
                    Dim vLine As Integer

                    If IO.File.Exists(mFileName) Then
                        vFileStream.Read(mFileName)

                        If vFileStream.Data.Count + 1 > mMaxLine Then
                            vLine = vFileStream.Data.Count - mMaxLine + 2
                        Else
                            vLine = 1
                        End If
                    Else
                        vLine = 1
                    End If

                    Dim vNewFileStream As New FileStreamClass

                    For j As Integer = vLine To vFileStream.Data.Count
                        vNewFileStream.Data.Add(vFileStream.Data(j - 1))
                    Next

                    ' The "ff" in the format adds hundredths of a second, and a tab separates the
                    ' timestamp from the text.
                    vNewFileStream.Data.Add(Format(Now(), "yyyy/MM/dd HH:mm:ss ff") & vbTab & vString)

                    vNewFileStream.Write(mFileName, False)

                    Exit Sub
                Catch ex As Exception
                    Threading.Thread.Sleep(100)
                End Try
            Next
        ElseIf mLogType = eLogType.Append Then
            ' In Append mode, write errors are swallowed and Exit Sub skips the exception below.
            Try
                mWriterHandle.WriteLine(Format(Now(), "yyyy/MM/dd HH:mm:ss ff") & vbTab & vString)
            Catch ex As Exception

            End Try
            Exit Sub
        End If

        ' Reached only when every cyclic attempt threw.
        Throw New Exception("ファイルの書き込みに失敗しました。File=" & mFileName)
    End Sub

    ''' <summary>
    ''' ファイルハンドルを閉じます
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        ' Only Append mode holds handles; closing the writer first flushes its buffered text into
        ' the stream.
        If mLogType = eLogType.Append Then
            Me.mWriterHandle.Close()
            Me.mFs.Close()

            'ファイルサイズが0バイトの場合、ファイル削除
            Try
                ' A run that wrote nothing leaves no empty dated file behind.
                Dim vFileInfo As New FileInfo(mRealFileName)
                If vFileInfo.Length = 0 Then
                    File.Delete(mRealFileName)
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Function GetDateFileName() As String
        Dim vDate As String = ""

        ' Example: "app.log" becomes "app" plus eight digits plus ".log" with Day, six digits with
        ' Month, four with Year, and stays "app.log" with None.
        Select Case mFileCycle
            Case eFileCycle.None
                vDate = ""
            Case eFileCycle.Day
                vDate = Format(Today(), "yyyyMMdd")
            Case eFileCycle.Month
                vDate = Format(Today(), "yyyyMM")
            Case eFileCycle.Year
                vDate = Format(Today(), "yyyy")
        End Select

        Return Path.GetDirectoryName(mFileName) & "\" & Path.GetFileNameWithoutExtension(mFileName) & vDate & Path.GetExtension(mFileName)
    End Function

End Class
End Namespace
