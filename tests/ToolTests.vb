Imports priroRoArrangementTool
Imports priroRoArrangementTool.BelvoRo.VB

''' <summary>
''' Program 002's window jobs, through FormMain and FormConfig as ModuleMain joins them.
''' </summary>
Public Class ToolTests

    <Fact>
    Public Sub StartOpensItsDatabasesAndAsksForTheSettingsFolder()
        Using vForm As FormMain = StartTool()
            vForm.Show()
            ' The prompt about the unset settings folder is waited for with PumpUntil instead of
            ' being checked right after Show.
            PumpUntil(Function() MessageBoxEx.LastMessage IsNot Nothing)
            ' Startup creates both tool databases in the tool's data folder.
            Assert.True(File.Exists(Path.Combine(ToolDataFolder(), "priroRoArrangementTool.db")))
            Assert.True(File.Exists(Path.Combine(ToolDataFolder(), "priroRoArrangementToolInfo.db")))
            Assert.Equal("設定ファイル管理フォルダが未入力です。ツールの設定から設定してください。", MessageBoxEx.LastMessage)
            Assert.Equal({"種類", "日付", "時刻", "内容"}, vForm.livLogList.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
            ' The log list's image keys match the message kinds that MessageOut uses.
            Assert.True({"Err", "Info", "Warning"}.All(Function(k) vForm.ImageList1.Images.ContainsKey(k)))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsDialogSavesOnOkAndDiscardsAnyOtherClose()
        ' Several settings folders are held in one text, one folder per line.
        Dim vFolders As String = NewFolder() & vbCrLf & NewFolder()
        Dim vBackup As String = Path.Combine(NewFolder(), "BackupIni")
        Using vForm As FormMain = StartTool()
            vForm.Show()
            Dim vConfig As New FormConfig
            vConfig.Show()
            Assert.EndsWith("BackupIni", vConfig.txtBackupFolder.Text)
            Assert.EndsWith("BackupDb", vConfig.txtBackupFolderV2.Text)
            vConfig.txtIniFileFolder.Text = vFolders
            vConfig.txtBackupFolder.Text = vBackup
            ' OK saves the settings into gConfig and creates the backup folder if it does not
            ' exist.
            vConfig.ButtonOK.PerformClick()
            Assert.True(vConfig.IsDisposed OrElse Not vConfig.Visible)
            Assert.True(Directory.Exists(vBackup))
            Assert.Equal(vFolders, ModuleMain.gConfig.Thread("Setting").Thread("txtIniFileFolder").DataValue("Text"))
            ' The dialog's own layout is kept in gConfigInfo under ConfigForm.
            Assert.True(ModuleMain.gConfigInfo.ExistsOfPath("\ConfigForm\FormConfig\"))

            Dim vAgain As New FormConfig
            vAgain.Show()
            Assert.Equal(vFolders, vAgain.txtIniFileFolder.Text)
            Assert.Equal(vBackup, vAgain.txtBackupFolder.Text)
            vAgain.txtIniFileFolder.Text = "discarded"
            ' Closing without OK leaves gConfig unchanged.
            vAgain.Close()
            Assert.Equal(vFolders, ModuleMain.gConfig.Thread("Setting").Thread("txtIniFileFolder").DataValue("Text"))
        End Using
    End Sub

    <Fact>
    Public Sub LayoutIsSavedOnExitAndRestoredOnTheNextStart()
        Dim vForm As FormMain = StartTool()
        vForm.Show()
        vForm.Bounds = New Drawing.Rectangle(10, 20, 900, 640)
        vForm.SplitContainer1.SplitterDistance = 450
        vForm.livLogList.Columns("Message").Width = 250
        ' Exiting stores the window layout and the folder tree's expansion in gConfigInfo, and the
        ' next FormMain applies them when it is shown.
        vForm.menuExit.PerformClick()
        Assert.True(vForm.IsDisposed OrElse Not vForm.Visible)
        Assert.True(ModuleMain.gConfigInfo.Exists("tvIniFileList_Expanded"))

        Using vNext As New FormMain
            vNext.Show()
            ' Only the size is compared, not the position.
            Assert.Equal(New Drawing.Size(900, 640), vNext.Size)
            Assert.Equal(450, vNext.SplitContainer1.SplitterDistance)
            Assert.Equal(250, vNext.livLogList.Columns("Message").Width)
        End Using
    End Sub

    <Fact>
    Public Sub MessagesGoToTheLogListTheStatusBarAndDialogs()
        Using vForm As FormMain = StartTool()
            vForm.Show()
            Dim vMsg As MessageControlClass = Messages(vForm)
            ' The second argument picks where a message goes. Log kinds are added to the top of
            ' the log list, so the newest comes first.
            vMsg.MessageOut("first", "正常", "")
            vMsg.MessageOut("second", "エラー", "")
            vMsg.MessageOut("third", "警告", "")
            Dim vTop As ListViewItem = vForm.livLogList.Items(0)
            ' Each row holds the kind text, the date as yyyy/MM/dd and the message in sub item 3.
            Assert.Equal({"警告", Today.ToString("yyyy/MM/dd"), "third"}, {vTop.Text, vTop.SubItems(1).Text, vTop.SubItems(3).Text})
            Assert.Equal("Warning", vTop.ImageKey)
            Assert.Equal({"エラー", "正常"}, {vForm.livLogList.Items(1).Text, vForm.livLogList.Items(2).Text})
            ' "SBar" sends the message to the status label.
            vMsg.MessageOut("status", "SBar", "")
            Assert.Equal("status", vForm.StatusLabel1.Text)
            ' "MsgBoxErr" shows the message in a dialog.
            vMsg.MessageOut("dialog", "MsgBoxErr", "")
            Assert.Equal("dialog", MessageBoxEx.LastMessage)
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxShowsNameVersionAndBannerAndCloses()
        Dim vAbout As New FormAboutBox
        vAbout.Show()
        Assert.Equal("priroRoArrangementTool", vAbout.LabelProductName.Text)
        Assert.Contains("1.0.0", vAbout.LabelVersion.Text)
        Assert.NotNull(vAbout.LogoPictureBox.Image)
        ' The OK button closes and disposes the box.
        vAbout.OKButton.PerformClick()
        Assert.True(vAbout.IsDisposed)
    End Sub
End Class
