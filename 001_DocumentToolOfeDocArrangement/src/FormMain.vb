' Main window of a tool that turns an arrangement configuration into an HTML report, plus the
' command-line entry point that drives the same window without showing it. The input is either an
' .ini file or priroRoArrangement2.db with its schedule database. In the window, the text boxes
' and check box are restored from, and saved to, a settings file under the user's application
' data, and the report button runs WriteReportMain on a worker thread. RunCli builds a hidden
' form, fills the same controls, runs WriteReportMain on a worker while pumping messages, and
' judges success from the status label and the output file. WriteReportMain does its UI checks
' through Invoke and passes the loaded data to writeHtml or writeHtmlA2 through the form's fields.
Imports DocumentToolOfeDocArrangement.BelvoRo
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of this tool's own settings file. It is set only in FormMain_Load, and not when
    ''' mHeadless is already True there.
    ''' </summary>
    Dim mIniFilePath As String
    ''' <summary>
    ''' Holds the saved control values. LoadSetting fills it from the file before applying it to the
    ''' controls; SaveSetting fills it from the controls before writing it.
    ''' </summary>
    Dim mSetting As New BelvoRo.VB.DataClass

    ''' <summary>
    ''' Open databases for a .db input. WriteReportMain sets them and disconnects them when the
    ''' report is done; the schedule one is Nothing when its file is missing.
    ''' </summary>
    Private mA2Setting As VB.TreeDBClass
    Private mA2ScheduleSetting As VB.TreeDBClass

    Dim mA2SettingVersion As String = ""

    ''' <summary>
    ''' Sections of an .ini input, replaced with new instances on each .ini run before writeHtml
    ''' reads them.
    ''' </summary>
    Private mDataBasicSet As VB.DataClass
    Private mDataProcSet As VB.DataClass
    Private mDataProcPropertySet As VB.DataClass
    Private mDataDetailSet As VB.DataClass
    Private mDataFolderTree As VB.DataClass

    ' ヘッドレス（コマンドライン）実行用: True のときフォームは表示しない
    Private mHeadless As Boolean = False

    Private mComboTextMap As New Dictionary(Of String, String)
    Private mColorTextMap As New Dictionary(Of String, String)

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As Panel
    Friend WithEvents txtIniFilePath As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents txtOutputFilePath As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents txtTopFolderPath As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents btnWriteReport As Button
    Friend WithEvents chkFolder As CheckBox
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents lblStatus As ToolStripStatusLabel

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub txtIniFilePath_DragDrop(sender As Object, e As DragEventArgs)
        Try
            ' Only the first dropped file is taken. When the drop holds no file list, the lookup
            ' yields Nothing, the length check throws, and the exception is swallowed, leaving
            ' both boxes unchanged.
            Dim files() As String = e.Data.GetData(DataFormats.FileDrop, False)
            If files.Length >= 1 Then
                txtIniFilePath.Text = System.IO.Path.GetFullPath(files(0))
                ' Dropping a file also replaces the output path with the fixed report name beside
                ' it, e.g. D:\cfg\x.ini gives D:\cfg\priroRoArrangement仕様書.html, overwriting any
                ' output path typed before.
                txtOutputFilePath.Text = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(txtIniFilePath.Text), "priroRoArrangement仕様書.html")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtIniFilePath_DragEnter(sender As Object, e As DragEventArgs)
        ' Only file drops get the copy effect; with None, a drop of anything else never reaches
        ' DragDrop.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' ヘッドレスモードではUI設定や初期フィールド設定を行わない
        If mHeadless Then Return

        mIniFilePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                       "\BelvoRo\priroRoArrangementTool\DocumentToolOfeDocArrangement.txt"
        ' The folder is created up front so SaveSetting can write the file on close even on first
        ' start; the file is read only if it already exists.
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(mIniFilePath))
        If System.IO.File.Exists(mIniFilePath) Then
            LoadSetting()
        End If

    End Sub

    Private Sub FormMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SaveSetting()
    End Sub

    Private Sub LoadSetting()
        ' Any failure here is swallowed, and the controls keep whatever values they had when it
        ' occurred.
        Try

            Dim aSave As New VB.DataSaveLoadClass
            Dim aCtrlSaveLoadClass As New VB.CtrlSaveLoadClass(Me)

            ' The file's Setting section must be in mSetting before aCtrlSaveLoadClass.Load
            ' applies it to the controls registered below.
            aSave.Load(mSetting, mIniFilePath, "Setting")

            Dim aCtrlSaveLoad1 As VB.CtrlSaveLoadGroupClass
            ' SaveSetting registers the same five names in the same group; a control added to one
            ' list and not the other is saved but never restored, or restored but never saved.
            aCtrlSaveLoad1 = aCtrlSaveLoadClass.Group("DefaultGroup")
            aCtrlSaveLoad1.AddControlName("FormMain")
            aCtrlSaveLoad1.AddControlName("txtTopFolderPath")
            aCtrlSaveLoad1.AddControlName("txtOutputFilePath")
            aCtrlSaveLoad1.AddControlName("txtIniFilePath")
            aCtrlSaveLoad1.AddControlName("chkFolder")

            aCtrlSaveLoadClass.Load(mSetting, "", Nothing)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub SaveSetting()
        Try
            Dim aSave As New VB.DataSaveLoadClass
            Dim aCtrlSaveLoadClass As New VB.CtrlSaveLoadClass(Me)

            Dim aCtrlSaveLoad1 As VB.CtrlSaveLoadGroupClass
            aCtrlSaveLoad1 = aCtrlSaveLoadClass.Group("DefaultGroup")
            aCtrlSaveLoad1.AddControlName("FormMain")
            aCtrlSaveLoad1.AddControlName("txtTopFolderPath")
            aCtrlSaveLoad1.AddControlName("txtOutputFilePath")
            aCtrlSaveLoad1.AddControlName("txtIniFilePath")
            aCtrlSaveLoad1.AddControlName("chkFolder")
            ' The order is the reverse of LoadSetting: control values go into mSetting first, then
            ' mSetting is written to the Setting section. Failures are swallowed, so closing the
            ' form never raises from here.
            aCtrlSaveLoadClass.Save(mSetting, "", Nothing)

            aSave.Save(mSetting, mIniFilePath, "Setting")

        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnWriteReport_Click(sender As Object, e As EventArgs)
        ' The report runs on a worker thread so the window stays responsive; WriteReportMain uses
        ' Invoke for its UI checks. The button stays off until the run ends, so a second click
        ' cannot start another run on the same fields.
        btnWriteReport.Enabled = False
        Task.Run(Sub()
                     Try
                         WriteReportMain()
                     Finally
                         ' BeginInvoke posts the re-enable to the UI thread without waiting, and
                         ' the Finally runs it even if WriteReportMain throws.
                         Me.BeginInvoke(Sub() btnWriteReport.Enabled = True)
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Exit codes: 0 when this run wrote the report and the file is non-empty, 1 when writing
    ''' fails, 2 for a usage error or a missing input file.
    ''' </summary>
    Public Shared Function RunCli(args As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Integer
        Dim aForm As FormMain = Nothing
        Dim aDone As Boolean
        Dim aResult As Integer
        Dim aNoFolder As Boolean = False
        Dim aArgList As New List(Of String)
        Dim aInputPath As String
        Dim aOutputPath As String
        Dim aOutputDir As String
        Dim aSucceeded As Boolean

        ' /nofolder may appear anywhere and in any letter case; the other arguments keep their
        ' order as positional ones. E.g. {"a.db", "/NoFolder", "out.html"} gives input a.db,
        ' output out.html and the flag set. Positional arguments past the second are ignored.
        For Each aArg As String In args
            If String.Equals(aArg, "/nofolder", StringComparison.OrdinalIgnoreCase) Then
                aNoFolder = True
            Else
                aArgList.Add(aArg)
            End If
        Next

        If aArgList.Count < 1 Then
            Console.Error.WriteLine("使い方: DocumentToolOfeDocArrangement.exe <入力(.db|.ini)> [出力(.html)] [/nofolder]")
            aResult = 2
        Else
            aInputPath = aArgList(0)
            If Not System.IO.File.Exists(aInputPath) Then
                Console.Error.WriteLine(aInputPath & " が見つかりません。")
                aResult = 2
            Else
                If aArgList.Count >= 2 Then
                    aOutputPath = aArgList(1)
                Else
                    ' With no output argument the report goes beside the input, e.g.
                    ' C:\data\priroRoArrangement2.db gives C:\data\priroRoArrangement仕様書.html.
                    aOutputPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(aInputPath)), "priroRoArrangement仕様書.html")
                End If
                ' WriteReportMain checks the output's folder, which a bare file name lacks.
                aOutputPath = System.IO.Path.GetFullPath(aOutputPath)
                aOutputDir = System.IO.Path.GetDirectoryName(aOutputPath)
                ' For a root path GetDirectoryName returns Nothing, which VB compares equal to an
                ' empty string, so no folder is created then.
                If aOutputDir <> "" AndAlso Not System.IO.Directory.Exists(aOutputDir) Then
                    System.IO.Directory.CreateDirectory(aOutputDir)
                End If

                VB.MessageBoxEx.Suppress = True
                ' This turns off, for the whole process, the WinForms check that raises when a
                ' control is touched from a thread other than the one that created it.
                Control.CheckForIllegalCrossThreadCalls = False

                aForm = New FormMain()
                aForm.mHeadless = True
                ' Reading Handle creates the window handle without showing the form; Invoke and
                ' BeginInvoke from the worker need it to marshal calls onto this thread.
                Dim aHandle As IntPtr = aForm.Handle
                aForm.txtIniFilePath.Text = aInputPath
                aForm.txtOutputFilePath.Text = aOutputPath
                ' The /nofolder flag reaches the report code only through this check box.
                aForm.chkFolder.Checked = aNoFolder

                aDone = False
                Task.Run(Sub()
                             Try
                                 aForm.WriteReportMain()
                             Finally
                                 aDone = True
                             End Try
                         End Sub)
                Console.Out.WriteLine("出力中: " & aOutputPath)

                ' This thread owns the form, so it must keep pumping messages; a blocking wait
                ' would leave the worker's Me.Invoke calls waiting forever. aDone is set in a
                ' Finally, so the loop ends even when WriteReportMain throws.
                While Not aDone
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(20)
                End While

                ' WriteReportMain reports errors through message boxes, not return values, so success
                ' is judged by the status line, which says so only once this run wrote the report
                ' (a report left by an earlier run does not count), and by the output file.
                aSucceeded = aForm.lblStatus.Text = aOutputPath & "に出力しました。" AndAlso System.IO.File.Exists(aOutputPath) AndAlso New System.IO.FileInfo(aOutputPath).Length > 0L

                ' Dispose failures are ignored so the exit code still reflects the report result.
                Try
                    aForm.Dispose()
                Catch ex As Exception
                End Try

                If aSucceeded Then
                    Console.Out.WriteLine("完了: " & aOutputPath & " (" & New System.IO.FileInfo(aOutputPath).Length.ToString("#,0") & " bytes)")
                    aResult = 0
                Else
                    ' When MessageBoxEx.LastMessage is set, its text is echoed to standard error
                    ' ahead of the general failure line.
                    If VB.MessageBoxEx.LastMessage IsNot Nothing Then
                        Console.Error.WriteLine("エラー: " & VB.MessageBoxEx.LastMessage)
                    End If
                    Console.Error.WriteLine("出力に失敗しました。")
                    aResult = 1
                End If
            End If
        End If

        Return aResult
    End Function

    Private Sub WriteReportMain()
        ' The input path is read once, before the checks, and used for the whole run.
        Dim aInputPath As String = txtIniFilePath.Text
        Try
            Dim aCheckOk As Boolean = False
            ' The checks run on the UI thread. A Return inside the lambda only leaves the lambda,
            ' so aCheckOk carries the result out and the test after Invoke stops the run. The
            ' folder is tested before the file name, so C:\out\ with an existing folder fails on
            ' the empty file name.
            Me.Invoke(Sub()
                          If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(txtOutputFilePath.Text)) Then
                              VB.MessageBoxEx.Show(Me, "出力ファイルのフォルダが存在しません。", "DocumentToolOfeDocArrangement", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                              lblStatus.Text = ""
                              Return
                          End If
                          If System.IO.Path.GetFileName(txtOutputFilePath.Text) = "" Then
                              VB.MessageBoxEx.Show(Me, "出力ファイルが指定されていません。", "DocumentToolOfeDocArrangement", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                              lblStatus.Text = ""
                              Return
                          End If
                          lblStatus.Text = "出力中..."
                          aCheckOk = True
                      End Sub)
            If Not aCheckOk Then Return

            ' Input is chosen by extension ".ini" or by the exact file name priroRoArrangement2.db,
            ' both case-insensitive; any other file writes nothing.
            If System.IO.Path.GetExtension(aInputPath).ToLower() = ".ini" Then
                ' Each .ini run starts from new DataClass objects, so no values from an earlier
                ' run remain; the four sections are loaded before writeHtml reads these fields.
                Dim aSave As New VB.DataSaveLoadClass
                mDataBasicSet = New VB.DataClass
                mDataProcSet = New VB.DataClass
                mDataProcPropertySet = New VB.DataClass
                mDataDetailSet = New VB.DataClass
                mDataFolderTree = New VB.DataClass
                aSave.Load(mDataBasicSet, aInputPath, "BasicSet")
                aSave.Load(mDataProcSet, aInputPath, "ProcSet")
                aSave.Load(mDataProcPropertySet, aInputPath, "ProcPropertySet")
                aSave.Load(mDataDetailSet, aInputPath, "DetailSet")
                writeHtml()
            ElseIf System.IO.Path.GetFileName(aInputPath).ToLower() = "priroroarrangement2.db" Then
                ' A missing database likewise ends the run silently, with the status still 出力中....
                If Not System.IO.File.Exists(aInputPath) Then
                    Return
                End If
                Dim aFolder As String = System.IO.Path.GetDirectoryName(aInputPath)
                ' A missing schedule database only warns; the run goes on, and writeHtmlA2 runs
                ' with mA2ScheduleSetting set to Nothing.
                If Not System.IO.File.Exists(System.IO.Path.Combine(aFolder, "priroRoArrangement2Schedule.db")) Then
                    Me.Invoke(Sub()
                                  VB.MessageBoxEx.Show(Me, "priroRoArrangement2Schedule.dbが見つかりません。" & Environment.NewLine & "priroRoArrangement2.dbと同じフォルダに配置してください。" & Environment.NewLine & "配置せず出力した場合はスケジュール設定が出力されません。", "DocumentToolOfeDocArrangement", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                              End Sub)
                    mA2ScheduleSetting = Nothing
                Else
                    mA2ScheduleSetting = New VB.TreeDBClass(System.IO.Path.Combine(aFolder, "priroRoArrangement2Schedule.db"), 10000)
                End If
                Try
                    mA2Setting = New VB.TreeDBClass(aInputPath, 10000)
                    writeHtmlA2()
                Finally
                    ' Only the connections that were actually opened are disconnected, also when
                    ' opening the settings database fails.
                    If mA2ScheduleSetting IsNot Nothing Then
                        mA2ScheduleSetting.Disconnect()
                    End If
                    If mA2Setting IsNot Nothing Then mA2Setting.Disconnect()
                End Try
            End If
        Catch ex As Exception
            ' Every exception from loading or writing ends here. The message is shown and the
            ' status cleared, so the status never matches the success text that RunCli tests for.
            Me.Invoke(Sub()
                          VB.MessageBoxEx.Show(Me, "設定HTML出力でエラーが発生しました。" + ex.Message, "DocumentToolOfeDocArrangement", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                          lblStatus.Text = ""
                      End Sub)
        End Try
    End Sub

End Class
