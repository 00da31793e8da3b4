' Holds the application's global forms, configuration stores and INI settings, and starts the
' program through main. main blocks a second instance with a named mutex, hands gIni, gConfig and
' gConfigInfo to SetIniFile, then runs the main form. The other helpers report exceptions, create
' temp folders beside the INI file, suspend both tree stores and compare dotted version strings.
' CloseTemporarilyTreeDB needs gConfig and gConfigInfo to be set before it is called.
Imports System.Text.RegularExpressions
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

Friend Module ModuleMain

    Public gFormMain As FormMain
    Public gFormConfig As FormConfig

    Public gConfig As BelvoRo.VB.TreeDBClass
    Public gConfigInfo As BelvoRo.VB.TreeDBClass

    Public gIni As New AppIniFileClass

    ''' <summary>
    ''' 起動処理
    ''' </summary>
    <STAThread>
    Public Sub main()

        Try
            Dim mutex As New System.Threading.Mutex(False, "priroRoArrangementTool")
            ' WaitOne(0) tests the named mutex without waiting, so a second launch gets False,
            ' shows the notice and exits before any form is created.
            If Not mutex.WaitOne(0, False) Then
                MessageBox.Show("既にeDocArrangementToolが起動しています。多重起動はできません。")
                Exit Sub
            End If

            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)

            ' Runs before the form is built, so the configuration globals are set first; an
            ' exception here skips the form and goes to ErrorMessage.
            AppCommonClass.SetIniFile(gIni, gConfig, gConfigInfo)

            gFormMain = New FormMain
            Application.Run(gFormMain)

            ' Application.Run blocks until the main form closes, and only then is the mutex
            ' released so a new instance can start.
            mutex.ReleaseMutex()
        Catch ex As Exception
            Call ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' エラーメッセージの表示
    ''' </summary>
    ''' <param name="ex"></param>
    Public Sub ErrorMessage(ByVal ex As Exception)
        MsgBox(GetErrorMessage(ex) & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString(), MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' エラーメッセージの取得
    ''' </summary>
    ''' <param name="ex"></param>
    Public Function GetErrorMessage(ByVal ex As Exception) As String
        Dim errMessage As String
        If TypeOf (ex) Is BelvoRo.VB.priroRoArrangementTool.AppException Then
            ' AppException supplies its own text through CreateMessage, followed by two line
            ' breaks; any other exception uses its Message.
            errMessage = DirectCast(ex, BelvoRo.VB.priroRoArrangementTool.AppException).CreateMessage() & Environment.NewLine & Environment.NewLine
        Else
            errMessage = ex.Message
        End If
        Return errMessage
    End Function

    ''' <summary>
    ''' 一時フォルダの生成
    ''' </summary>
    ''' <param name="aFolderName">一時フォルダ名</param>
    ''' <returns>一時フォルダ名</returns>
    Public Function CreateTempFolder(ByVal aFolderName As String) As String

        ' For an INI file at C:\App\app.ini and name X, this gives C:\App\temp\X.
        Dim vTempFolderName As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(gIni.ProcIniFileName) & "\temp\", aFolderName)

        If Not System.IO.Directory.Exists(vTempFolderName) Then
            ' CreateDirectory also creates a missing temp parent, and an existing folder is reused
            ' as is.
            System.IO.Directory.CreateDirectory(vTempFolderName)
        End If

        Return vTempFolderName
    End Function

    ''' <summary>
    ''' TreeDBの一時クローズ（サブウィンドウ表示時等）
    ''' </summary>
    Public Sub CloseTemporarilyTreeDB()
        Try
            gConfig.CloseTemporarily()
            gConfigInfo.CloseTemporarily()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' バージョンチェック
    ''' </summary>
    ''' <param name="aSource">チェック対象</param>
    ''' <param name="aDestination">ターゲット</param>
    ''' <returns>True:ターゲットが古くない False:ターゲットが古い</returns>
    Public Function CheckVersion(ByVal aSource As String, ByVal aDestination As String) As Boolean

        Dim vResult As Boolean = True

        Try
            ' Only the leading three numeric parts are read, and anything after them, such as a
            ' fourth part, is ignored.
            Dim vSrc As Match = Regex.Match(aSource, "^(\d+)\.(\d+)\.(\d+)")       ' 元データのバージョン
            Dim vDst As Match = Regex.Match(aDestination, "^(\d+)\.(\d+)\.(\d+)")   ' 更新後のバージョン
            ' If either string lacks that prefix, the result stays True.
            If vSrc.Success AndAlso vDst.Success Then
                Dim vSrcMajor As Integer = CInt(vSrc.Groups(1).Value)
                Dim vSrcMinor As Integer = CInt(vSrc.Groups(2).Value)
                Dim vSrcBulk As Integer = CInt(vSrc.Groups(3).Value)
                Dim vDstMajor As Integer = CInt(vDst.Groups(1).Value)
                Dim vDstMinor As Integer = CInt(vDst.Groups(2).Value)
                Dim vDstBulk As Integer = CInt(vDst.Groups(3).Value)

                ' Parts are compared from major down, so target 1.10.0 against source 1.9.5 gives
                ' True because minor 10 exceeds 9; equal versions also give True.
                If vDstMajor < vSrcMajor Then
                    vResult = False
                ElseIf vDstMajor = vSrcMajor Then
                    If vDstMinor < vSrcMinor Then
                        vResult = False
                    ElseIf vDstMinor = vSrcMinor Then
                        If vDstBulk < vSrcBulk Then
                            vResult = False
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            ' A part too large for Integer makes CInt throw, and that case counts as an older
            ' target.
            vResult = False

        End Try

        Return vResult
    End Function

End Module
