' Edits the tool's folder settings: a multi-line list of settings-file folders and two backup
' folders, kept in the shared gConfig tree under the "Setting" group. On load, default backup
' paths are filled in, a transaction is opened on gConfig, and the stored values are loaded into
' the three boxes, while the form's own layout is read separately from gConfigInfo under
' "ConfigForm". OK creates any nonblank backup folders, saves the boxes, commits and closes. Every
' close saves the layout, calls Rollback and clears gFormConfig.
Imports priroRoArrangementTool.BelvoRo.VB
Imports System.IO

Public Class FormConfig
    Inherits Form
    Private WithEvents mMsg As MessageControlClass        'MessageControl のインスタンス
    Private mCtrl As CtrlSaveLoadForTreeDBClass           'コントロールの情報を保存/復元するオブジェクト
    Private mSetting As TreeDBClass                       'ConfigInfo データの TreeDB インスタンス
    Public Sub New()
        mCtrl = New CtrlSaveLoadForTreeDBClass(Me)
        InitializeComponent()
    End Sub

    Private Sub FormConfig_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            mMsg = New MessageControlClass
            With mMsg
                .Form = Me
                ' Registers an OK-only error box, titled with the tool name and owned by this
                ' form, under the key "Err".
                .RegisterObject("Err", "MsgBoxErr", New MsgboxMessage("priroRoArrangementTool", MessageBoxButtons.OK, MessageBoxIcon.Error, Me))
            End With

            ' Fills both backup boxes with defaults beside each per-user settings file, which the
            ' saved folders then replace. For example, if the file is X\priroRoArrangement.ini, the
            ' first box gets X\BackupIni.
            InitializeBackupFolder()
            mSetting = gConfig
            ' The transaction opened here is ended by Commit in the OK handler or by Rollback when
            ' the form closes.
            mSetting.BeginTransaction()
            With mCtrl
                .Group("Setting").AddControlName(NameOf(txtIniFileFolder))
                .Group("Setting").AddControlName(NameOf(txtBackupFolder))
                .Group("Setting").AddControlName(NameOf(txtBackupFolderV2))

                .Load(mSetting, "Setting", Controls)
            End With

            LoadFormSetting()

        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub InitializeBackupFolder()
        Dim vInfo = New IniFilePathClass With {
            .CompanyName = "BelvoRo",
            .ApplicationName = "priroRoArrangement",
            .IniFileName = "priroRoArrangement.ini"
        }
        ' The default is the per-user ini file's folder plus "\BackupIni", so the backup sits
        ' beside the settings file.
        txtBackupFolder.Text = Path.GetDirectoryName(vInfo.GetUserAppDataIniFilePath()) & "\BackupIni"

        ' The same path object is reused, so all three properties are set again before asking for
        ' the second path; the company name is reassigned unchanged.
        vInfo.CompanyName = "BelvoRo"
        vInfo.ApplicationName = "priroRoArrangement2"
        vInfo.IniFileName = "priroRoArrangement2.db"
        txtBackupFolderV2.Text = Path.GetDirectoryName(vInfo.GetUserAppDataIniFilePath()) & "\BackupDb"
    End Sub

    Private Sub FormConfig_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            SaveFormSetting()       'Form の状態を保存
            mSetting.Rollback()     '内部レコードを Cancel する
            ' A close by any route other than OK, such as the title bar, reports Cancel to the
            ' caller.
            If DialogResult <> DialogResult.OK Then DialogResult = DialogResult.Cancel
            gFormConfig = Nothing
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Try
            Try
                ' A blank or whitespace-only box skips creation. On failure, the message names the
                ' cause, focus returns to the box, and the handler exits before anything is saved,
                ' so the form stays open.
                If Trim(txtBackupFolder.Text) <> "" Then Directory.CreateDirectory(txtBackupFolder.Text)
            Catch ex As Exception
                MsgBox("バックアップフォルダの作成に失敗しました。" & Environment.NewLine & Environment.NewLine & GetErrorMessage(ex), MsgBoxStyle.Exclamation)
                txtBackupFolder.Focus()
                Exit Sub
            End Try

            Try
                If Trim(txtBackupFolderV2.Text) <> "" Then Directory.CreateDirectory(txtBackupFolderV2.Text)
            Catch ex As Exception
                MsgBox("バックアップフォルダの作成に失敗しました。" & Environment.NewLine & Environment.NewLine & GetErrorMessage(ex), MsgBoxStyle.Exclamation)
                txtBackupFolderV2.Focus()
                Exit Sub
            End Try

            With mCtrl
                With .Group("Setting")
                    .AddControlName(NameOf(txtIniFileFolder))
                    .AddControlName(NameOf(txtBackupFolder))
                    .AddControlName(NameOf(txtBackupFolderV2))
                End With
                ' Saving happens only after both folder checks have passed, so a failed folder
                ' leaves the stored settings untouched.
                .Save(mSetting, "Setting", Controls)
            End With

            mSetting.Commit()
            DialogResult = DialogResult.OK

            Me.Close()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub LoadFormSetting()
        Dim vCtrl As New CtrlSaveLoadForTreeDBClass(Me)

        ' The form's name is set explicitly so its layout is stored under a fixed key; the form
        ' itself is the registered control.
        Name = NameOf(FormConfig)
        vCtrl.Group("ConfigForm").AddControlName(Name)
        vCtrl.Load(gConfigInfo, "ConfigForm", Controls)
    End Sub

    Private Sub SaveFormSetting()
        Dim vCtrl As New CtrlSaveLoadForTreeDBClass(Me)
        ' This relies on the name set in LoadFormSetting, so the layout is saved under the same
        ' key it was read from.
        vCtrl.Group("ConfigForm").AddControlName(Name)
        vCtrl.Save(gConfigInfo, "ConfigForm", Controls)
    End Sub

    Private Sub btnIniFileFolderRefFolderTo_Click(sender As Object, e As EventArgs) Handles btnIniFileFolderRefFolderTo.Click
        Try
            SelectFolder(txtIniFileFolder)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
    Private Sub SelectFolder(aTextBox As TextBox)
        Dim vDlg As New FolderBrowserDialog With {
            .Description = "フォルダを指定してください。",
            .RootFolder = Environment.SpecialFolder.Desktop,
            .ShowNewFolderButton = True
        }

        ' If the dialog is cancelled, the box is left unchanged.
        If vDlg.ShowDialog(Me) = DialogResult.OK Then
            ' The settings-file box holds one folder per line: choosing C:\B when it already
            ' contains C:\A gives "C:\A" CRLF "C:\B". Choosing a folder for the backup boxes
            ' replaces their text instead.
            If aTextBox Is txtIniFileFolder Then
                '設定ファイル保存フォルダの場合は複数指定可能
                If aTextBox.Text = "" Then
                    aTextBox.Text = vDlg.SelectedPath
                Else
                    aTextBox.Text = aTextBox.Text & vbCrLf & vDlg.SelectedPath
                End If
            Else
                aTextBox.Text = vDlg.SelectedPath
            End If
        End If
    End Sub

    Private Sub btnBackupFolderRefFolderTo_Click(sender As Object, e As EventArgs) Handles btnBackupFolderRefFolderTo.Click
        Try
            SelectFolder(txtBackupFolder)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub btnBackupFolderV2RefFolderTo_Click(sender As Object, e As EventArgs) Handles btnBackupFolderV2RefFolderTo.Click
        Try
            SelectFolder(txtBackupFolderV2)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
End Class
