Imports System.Collections.ObjectModel
Imports DocumentToolOfeDocArrangement
Imports DocumentToolOfeDocArrangement.BelvoRo.VB

''' <summary>
''' Program 001's jobs, run through FormMain as the program joins it.
''' </summary>
Public Class DocumentToolTests

    ''' <summary>
    ''' Runs the command line in-process through FormMain.RunCli and returns its exit code. The
    ''' tests below expect 0 when the report is written, 1 when it is not, and 2 when the input is
    ''' absent or does not exist.
    ''' </summary>
    Private Shared Function Cli(ParamArray args() As String) As Integer
        Return FormMain.RunCli(New ReadOnlyCollection(Of String)(args))
    End Function

    ''' <summary>
    ''' The write button reports its outcome in the lblStatus item of StatusStrip1, so the tests
    ''' read its text from there.
    ''' </summary>
    Private Shared Function Status(form As Form) As String
        Return CType(FindControl(form, "StatusStrip1"), StatusStrip).Items("lblStatus").Text
    End Function

    <Fact>
    Public Sub WriteButtonWritesTheReportAndSaysSo()
        ' The form is shown so that clicking the button goes through its handler as in the running
        ' program.
        Dim vFolder As String = ExampleCopy()
        Dim vOutput As String = Path.Combine(vFolder, "report.html")
        Using vForm As New FormMain
            vForm.Show()
            FindControl(vForm, "txtIniFilePath").Text = Path.Combine(vFolder, "priroRoArrangement2.db")
            FindControl(vForm, "txtOutputFilePath").Text = vOutput
            ' With chkFolder checked, no top folder is needed. The last test unchecks it, and a
            ' missing top folder is then reported.
            CType(FindControl(vForm, "chkFolder"), CheckBox).Checked = True
            CType(FindControl(vForm, "btnWriteReport"), Button).PerformClick()
            ' The status ends with "に出力しました。" only after the write, so the message loop is pumped
            ' until then. The exact match that follows checks that the message names the output
            ' path.
            PumpUntil(Function() Status(vForm).EndsWith("に出力しました。"))
            Assert.Equal(vOutput & "に出力しました。", Status(vForm))
        End Using
        Assert.Contains("請求書仕分け", File.ReadAllText(vOutput))
    End Sub

    <Fact>
    Public Sub DroppedFileFillsInputAndOutputBoxes()
        Dim vFolder As String = ExampleCopy()
        Using vForm As New FormMain
            vForm.Show()
            Dim vBox As TextBox = CType(FindControl(vForm, "txtIniFilePath"), TextBox)
            Assert.True(vBox.AllowDrop)
            ' A FileDrop DataObject holding one file path stands in for a real drag.
            Dim vData As New DataObject(DataFormats.FileDrop, New String() {Path.Combine(vFolder, "priroRoArrangement.ini")})
            Dim vDrop As New DragEventArgs(vData, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            ' Control.OnDragDrop is protected, so reflection calls it on the text box to run its
            ' DragDrop handler.
            GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(vBox, {vDrop})
            Assert.Equal(Path.Combine(vFolder, "priroRoArrangement.ini"), vBox.Text)
            ' For this .ini file the output box gets priroRoArrangement仕様書.html in the same
            ' folder. The command-line test expects the same name for priroRoArrangement2.db.
            Assert.Equal(Path.Combine(vFolder, "priroRoArrangement仕様書.html"), FindControl(vForm, "txtOutputFilePath").Text)
        End Using
    End Sub

    <Fact>
    Public Sub WindowSettingsComeBackOnTheNextStart()
        ' This form is not wrapped in Using because Close has to run first; closing the form
        ' writes the settings file checked below.
        Dim vForm As New FormMain
        vForm.Show()
        FindControl(vForm, "txtIniFilePath").Text = "in.db"
        FindControl(vForm, "txtOutputFilePath").Text = "out.html"
        FindControl(vForm, "txtTopFolderPath").Text = "top"
        CType(FindControl(vForm, "chkFolder"), CheckBox).Checked = True
        vForm.Close()
        ' The settings file sits under the user's ApplicationData folder, in
        ' BelvoRo\priroRoArrangementTool, and begins with a [Setting] section.
        Dim vSaved As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BelvoRo", "priroRoArrangementTool", "DocumentToolOfeDocArrangement.txt")
        Assert.StartsWith("[Setting]", File.ReadAllText(vSaved))
        ' A fresh form reads that file back, so all four values set on the first form must
        ' reappear.
        Using vNext As New FormMain
            vNext.Show()
            Assert.Equal("in.db", FindControl(vNext, "txtIniFilePath").Text)
            Assert.Equal("out.html", FindControl(vNext, "txtOutputFilePath").Text)
            Assert.Equal("top", FindControl(vNext, "txtTopFolderPath").Text)
            Assert.True(CType(FindControl(vNext, "chkFolder"), CheckBox).Checked)
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineProgramWritesTheReport()
        Dim vFolder As String = ExampleCopy()
        Dim vExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DocumentToolOfeDocArrangement.exe")
        ' Runs the built exe as its own process through mono, so mono must be on the PATH. Both
        ' paths are quoted. No output path is given, so the default name next to the input is
        ' checked.
        Dim vStart As New ProcessStartInfo("mono", """" & vExe & """ """ & Path.Combine(vFolder, "priroRoArrangement2.db") & """ /nofolder") With {.UseShellExecute = False}
        Using vProcess As Process = Process.Start(vStart)
            vProcess.WaitForExit()
            Assert.Equal(0, vProcess.ExitCode)
        End Using
        Assert.Contains("請求書仕分け", File.ReadAllText(Path.Combine(vFolder, "priroRoArrangement仕様書.html")))
    End Sub

    <Fact>
    Public Sub CommandLineExitCodes()
        Dim vFolder As String = ExampleCopy()
        ' A switch alone leaves no input path, which gives exit code 2.
        Assert.Equal(2, Cli("/nofolder"))
        Assert.Equal(2, Cli(Path.Combine(vFolder, "missing.db")))
        ' Neither an .ini nor a priroRoArrangement2.db: nothing is written, and a report left by
        ' an earlier run does not count.
        File.WriteAllText(Path.Combine(vFolder, "notes.txt"), "x")
        File.WriteAllText(Path.Combine(vFolder, "notes.html"), "earlier report")
        Assert.Equal(1, Cli(Path.Combine(vFolder, "notes.txt"), Path.Combine(vFolder, "notes.html"), "/nofolder"))
        ' An output path that is a folder cannot be written; the error is kept, not shown.
        Directory.CreateDirectory(Path.Combine(vFolder, "taken.html"))
        ' The second argument is the output path; here it names the folder just created.
        Assert.Equal(1, Cli(Path.Combine(vFolder, "priroRoArrangement2.db"), Path.Combine(vFolder, "taken.html"), "/NOFOLDER"))
        Assert.StartsWith("設定HTML出力でエラーが発生しました。", MessageBoxEx.LastMessage)
    End Sub

    <Fact>
    Public Sub DbReportHoldsSettingsStepsAndComboTexts()
        Dim vFolder As String = ExampleCopy()
        ' Writes Checked=True for chkCommonStopAfterProcessing into the schedule db; the report
        ' then shows 処理後に停止 as True. Each db is disconnected before Cli reads it.
        Dim vSchedule As New TreeDBClass(Path.Combine(vFolder, "priroRoArrangement2Schedule.db"), 1000)
        vSchedule.ThreadOfPath("\Home\HomeType\").CreateThread("chkCommonStopAfterProcessing").AddData("True", "Checked")
        vSchedule.Disconnect()
        ' A process search with only its module condition still searches by condition.
        Dim vDb As New TreeDBClass(Path.Combine(vFolder, "priroRoArrangement2.db"), 1000)
        ' A step is a thread with ThreadType=Node, Text and Tag. Its settings sit in a child
        ' thread named after the Tag.
        Dim vStep As TreeDBClass = vDb.ThreadOfPath("\Home\BatchList\Batch1\").CreateThread("Proc9")
        vStep.AddData("Node", "ThreadType")
        vStep.AddData("プロセス検索", "Text")
        vStep.AddData("SearchProcessType", "Tag")
        With vStep.CreateThread("SearchProcessType")
            .CreateThread("txtProsessModuleCondition").AddData("notepad.exe", "Text")
            .CreateThread("txtProsessTitleCondition").AddData("", "Text")
        End With
        vDb.Disconnect()
        Dim vOutput As String = Path.Combine(vFolder, "a2.html")
        Assert.Equal(0, Cli(Path.Combine(vFolder, "priroRoArrangement2.db"), vOutput, "/nofolder"))
        Dim vHtml As String = File.ReadAllText(vOutput)
        ' These texts come from the example folder's databases. The last one checks that a
        ' multi-line value keeps its CRLF in the HTML.
        For Each vText As String In {"2.6.0", "1000行", "追加書き込み (月単位)", "請求書監視", "09:00", "C:\Inbox", "社内メール", "STARTTLS",
                                      "伝票番号", "台帳DB", "CREATE TABLE 伝票", "受信した請求書を仕分けます。", "経理部", "更新日時", "降順",
                                      "C:\Tools\sorter.exe", "SORT_MODE", "仕分け後に担当者へ連絡する", "月次集計", "締め日", "株式会社サンプル", "営業部" & vbCrLf & "山田太郎"}
            Assert.Contains(vText, vHtml)
        Next
        Assert.Contains("<th>全ユーザーにコピー</th><td>False</td>", vHtml)
        Assert.Contains("<th>処理後に停止</th><td>True</td>", vHtml)
        Assert.Contains("<th>対象</th><td>以下の条件で</td>", vHtml)
    End Sub

    <Fact>
    Public Sub DbReportIsWrittenWithoutTheScheduleDb()
        ' Without the schedule db the run still succeeds with exit code 0. The problem is only
        ' recorded in LastMessage, and texts from the schedule data, such as 請求書監視, are left out.
        Dim vFolder As String = ExampleCopy(withSchedule:=False)
        Dim vOutput As String = Path.Combine(vFolder, "a2.html")
        Assert.Equal(0, Cli(Path.Combine(vFolder, "priroRoArrangement2.db"), vOutput, "/nofolder"))
        Assert.StartsWith("priroRoArrangement2Schedule.dbが見つかりません。", MessageBoxEx.LastMessage)
        Assert.DoesNotContain("請求書監視", File.ReadAllText(vOutput))
        Assert.Contains("請求書仕分け", File.ReadAllText(vOutput))
    End Sub

    ''' <summary>
    ''' Stored text first, then another combo's text for the same name and value, then a colour
    ''' as hex, then the raw value.
    ''' </summary>
    <Fact>
    Public Sub ComboTextsFallBackInOrder()
        Dim vFolder As String = ExampleCopy()
        Dim vDb As New TreeDBClass(Path.Combine(vFolder, "priroRoArrangement2.db"), 1000)
        Dim vStep As TreeDBClass = vDb.ThreadOfPath("\Home\BatchList\Batch1\").CreateThread("Proc9")
        vStep.AddData("Node", "ThreadType")
        vStep.AddData("バインダを開く", "Text")
        vStep.AddData("OpenXdwType", "Tag")
        With vStep.CreateThread("OpenXdwType")
            .CreateThread("txtOpenXdwInputFile").AddData("C:\in.xdw", "Text")
            .CreateThread("cboOpenXdwOpenMode").AddData("ReadOnly", "SelectedValue")
            .CreateThread("chkOpenXdwExtract").AddData("False", "Checked")
            .CreateThread("cboOpenXdwOpenBinderSize").AddData("B5JIS", "SelectedValue")
            .CreateThread("cboOpenXdwOpenBinderColor").AddData("255", "SelectedValue")
        End With
        ' A cboLoopFileGroup thread elsewhere in the db holds the Text for the value None. This is
        ' the "another combo" source used for the LoopFileGroup row.
        With vDb.CreateThread("Lookup").CreateThread("cboLoopFileGroup")
            .AddData("None", "SelectedValue")
            .AddData("グループなし", "Text")
        End With
        vDb.Disconnect()
        Dim vOutput As String = Path.Combine(vFolder, "a2.html")
        Assert.Equal(0, Cli(Path.Combine(vFolder, "priroRoArrangement2.db"), vOutput, "/nofolder"))
        Dim vHtml As String = File.ReadAllText(vOutput)
        Assert.Contains("<th>cboLoopTarget</th><td>ファイル</td>", vHtml)
        Assert.Contains("<th>LoopFileGroup</th><td>グループなし</td>", vHtml)
        ' No text exists for the stored value 255, so it is written as the colour #0000FF.
        Assert.Contains("<th>cboOpenXdwOpenBinderColor</th><td>#0000FF</td>", vHtml)
        ' B5JIS has no text and is not a colour, so the raw value is written.
        Assert.Contains("<th>cboOpenXdwOpenBinderSize</th><td>B5JIS</td>", vHtml)
        ' ReadOnly has no Text stored in this step, yet it comes out as 読み込み専用.
        Assert.Contains("<th>cboOpenXdwOpenMode</th><td>読み込み専用</td>", vHtml)
    End Sub

    <Fact>
    Public Sub IniReportHoldsSettingsProcsAndGlobalData()
        Dim vFolder As String = ExampleCopy()
        Dim vOutput As String = Path.Combine(vFolder, "ini.html")
        Assert.Equal(0, Cli(Path.Combine(vFolder, "priroRoArrangement.ini"), vOutput, "/nofolder"))
        Dim vHtml As String = File.ReadAllText(vOutput)
        ' The heading is "name (SettingN)", followed by a LF and the monitoring line, する or しない.
        Assert.Contains("<h3>請求書仕分け (Setting1)</h3>" & vbLf & "<p>監視: する</p>", vHtml)
        Assert.Contains("<h3>夜間バックアップ (Setting2)</h3>" & vbLf & "<p>監視: しない</p>", vHtml)
        ' Procs are written in their stored order.
        Assert.True(vHtml.IndexOf("Move1 (MOVE)") < vHtml.IndexOf("Ocr1 (OCR)"))
        Assert.Contains("<th>FolderTo</th><td>C:\Invoice</td>", vHtml)
        ' The global data keeps its CRLF inside the table cell, while the template's own lines end
        ' in LF.
        Assert.Contains("<td>署名</td><td>営業部" & vbCrLf & "山田太郎</td>", vHtml)
    End Sub

    <Fact>
    Public Sub FolderTreeListsTheSettingsFilesUnderTheTopFolder()
        Dim vFolder As String = ExampleCopy()
        Directory.CreateDirectory(Path.Combine(vFolder, "部署A"))
        ' The copied db makes 部署A a folder that holds a settings file.
        File.Copy(Path.Combine(vFolder, "priroRoArrangement2.db"), Path.Combine(vFolder, "部署A", "priroRoArrangement2.db"))
        ' The command line has no top folder: the input's own folder is the top.
        Dim vOutput As String = Path.Combine(vFolder, "tree.html")
        ' Without /nofolder the folder tree is written. Each folder is an li with its settings
        ' files in brackets and a nested ul, which is empty for a folder with no subfolders.
        Assert.Equal(0, Cli(Path.Combine(vFolder, "priroRoArrangement.ini"), vOutput))
        Dim vHtml As String = File.ReadAllText(vOutput)
        Assert.Contains("<li>部署A [priroRoArrangement2.db]<ul></ul></li>", vHtml)
        ' The top folder's line lists both files, the .ini before the .db.
        Assert.Contains(" [priroRoArrangement.ini] [priroRoArrangement2.db]<ul>", vHtml)
        ' A top folder that does not exist is reported and nothing is written.
        MessageBoxEx.Suppress = True
        Using vForm As New FormMain
            vForm.Show()
            FindControl(vForm, "txtIniFilePath").Text = Path.Combine(vFolder, "priroRoArrangement.ini")
            FindControl(vForm, "txtOutputFilePath").Text = Path.Combine(vFolder, "none.html")
            FindControl(vForm, "txtTopFolderPath").Text = Path.Combine(vFolder, "gone")
            ' Unchecked, the form uses the top folder path, which here does not exist.
            CType(FindControl(vForm, "chkFolder"), CheckBox).Checked = False
            MessageBoxEx.LastMessage = Nothing
            CType(FindControl(vForm, "btnWriteReport"), Button).PerformClick()
            PumpUntil(Function() MessageBoxEx.LastMessage IsNot Nothing)
        End Using
        Assert.StartsWith("トップフォルダが存在しません。", MessageBoxEx.LastMessage)
        Assert.False(File.Exists(Path.Combine(vFolder, "none.html")))
    End Sub
End Class
