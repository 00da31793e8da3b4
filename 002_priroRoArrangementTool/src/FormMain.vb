' Hosts the main window of a tool that edits arrangement settings kept in ini and db files, and
' hands its controls to helper objects. FormMain_Load builds the message channels and image lists,
' then gives each of the four tree-and-panel helpers its tree view, buttons and the shared message
' controller. FormMain_Shown restores the saved layout and, once a settings folder is configured,
' builds the file tree. Closing lets the helpers save pending data, FormClosed stores layout and
' tree expansion, and each activation compares the selected file's stamp with the one last read to
' offer a reload.
Imports System.IO
Imports System.ComponentModel
Imports priroRoArrangementTool.BelvoRo
Imports priroRoArrangementTool.BelvoRo.VB

Public Class FormMain
    ''' <summary>
    ''' Created in FormMain_Load; Shown and SaveFormSetting use their own short-lived instances
    ''' instead of this one.
    ''' </summary>
    Private WithEvents mCtrl As CtrlSaveLoadForTreeDBClass
    ''' <summary>
    ''' Single message router for the whole form; every helper receives this same instance, and
    ''' callers pick an output by passing a registered key such as "エラー" or "MsgBoxYesNo" to
    ''' MessageOut.
    ''' </summary>
    Private WithEvents mMsg As MessageControlClass
    Private mTabPageManager As TabPageManagerClass
    ''' <summary>
    ''' Reaches the Info log channel only through IsRunning, which Load passes to it as
    ''' RefDispControlFlag.
    ''' </summary>
    Private mIsRunning As Boolean = False
    ''' <summary>
    ''' The helpers receive only the form at construction; their tree views, buttons and message
    ''' controller are assigned in FormMain_Load, so they must not be used before Load runs.
    ''' </summary>
    Private mAppTreeAndPanelOfIniFile As AppTreeAndPanelOfIniFile = New AppTreeAndPanelOfIniFile(Me)
    Private mAppTreeAndPanelOfGlobalData As AppTreeAndPanelOfGlobalData = New AppTreeAndPanelOfGlobalData(Me)
    Private mAppTreeAndPanelSetting As AppTreeAndPanelSetting = New AppTreeAndPanelSetting(Me)
    Private mAppTreeAndPanelSetting2 As AppTreeAndPanelSetting2 = New AppTreeAndPanelSetting2(Me)

    ''' <summary>
    ''' Public so that other classes holding this form can read them; FormMain_Activated reads
    ''' mArrangement2Setting for the saved timestamp of the db settings.
    ''' </summary>
    Public mArrangementSettingProcSet As BelvoRo.VB.DataClass
    Public mArrangementSettingBasicSet As BelvoRo.VB.DataClass
    Public mArrangementSettingProcPropertySet As BelvoRo.VB.DataClass
    Public mArrangementSettingDetailSet As BelvoRo.VB.DataClass
    Public mCurrentGlobalDataLocalSetting As BelvoRo.VB.TreeDBClass
    Public mArrangement2Setting As BelvoRo.VB.TreeDBClass
    Public mArrangement2ScheduleSetting As BelvoRo.VB.TreeDBClass

    Public ReadOnly Property TabPageManager() As TabPageManagerClass
        Get
            Return mTabPageManager
        End Get
    End Property

    Public ReadOnly Property AppTreeAndPanelOfIniFile As AppTreeAndPanelOfIniFile
        Get
            Return Me.mAppTreeAndPanelOfIniFile
        End Get
    End Property

    Public ReadOnly Property AppTreeAndPanelOfGlobalData As AppTreeAndPanelOfGlobalData
        Get
            Return Me.mAppTreeAndPanelOfGlobalData
        End Get
    End Property

    Public ReadOnly Property AppTreeAndPanelSetting As AppTreeAndPanelSetting
        Get
            Return Me.mAppTreeAndPanelSetting
        End Get
    End Property

    Public ReadOnly Property AppTreeAndPanelSetting2 As AppTreeAndPanelSetting2
        Get
            Return Me.mAppTreeAndPanelSetting2
        End Get
    End Property

    ''' <summary>
    ''' Remembers the ini panel's visibility across a resize drag.
    ''' </summary>
    Private panelIniFileStatus As Boolean

    ''' <summary>
    ''' The panel is hidden for the whole drag; ResizeEnd puts back the remembered state, so a panel
    ''' that was already hidden stays hidden.
    ''' </summary>
    Private Sub FormMain_ResizeBegin(sender As Object, e As System.EventArgs) Handles Me.ResizeBegin
        Me.panelIniFileStatus = Me.panelIniFile.Visible
        Me.panelIniFile.Visible = False
    End Sub

    Private Sub FormMain_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        Me.panelIniFile.Visible = panelIniFileStatus
    End Sub

    Private Sub FormMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try

            ' Keeps the lower pane of the global data editor at least 130 pixels tall when the
            ' splitter moves.
            Me.splitGlobalDataEdit.Panel2MinSize = 130
            ' These keys must match the image keys passed to the ListViewMessage constructors
            ' below ("Info", "Err", "Warning"), which pick each log row's icon.
            With ImageList1.Images
                .Add("Err", My.Resources.Error16)
                .Add("Info", My.Resources.Info16)
                .Add("Warning", My.Resources.Warning16)
            End With

            mCtrl = New CtrlSaveLoadForTreeDBClass(Me)

            ' Appメインフォームのメッセージコントロールと、ListViewメッセージをセットする。
            mMsg = New MessageControlClass()
            With mMsg
                .Form = Me

                ' 正常リストビューの設定
                Dim Info As New ListViewMessage(Me, livLogList, "Info", ListViewMessage.eListSequence.Front, 100)
                Info.SetSubItemMessage("Status", "正常")
                Info.SetSubItemDateFormat("Date", "yyyy/MM/dd")
                Info.SetSubItemDateFormat("Time", "HH:mm:ss")
                Info.RefDispControlFlag = New ListViewMessage.DispControlFlagDelegate(AddressOf IsRunning)
                ' The first argument is the key callers use later; MessageOut(..., "正常", "") in
                ' FormMain_Activated lands in this list-view channel.
                .RegisterObject("正常", livLogList.Name, Info)

                ' エラーリストビューの設定
                Dim ErrMsg As New ListViewMessage(livLogList, "Err", ListViewMessage.eListSequence.Front, 100)
                ErrMsg.SetSubItemMessage("Status", "エラー")
                ErrMsg.SetSubItemDateFormat("Date", "yyyy/MM/dd")
                ErrMsg.SetSubItemDateFormat("Time", "HH:mm:ss")
                .RegisterObject("エラー", livLogList.Name, ErrMsg)

                Dim WarningMsg As New ListViewMessage(livLogList, "Warning", ListViewMessage.eListSequence.Front, 100)
                WarningMsg.SetSubItemMessage("Status", "警告")
                WarningMsg.SetSubItemDateFormat("Date", "yyyy/MM/dd")
                WarningMsg.SetSubItemDateFormat("Time", "HH:mm:ss")
                .RegisterObject("警告", livLogList.Name, WarningMsg)

                ' エラーダイアログメッセージの設定
                Dim ErrDialogMsg As New MsgboxMessage("priroRoArrangementTool", MessageBoxButtons.OK, MessageBoxIcon.Error, Me)
                .RegisterObject("MsgBoxErr", "MsgBoxErr", ErrDialogMsg)

                ' 情報ダイアログメッセージの設定
                Dim InfoDialogMsg As New MsgboxMessage("priroRoArrangementTool", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
                .RegisterObject("MsgBoxInfo", "MsgBoxInfo", InfoDialogMsg)

                ' Yes No ダイアログメッセージの設定
                Dim YesNoDialogMsg As New MsgboxMessage("priroRoArrangementTool", MessageBoxButtons.YesNo, MessageBoxIcon.Question, Me)
                .RegisterObject("MsgBoxYesNo", "MsgBoxYesNo", YesNoDialogMsg)

                ' ステータスバーのメッセージコントロール
                Dim SBarMessage As StatusLabelMessage = New StatusLabelMessage(StatusLabel1)
                .RegisterObject("SBar", StatusLabel1.Name, SBarMessage)

                ' プログレスバー１のメッセージコントロール
                Dim ProgressbarMessage As ProgressBarMessage = New ProgressBarMessage(ToolStripProgressBar1, 10)
                .RegisterObject("プログレスバー1", ToolStripProgressBar1.Name, ProgressbarMessage)
            End With
            ' Second batch of icons on the same list; keys are looked up by name, so the order of
            ' Add calls does not matter to callers that use keys.
            With ImageList1.Images
                .Add("Error16", My.Resources.Error16)
                .Add("WritePaper16", My.Resources.WritePaper16)
                .Add("FolderClose16", My.Resources.FolderClose16)
                .Add("priroRoArrangement16", My.Resources.priroRoArrangement16_Full)
                .Add("BatchOff16", My.Resources.BatchOff16)
                .Add("BatchOn16", My.Resources.BatchOn16)
                .Add("Macro16", My.Resources.Macro16)
                .Add("FileCopy16", My.Resources.FileCopy16)
                .Add("Ocr16", My.Resources.Ocr16)
                .Add("Script16", My.Resources.Script16)
                .Add("FileMove16", My.Resources.FileMove16)
                .Add("Anno16", My.Resources.Anno16)
                .Add("Xdw16", My.Resources.Xdw16)
                .Add("Qr16", My.Resources.Qr16)
                .Add("Command16", My.Resources.Command16)
                .Add("NextCheck16", My.Resources.NextCheck16)
                .Add("Check16", My.Resources.Check16)
                .Add("CheckOff16", My.Resources.CheckOff16)
                .Add("Up16", My.Resources.Up16)
                .Add("Down16", My.Resources.Down16)
                .Add("Delete16", My.Resources.Delete16)
                .Add("Copy16", My.Resources.Copy16)

            End With
            ' Set after the icons are loaded; ImageList2 below supplies the second settings tree.
            tvSettingList.CheckBoxesWithMargin = True
            With ImageList2.Images
                .Add("Home16", My.Resources.Home16)
                .Add("Batch16", My.Resources.Batch16)
                .Add("Loop16", My.Resources.Loop16)
                .Add("Command16", My.Resources.Command16)
                .Add("AddFolder16", My.Resources.AddFolder16)
                .Add("DeleteFile16", My.Resources.DeleteFile16)
                .Add("Pdf16", My.Resources.PDF16)
                .Add("Macro16", My.Resources.Macro16)
                .Add("ReadText16", My.Resources.ReadText16)
                .Add("WriteText16", My.Resources.WriteText16)
                .Add("DB16", My.Resources.DB16)
                .Add("If16", My.Resources.If16)
                .Add("SearchFile16", My.Resources.SearchFile16)
                .Add("Process16", My.Resources.Process16)
                .Add("Sql16", My.Resources.SQL16)
                .Add("Mail16", My.Resources.Mail16)
                .Add("Zip16", My.Resources.Zip16)
                .Add("Xdw16", My.Resources.Xdw16)
                .Add("Move16", My.Resources.Move16)
                .Add("Copy16", My.Resources.Copy16)
                .Add("Cut16", My.Resources.Cut16)
                .Add("Folder16", My.Resources.Folder16)
                .Add("PasteAnnoText16", My.Resources.AnnotationText16)
                .Add("PasteAnnoQr16", My.Resources.Qr16)
                .Add("PasteAnnoImage16", My.Resources.AnnotationBitmap16)
                .Add("PasteAnnoRect16", My.Resources.AnnotationRectangle16)
                .Add("PasteAnnoLine16", My.Resources.AnnotationLine16)
                .Add("Number16", My.Resources.Number16)
                .Add("PrintXdw16", My.Resources.PrintXdw16)
                .Add("ImagingXdw16", My.Resources.ImagingXdw16)
                .Add("DecodeQr16", My.Resources.DecodeQr16)
                .Add("Ocr16", My.Resources.Ocr16)
                .Add("Xdw16", My.Resources.Xdw16)
                .Add("Up16", My.Resources.Up16)
                .Add("Down16", My.Resources.Down16)
                .Add("Delete16", My.Resources.Delete16)
                .Add("SearchAnnotation16", My.Resources.SearchAnnotation16)
                .Add("Comment16", My.Resources.Comment16)

            End With
            tvSettingList2.CheckBoxesWithMargin = True

            ' ログリストの項目の設定
            SetLogListHeader()

            ' Both panels fill the same area and are swapped by visibility; the folder panel is
            ' shown first and the ini panel stays hidden until a file is chosen.
            With Me.panelFolder
                .Dock = DockStyle.Fill
            End With
            With Me.panelIniFile
                .Dock = DockStyle.Fill
            End With
            Me.panelFolder.Visible = True
            Me.panelIniFile.Visible = False
            ' The ini-file helper gets the file tree and the save button; FormMain_Shown calls its
            ' UpdateFolderTree, which relies on this wiring being done.
            With Me.mAppTreeAndPanelOfIniFile
                .TvIniFileList = Me.tvIniFileList
                .BtnSaveIniFile = Me.btnSaveIniFile
                .Msg = Me.mMsg
            End With
            With Me.mAppTreeAndPanelOfGlobalData
                .TvGlobalData = Me.tvGlobalData
                .LivGlobalDataList = Me.livGlobalDataList
                .BtnGlobalDataAdd = Me.btnGlobalDataAdd
                .BtnGlobalDataUpdate = Me.btnGlobalDataUpdate
                .BtnGlobalDataDelete = Me.btnGlobalDataDelete
                .BtnGlobalDataListUp = Me.btnGlobalDataListUp
                .BtnGlobalDataListDown = Me.btnGlobalDataListDown
                .Msg = Me.mMsg
            End With
            With Me.mAppTreeAndPanelSetting
                .TvSettingList = Me.tvSettingList
                .Msg = Me.mMsg
            End With
            With Me.mAppTreeAndPanelSetting2
                .TvSettingList = Me.tvSettingList2
                .Msg = Me.mMsg
            End With


            ' Takes the tab control that shows arrangement info; exposed through the
            ' TabPageManager property.
            mTabPageManager = New TabPageManagerClass(Me.tabArrangementInfo)


            ' Empties the "SettingCopy2" thread of gConfigInfo on each start, creating it first if
            ' needed.
            gConfigInfo.CreateThread("SettingCopy2").Clear()
        Catch ex As Exception
            ErrorMessage(ex)
        Finally
            ' Runs on success and after an error alike, as in the other handlers that use it.
            CloseTemporarilyTreeDB()
        End Try
    End Sub

    ''' <summary>
    ''' Column Names are the keys the ListViewMessage channels use to fill sub-items; the Japanese
    ''' header text is only what the user sees.
    ''' </summary>
    Private Sub SetLogListHeader()
        Dim LogListNormalColumn As System.Windows.Forms.ColumnHeader = Me.livLogList.Columns.Add("種類")
        LogListNormalColumn.Name = "Status"
        LogListNormalColumn.Width = 70
        LogListNormalColumn.TextAlign = HorizontalAlignment.Left
        Dim LogListDateColumn As System.Windows.Forms.ColumnHeader = Me.livLogList.Columns.Add("日付")
        LogListDateColumn.Name = "Date"
        LogListDateColumn.Width = 100
        LogListDateColumn.TextAlign = HorizontalAlignment.Left
        Dim LogListTimeColumn As System.Windows.Forms.ColumnHeader = Me.livLogList.Columns.Add("時刻")
        LogListTimeColumn.Name = "Time"
        LogListTimeColumn.Width = 80
        LogListTimeColumn.TextAlign = HorizontalAlignment.Left
        Dim LogListNameColumn As System.Windows.Forms.ColumnHeader = Me.livLogList.Columns.Add("内容")
        LogListNameColumn.Name = "Message"
        LogListNameColumn.Width = 400
        LogListNameColumn.TextAlign = HorizontalAlignment.Left
    End Sub

    Private Sub FormMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try

            ' Layout is restored before the config checks, so the window keeps its saved size even
            ' when the config is missing.
            LoadFormSetting()
            If gConfig Is Nothing Then
                ' Without gConfig nothing else can be read, so an error dialog is shown and the
                ' rest of the setup is skipped.
                mMsg.MessageOut("設定ファイル管理フォルダが設定されていません。ツールの設定から設定してください。", "MsgBoxErr", "")
                Exit Try
            End If

            ' One path builder is reused: its three properties are set, two paths are read, then
            ' the properties are changed and the next two paths are read, so each getter must be
            ' called right after its own settings.
            Dim LocalAppDataIniFilePath As BelvoRo.VB.IniFilePathClass = New BelvoRo.VB.IniFilePathClass()
            LocalAppDataIniFilePath.CompanyName = "BelvoRo"
            LocalAppDataIniFilePath.ApplicationName = "priroRoArrangement"
            LocalAppDataIniFilePath.IniFileName = "priroRoArrangement.ini"
            Me.mAppTreeAndPanelOfIniFile.ArrangementUserIniFilePath = LocalAppDataIniFilePath.GetUserAppDataIniFilePath
            Me.mAppTreeAndPanelOfIniFile.ArrangementAllUsersIniFilePath = LocalAppDataIniFilePath.GetAllUsersAppDataIniFilePath

            LocalAppDataIniFilePath.CompanyName = "BelvoRo"
            LocalAppDataIniFilePath.ApplicationName = "priroRoArrangement2"
            LocalAppDataIniFilePath.IniFileName = "priroRoArrangement2.db"
            Me.mAppTreeAndPanelOfIniFile.Arrangement2UserIniFilePath = LocalAppDataIniFilePath.GetUserAppDataIniFilePath()
            Me.mAppTreeAndPanelOfIniFile.Arrangement2AllUsersIniFilePath = LocalAppDataIniFilePath.GetAllUsersAppDataIniFilePath()

            ' Stays empty when the "Setting" thread is missing, and that case gets the same info
            ' dialog as an empty entry.
            Dim IniFileFolder As String = ""
            If gConfig.Exists("Setting") Then
                IniFileFolder = gConfig.Thread("Setting").Thread("txtIniFileFolder").DataValue("Text")
            End If
            If IniFileFolder = "" Then
                mMsg.MessageOut("設定ファイル管理フォルダが未入力です。ツールの設定から設定してください。", "MsgBoxInfo", "")
                Exit Try
            End If

            ' Reached only when both gConfig and the settings folder are present.
            mAppTreeAndPanelOfIniFile.UpdateFolderTree()

        Catch ex As Exception
            ErrorMessage(ex)
        Finally
            CloseTemporarilyTreeDB()
        End Try
    End Sub

    ''' <summary>
    ''' Me.Name is forced to "FormMain" before it is added to the group, so the key saved by
    ''' SaveFormSetting matches the one loaded here.
    ''' </summary>
    Private Sub LoadFormSetting()
        With New CtrlSaveLoadForTreeDBClass(Me)
            Me.Name = "FormMain"
            With .Group("MainForm")
                .AddControlName(Me.Name)
                .AddControlName("livLogList")
                .AddControlName("SplitContainer1")
                .AddControlName("SplitContainer2")
                .AddControlName("SplitContainer3")
                .AddControlName("dgvGlobalData")
            End With
            ' HeaderOnly limits what is stored for the grid and list view, as its name says, to
            ' header data.
            .AddDataGridViewOption("dgvGlobalData").HeaderOnly = True
            .AddListViewOption("livLogList").HeaderOnly = True
            ' The control names in the group must match those in SaveFormSetting, or a saved value
            ' would have nothing to load into.
            .Load(gConfigInfo, "MainForm", Me.Controls)
        End With
    End Sub

    Private Sub SaveFormSetting()
        With New CtrlSaveLoadForTreeDBClass(Me)
            With .Group("MainForm")
                .AddControlName(Me.Name)
                .AddControlName("livLogList")
                .AddControlName("SplitContainer1")
                .AddControlName("SplitContainer2")
                .AddControlName("SplitContainer3")
                .AddControlName("dgvGlobalData")
            End With
            .AddDataGridViewOption("dgvGlobalData").HeaderOnly = True
            .AddListViewOption("livLogList").HeaderOnly = True
            ' The save runs inside a transaction that is committed right after it.
            gConfigInfo.BeginTransaction()
            .Save(gConfigInfo, "MainForm", Me.Controls)
            gConfigInfo.Commit()
        End With
    End Sub

    Private Sub FormMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try

            ' PanelChange runs first, before the layout and tree state are saved.
            mAppTreeAndPanelOfGlobalData.PanelChange()
            ' Layout is stored only for a normal window, so the bounds of a maximized or minimized
            ' window never overwrite the saved size.
            If Me.WindowState = FormWindowState.Normal Then SaveFormSetting()
            SaveTreeViewExpanded()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handed to the Info channel as a delegate, so it is called when that channel checks whether
    ''' to display a message, not at registration.
    ''' </summary>
    Private Function IsRunning() As Boolean
        Return mIsRunning
    End Function

    Private Sub menuSetting_Click(sender As Object, e As EventArgs) Handles menuSetting.Click
        Try

            ' The config dialog is created once and kept in gFormConfig, so later openings reuse
            ' the same instance.
            If gFormConfig Is Nothing Then gFormConfig = New FormConfig
            gFormConfig.ShowDialog(Me)
            ' Expansion is saved before the tree is rebuilt, because the rebuild replaces its
            ' nodes.
            SaveTreeViewExpanded()
            mAppTreeAndPanelOfIniFile.UpdateFolderTree()
        Catch ex As Exception
            ErrorMessage(ex)
        Finally
            CloseTemporarilyTreeDB()
        End Try
    End Sub

    Private Sub mnuUpdateFolder_Click(sender As Object, e As EventArgs) Handles mnuUpdateFolder.Click
        Try

            ' Same save-then-rebuild order as after the settings dialog.
            SaveTreeViewExpanded()
            mAppTreeAndPanelOfIniFile.UpdateFolderTree()

        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The thread is cleared inside the transaction before the expanded paths are written, so nodes
    ''' that are collapsed now leave no old entry behind; node paths are joined with a tab.
    ''' </summary>
    Private Sub SaveTreeViewExpanded()
        With New TreeViewSaveLoadForTreeDBClass(tvIniFileList, gConfigInfo.CreateThread("tvIniFileList_Expanded"))
            gConfigInfo.BeginTransaction()
            gConfigInfo.CreateThread("tvIniFileList_Expanded").Clear()
            .SaveTreeViewExpanded(tvIniFileList.Nodes, vbTab)
            gConfigInfo.Commit()
            gConfigInfo.CloseTemporarily()
            ' Called after CloseTemporarily, outside the transaction that wrote the expanded list.
            .SaveSelectedNode(vbTab)
        End With
    End Sub

    ''' <summary>
    ''' Scroll bars follow the mode: both in multi-line editing, none on a single line.
    ''' </summary>
    Private Sub chkGlobalDataMultiLine_CheckedChanged(sender As Object, e As EventArgs) Handles chkGlobalDataMultiLine.CheckedChanged
        Try
            With Me.txtGlobalDataString
                .Multiline = Me.chkGlobalDataMultiLine.Checked
                If .Multiline Then
                    .ScrollBars = ScrollBars.Both
                Else
                    .ScrollBars = ScrollBars.None
                End If
            End With
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raised before FormClosed; it only saves pending global data and checks the ini file, and
    ''' never sets e.Cancel.
    ''' </summary>
    Private Sub FormMain_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        Try

            mAppTreeAndPanelOfGlobalData.SaveGlobalTreeSetting()
            mAppTreeAndPanelOfIniFile.CheckSaveIniFile()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub mnuOpenConfigFolder_Click(sender As Object, e As EventArgs) Handles mnuOpenConfigFolder.Click
        Try

            ' Opens, through the shell, the folder that holds gIni.ProcIniFileName.
            System.Diagnostics.Process.Start(IO.Path.GetDirectoryName(gIni.ProcIniFileName))

        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub menuExit_Click(sender As Object, e As EventArgs) Handles menuExit.Click
        Try
            ' Closing the main window ends Application.Run; unlike Application.Exit under Mono, it
            ' also raises FormClosed, which saves the layout and the tree state.
            Me.Close()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub menuAbout_Click(sender As Object, e As EventArgs) Handles menuAbout.Click
        Try

            Dim aboutBox As FormAboutBox = New FormAboutBox
            aboutBox.ShowDialog(Me)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub mnuOpenBackupFolder_Click(sender As Object, e As EventArgs) Handles mnuOpenBackupFolder.Click
        Try
            ' Problems are written to the "エラー" log channel, not to a dialog.
            If gConfig.Exists("Setting") = False Then
                mMsg.MessageOut("バックアップフォルダ(ver.1)が設定されてません。", "エラー", "")
                Exit Try
            End If
            Dim BackupFolder As String = gConfig.Thread("Setting").Thread("txtBackupFolder").DataValue("Text")

            ' Covers an empty entry as well as a missing folder, since Directory.Exists returns
            ' False for an empty path.
            If System.IO.Directory.Exists(BackupFolder) = False Then
                mMsg.MessageOut("バックアップフォルダ(ver.1)が見つかりません。", "エラー", "")
                Exit Try
            End If
            System.Diagnostics.Process.Start(BackupFolder)

        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub mnuOpenBackupFolderV2_Click(sender As Object, e As EventArgs) Handles mnuOpenBackupFolderV2.Click
        Try
            ' Same checks as the ver.1 handler, but it reads the txtBackupFolderV2 entry.
            If gConfig.Exists("Setting") = False Then
                mMsg.MessageOut("バックアップフォルダ(ver.2)が設定されてません。", "エラー", "")
                Exit Try
            End If
            Dim BackupFolder As String = gConfig.Thread("Setting").Thread("txtBackupFolderV2").DataValue("Text")

            If System.IO.Directory.Exists(BackupFolder) = False Then
                mMsg.MessageOut("バックアップフォルダ(ver.2)が見つかりません。", "エラー", "")
                Exit Try
            End If
            System.Diagnostics.Process.Start(BackupFolder)

        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Public so other code can set it and skip the reload check while it is True.
    ''' </summary>
    Public mActivateCancel As Boolean = False
    ''' <summary>
    ''' On each activation, checks whether the settings file behind the selected node changed since
    ''' it was last read and offers to reload it; nothing happens when no node is selected.
    ''' </summary>
    Private Sub FormMain_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Try
            If mActivateCancel Then Exit Try
            If Me.tvIniFileList.SelectedNode Is Nothing Then Exit Try

            ' A minimized window is restored first, and the check is redone through a second call,
            ' which finds the state Normal and goes on.
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Normal
                FormMain_Activated(Nothing, Nothing)
                Exit Try
            End If

            ' Only these six node Tags name settings files; the first three are ini files compared
            ' by last write time, the other three are db files compared by the "設定保存日時" value in
            ' the BasicState thread.
            If Me.tvIniFileList.SelectedNode.Tag = "Users_priroRoArrangement.ini" _
                OrElse Me.tvIniFileList.SelectedNode.Tag = "AllUsers_priroRoArrangement.ini" _
                OrElse Me.tvIniFileList.SelectedNode.Tag = "priroRoArrangement.ini" _
                OrElse Me.tvIniFileList.SelectedNode.Tag = "Users_priroRoArrangement2.db" _
                OrElse Me.tvIniFileList.SelectedNode.Tag = "AllUsers_priroRoArrangement2.db" _
                OrElse Me.tvIniFileList.SelectedNode.Tag = "priroRoArrangement2.db" _
                Then

                With mAppTreeAndPanelOfIniFile
                    Dim f As Boolean
                    If Me.tvIniFileList.SelectedNode.Tag = "Users_priroRoArrangement.ini" _
                    OrElse Me.tvIniFileList.SelectedNode.Tag = "AllUsers_priroRoArrangement.ini" _
                    OrElse Me.tvIniFileList.SelectedNode.Tag = "priroRoArrangement.ini" Then
                        f = .UpdateDateOfIniFile <> File.GetLastWriteTime(.CurrentIniFilePath)
                    Else
                        ' If the db settings have no BasicState thread, no change is reported and
                        ' no prompt appears.
                        If mArrangement2Setting.Exists("BasicState") Then
                            f = .UpdateDateOfDbFile <> mArrangement2Setting.Thread("BasicState").DataValue("設定保存日時")
                        Else
                            f = False
                        End If
                    End If
                    If f Then
                        mMsg.MessageOut("設定ファイルが更新されています。再読み込みしますか？", "MsgBoxYesNo", "")
                        If mMsg.MessageBoxResult = MsgBoxResult.Yes Then
                            ' The tree is disabled while the selected node's panel reloads, so a
                            ' click cannot start another load midway.
                            Me.tvIniFileList.Enabled = False
                            .InitializePanelOfIniFile(Me.tvIniFileList.SelectedNode)
                            Me.tvIniFileList.Enabled = True
                            mMsg.MessageOut("設定を再読み込みしました。", "正常", "")
                        Else
                            ' On No, the current stamp is stored as the one last seen, so the same
                            ' change is not asked about again on the next activation.
                            If Me.tvIniFileList.SelectedNode.Tag = "Users_priroRoArrangement.ini" _
                   OrElse Me.tvIniFileList.SelectedNode.Tag = "AllUsers_priroRoArrangement.ini" _
                   OrElse Me.tvIniFileList.SelectedNode.Tag = "priroRoArrangement.ini" Then

                                .UpdateDateOfIniFile = File.GetLastWriteTime(.CurrentIniFilePath)
                            Else
                                .UpdateDateOfDbFile = mArrangement2Setting.Thread("BasicState").DataValue("設定保存日時")
                            End If
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            ' A failed reload must not leave the file tree disabled.
            Me.tvIniFileList.Enabled = True
        End Try
    End Sub

    Private Sub menuHelpIndex_Click(sender As Object, e As EventArgs) Handles menuHelpIndex.Click
        Try

            ' The help file is looked for next to the application; if it is missing, a plain
            ' message box gives the full path instead.
            If System.IO.File.Exists(System.IO.Path.Combine(CommonLibClass.GetAppPath, "priroRoArrangementTool.chm")) Then
                System.Diagnostics.Process.Start(System.IO.Path.Combine(CommonLibClass.GetAppPath, "priroRoArrangementTool.chm"))
            Else
                MsgBox(System.IO.Path.Combine(CommonLibClass.GetAppPath, "priroRoArrangementTool.chm") & "が見つかりません。")
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub chkSaveLock_CheckedChanged(sender As Object, e As EventArgs) Handles chkSaveLock.CheckedChanged
        ' The save button is usable only while the lock checkbox is checked.
        If Me.chkSaveLock.Checked Then
            Me.btnSaveIniFile.Enabled = True
        Else
            Me.btnSaveIniFile.Enabled = False
        End If
    End Sub

    Private Sub tvIniFileList_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvIniFileList.NodeMouseDoubleClick
        ' Builds the node's path from its own text and its ancestors' texts, then rescans that
        ' part of the tree with relative-path mode on only for this call.
        Dim nodefullpath As String = GetCurrentPath(e.Node)
        mAppTreeAndPanelOfIniFile.RelativePathMode = True
        mAppTreeAndPanelOfIniFile.UpdateSomeFolders(nodefullpath, e.Node)
        mAppTreeAndPanelOfIniFile.RelativePathMode = False


    End Sub

    ''' <summary>
    ''' Recurses up to the root and joins the node texts with Path.Combine; for root "Settings",
    ''' child "A" and leaf "b.ini" it returns Settings\A\b.ini.
    ''' </summary>
    Private Function GetCurrentPath(aNode As TreeNode) As String
        If aNode.Parent Is Nothing = False Then
            Return Path.Combine(GetCurrentPath(aNode.Parent), aNode.Text)
        Else
            Return aNode.Text
        End If
    End Function

End Class
