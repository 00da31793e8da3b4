' Builds an HTML report of the saved settings: writeHtmlA2 reads an HTML template, parses it into
' a DataClass tree, fills that tree with values from the mA2Setting and mA2ScheduleSetting TreeDB
' trees, and then renders it to the output file. Schedule nodes, home options, log options and
' global data are copied inline. Mail servers, sequential numbers, databases and batch settings
' are each handed to a helper that appends numbered children under its own list thread. The three
' Read helpers shown walk one TreeDB level, keep only child threads whose ThreadType is Node, and
' number them from 1 in the order met. Status and error messages go through Invoke so they reach
' the form's own thread.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports DocumentToolOfeDocArrangement.BelvoRo.VB

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns nothing; its result is the file named in txtOutputFilePath plus a status line. Any
    ''' exception raised while building or writing is caught here and shown in a message box rather
    ''' than rethrown.
    ''' </summary>
    Private Sub writeHtmlA2()
        Try
            ' Runs first, so the map exists before any GetComboText call below or in
            ' ReadMailServerSetting.
            Call CreateComboTextMap(mA2Setting)
            Dim wkFileStream As New FileStreamClass
            wkFileStream.Encoding = Encoding.GetEncoding("utf-8")
            Call wkFileStream.ReadToEnd(CommonLibClass.GetAppPath + "\Template2.html")
            ' The template text used is the first element of Data after ReadToEnd.
            Dim wkHtmlTemplateStr As String = wkFileStream.Data(0)
            ' The marker comment is stripped before tokenizing, so it does not reach the rendered
            ' output.
            wkHtmlTemplateStr = Replace(wkHtmlTemplateStr, "<!--HTML Template-->", "")
            Dim wkHtmlTemplateStringTokenizer As New StringTokenizerOfHtmlTemplateClass(wkHtmlTemplateStr)
            ' Tokenizer and parser turn the template text into wkHtmlTemplate; the values added
            ' below go into its Data tree, which Entry renders at the end.
            Dim wkHtmlTemplate As New ParseOfHtmlTemplateClass(wkHtmlTemplateStringTokenizer)
            Dim wkTemplate As DataClass = wkHtmlTemplate.Data
            wkTemplate.AddData(Format(Date.Today, "yyyy/MM/dd"), "WriteDate")
            ' Version falls back to an empty string when either the BasicState thread or its
            ' Version value is missing; the value is kept in mA2SettingVersion as well as in the
            ' template.
            If mA2Setting.Exists("BasicState") AndAlso mA2Setting.Thread("BasicState").Exists("Version") Then
                mA2SettingVersion = mA2Setting.Thread("BasicState").DataValue("Version")
            Else
                mA2SettingVersion = ""
            End If
            wkTemplate.AddData(mA2SettingVersion, "Version")


            Dim wkPath As String
            Dim wkTreeDb As TreeDBClass
            ' wkI numbers the schedule entries and advances only when a Node is written, so the
            ' numbers run 1, 2, 3 without gaps even when other keys are skipped.
            Dim wkI As Integer = 1
            ' When no schedule settings are loaded, or they have no Home thread, this whole
            ' schedule and HomeType section is skipped and the template gets none of its keys.
            If mA2ScheduleSetting IsNot Nothing AndAlso mA2ScheduleSetting.Exists("Home") Then
                Dim wkTreeDbHome As TreeDBClass = mA2ScheduleSetting.Thread("Home")
                For Each wkKey As String In wkTreeDbHome.Keys()
                    If wkTreeDbHome.DataType(wkKey) = TreeDBClass.eDataType.Thread Then  '上のKeyがスレッドであれば
                        Dim wkThread As TreeDBClass = wkTreeDbHome.Thread(wkKey)   'スレッドを取得
                        If wkThread.DataValue("ThreadType") = "Node" Then  'スレッドの属性がNodeなら,
                            '設定項目を処理する
                            Dim wkSettingName As String = wkThread.DataValue("Text")
                            ' Every schedule field for this node is read from its ScheduleType
                            ' thread.
                            wkTreeDb = wkThread.Thread("ScheduleType")
                            ' Each node goes under ScheduleSettingList with wkI as text for its
                            ' key, e.g. the second Node written goes under key 2.
                            Dim wkSettingList As DataClass = wkHtmlTemplate.Data.CreateThread("ScheduleSettingList").CreateThread(CStr(wkI))
                            wkSettingList.AddData(wkSettingName, "Name")
                            wkSettingList.AddData(wkTreeDb.Thread("cmbTargetProc").DataValue("SelectedValue"), "TargetProc")
                            wkSettingList.AddData(wkTreeDb.Thread("txtExecCondition").DataValue("Text"), "ExecCondition")
                            wkSettingList.AddData(wkTreeDb.Thread("chkWriteLogNoFile").DataValue("Checked"), "WriteLogNoFile")
                            ' Optional flags like this one are filled with False when absent, so
                            ' the template always receives the key.
                            If wkTreeDb.Exists("chkRunIfFileExists") Then
                                wkSettingList.AddData(wkTreeDb.Thread("chkRunIfFileExists").DataValue("Checked"), "RunIfFileExists")
                            Else
                                wkSettingList.AddData("False", "RunIfFileExists")
                            End If
                            Dim wkSearchFolderList As DataClass = wkSettingList.CreateThread("SearchFolderList")
                            Dim wkSearchFolder As DataClass
                            Dim wkJ As Integer = 1
                            ' Each watch-folder row becomes a numbered child of SearchFolderList;
                            ' wkJ restarts at 1 for every node.
                            For Each wkTmpKey As String In wkTreeDb.Thread("livWatchFolder").Thread("ListViewItem").Keys()
                                wkSearchFolder = wkSearchFolderList.CreateThread(CStr(wkJ))
                                wkSearchFolder.AddData(wkTreeDb.Thread("livWatchFolder").Thread("ListViewItem").Thread(wkTmpKey).DataValue("Text"), "SearchFolder")
                                ' SearchSubFolder is written only when the UnderFolder column
                                ' holds exactly this Japanese text; otherwise the key is left out
                                ' rather than set to False.
                                If wkTreeDb.Thread("livWatchFolder").Thread("ListViewItem").Thread(wkTmpKey).Thread("SubItem").DataValue("UnderFolder") = "する" Then
                                    wkSearchFolder.AddData("True", "SearchSubFolder")
                                End If
                                wkSearchFolder.AddData(wkTreeDb.Thread("livWatchFolder").Thread("ListViewItem").Thread(wkTmpKey).Thread("SubItem").DataValue("File"), "SearchFileExt")
                                ' A missing FolderRegexp column becomes an empty string.
                                If wkTreeDb.Thread("livWatchFolder").Thread("ListViewItem").Thread(wkTmpKey).Thread("SubItem").Exists("FolderRegexp") Then
                                    wkSearchFolder.AddData(wkTreeDb.Thread("livWatchFolder").Thread("ListViewItem").Thread(wkTmpKey).Thread("SubItem").DataValue("FolderRegexp"), "SearchFileFolderRegexp")
                                Else
                                    wkSearchFolder.AddData("", "SearchFileFolderRegexp")
                                End If
                                wkJ += 1
                            Next
                            ' The interval radio chooses the layout: checked gives one
                            ' ScheduleTime built from three boxes plus a list of excluded times,
                            ' otherwise a ScheduleTimeList of fixed times.
                            If wkTreeDb.Thread("rdoScheduleInterval").DataValue("Checked") = "True" Then
                                wkSettingList.AddData("一定間隔", "ScheduleType")
                                ' The parts are joined as typed, without padding, so hour 1,
                                ' minute 30 and second 0 give 1:30:0.
                                wkSettingList.AddData(wkTreeDb.Thread("txtIntervalHour").DataValue("Text") + ":" + wkTreeDb.Thread("txtIntervalMinute").DataValue("Text") + ":" + wkTreeDb.Thread("txtIntervalSecond").DataValue("Text"), "ScheduleTime")
                                Dim wkIntervalNoExecList As DataClass = wkSettingList.CreateThread("ScheduleIntervalNoExecList")
                                wkJ = 1
                                ' The exclusion rows are plain values directly under List, read
                                ' with DataValue by key rather than as threads.
                                For Each wkTmpKey As String In wkTreeDb.Thread("lstOutInterval").Thread("List").Keys()
                                    wkIntervalNoExecList.CreateThread(CStr(wkJ)).AddData(wkTreeDb.Thread("lstOutInterval").Thread("List").DataValue(wkTmpKey), "IntervalNoExec")
                                    wkJ += 1
                                Next
                            Else
                                '時刻を出力する
                                wkSettingList.AddData("指定時刻", "ScheduleType")
                                Dim wkScheduleTimeList As DataClass = wkSettingList.CreateThread("ScheduleTimeList")
                                wkJ = 1
                                For Each wkTmpKey As String In wkTreeDb.Thread("lstTime").Thread("List").Keys()
                                    wkScheduleTimeList.CreateThread(CStr(wkJ)).AddData(wkTreeDb.Thread("lstTime").Thread("List").DataValue(wkTmpKey), "ScheduleTime")
                                    wkJ += 1
                                Next
                            End If
                            ' The retry and size-check entries are only added when their box is
                            ' checked; when it is unchecked, both keys are left out.
                            If wkTreeDb.Thread("chkOpenCheck").DataValue("Checked") = "True" Then
                                wkSettingList.AddData("True", "ScheduleOpenCheck")
                                wkSettingList.AddData(wkTreeDb.Thread("txtOpenCheckTime").DataValue("Text"), "ScheduleRetryMinute")
                            End If
                            If wkTreeDb.Thread("chkSizeCheck").DataValue("Checked") = "True" Then
                                wkSettingList.AddData("True", "ScheduleSizeCheck")
                                wkSettingList.AddData(wkTreeDb.Thread("txtOpenCheckTime").DataValue("Text"), "OpenCheckTime")
                            End If
                            ' The outer Exists guard skips the check entirely when the saved
                            ' settings have no maximum-file-count control.
                            If wkTreeDb.Exists("chkMaximumNumberOfFile") Then
                                If wkTreeDb.Thread("chkMaximumNumberOfFile").DataValue("Checked") = "True" Then
                                    wkSettingList.AddData("True", "MaximumNumberOfFileCheck")
                                    wkSettingList.AddData(wkTreeDb.Thread("txtMaximumNumberOfFile").DataValue("Text"), "MaximumNumberOfFile")
                                End If
                            End If
                            wkI += 1
                        End If
                    End If
                Next

                ' These common options come from the HomeType of the schedule settings, unlike the
                ' block after this If, which reads the HomeType of mA2Setting.
                wkTreeDb = wkTreeDbHome.Thread("HomeType")
                Dim wkData As DataClass = wkHtmlTemplate.Data
                wkData.AddData(wkTreeDb.Thread("chkCommonCopyAllUser").DataValue("Checked"), "chkCommonCopyAllUser")
                If wkTreeDb.Exists("chkCommonStopAfterProcessing") Then
                    wkData.AddData(wkTreeDb.Thread("chkCommonStopAfterProcessing").DataValue("Checked"), "chkCommonStopAfterProcessing")
                Else
                    wkData.AddData("False", "chkCommonStopAfterProcessing")
                End If
                wkData.AddData(wkTreeDb.Thread("chkCommonTimerStart").DataValue("Checked"), "chkCommonTimerStart")
                wkData.AddData(wkTreeDb.Thread("chkCommonMinimized").DataValue("Checked"), "chkCommonMinimized")
                If wkTreeDb.Exists("chkDoNotOutputEventLog") Then
                    wkData.AddData(wkTreeDb.Thread("chkDoNotOutputEventLog").DataValue("Checked"), "chkDoNotOutputEventLog")
                Else
                    wkData.AddData("False", "chkDoNotOutputEventLog")
                End If
                If wkTreeDb.Exists("txtStartMacro") Then
                    wkData.AddData(wkTreeDb.Thread("txtStartMacro").DataValue("Text"), "txtStartMacro")
                Else
                    wkData.AddData("", "txtStartMacro")
                End If
                If wkTreeDb.Exists("txtEndMacro") Then
                    wkData.AddData(wkTreeDb.Thread("txtEndMacro").DataValue("Text"), "txtEndMacro")
                Else
                    wkData.AddData("", "txtEndMacro")
                End If
            End If
            ' Read whether or not schedule settings exist; the path is resolved against
            ' mA2Setting.
            wkPath = "\Home\HomeType\"
            wkTreeDb = mA2Setting.ThreadOfPath(wkPath)
            wkTemplate.AddData(wkTreeDb.Thread("chkCommonIconDisable").DataValue("Checked"), "chkCommonIconDisable")
            wkTemplate.AddData(wkTreeDb.Thread("chkCommonNotListClearBeforeSearch").DataValue("Checked"), "chkCommonNotListClearBeforeSearch")
            wkTemplate.AddData(wkTreeDb.Thread("chkCommonWriteLog").DataValue("Checked"), "chkCommonWriteLog")
            ' The log line limit is passed to GetComboText as its combo thread together with the
            ' control name.
            wkTemplate.AddData(GetComboText(wkTreeDb.Thread("cboCommonLogMaxLine"), "cboCommonLogMaxLine"), "cboCommonLogMaxLine")
            If wkTreeDb.Exists("chkCommonReplaceYen") Then
                wkTemplate.AddData(wkTreeDb.Thread("chkCommonReplaceYen").DataValue("Checked"), "chkCommonReplaceYen")
            Else
                wkTemplate.AddData("False", "chkCommonReplaceYen")
            End If
            ' All log file fields, LogType included, are added only when txtCommonLogFile is
            ' present in the settings.
            If wkTreeDb.Exists("txtCommonLogFile") Then
                wkTemplate.AddData(wkTreeDb.Thread("txtCommonLogFile").DataValue("Text"), "txtCommonLogFile")
                wkTemplate.AddData(wkTreeDb.Thread("txtCommonErrLogFile").DataValue("Text"), "txtCommonErrLogFile")
                wkTemplate.AddData(wkTreeDb.Thread("cboCommonLogCharSet").DataValue("SelectedValue"), "cboCommonLogCharSet")
                ' Append mode replaces the stored unit code with a Japanese label, e.g. Month
                ' becomes the month-unit label inside the parentheses.
                If wkTreeDb.Thread("rdoCommonLogAppend").DataValue("Checked") = "True" Then
                    Dim wkLogType As String = wkTreeDb.Thread("cboCommonLogAppendType").DataValue("SelectedValue")
                    wkLogType = wkLogType.Replace("Day", "日単位")
                    wkLogType = wkLogType.Replace("Month", "月単位")
                    wkLogType = wkLogType.Replace("Year", "年単位")
                    wkTemplate.AddData(String.Format("追加書き込み ({0})", wkLogType), "LogType")
                Else
                    ' Cyclic mode puts the typed maximum into the label instead, e.g. 500 gives
                    ' the cyclic label with 500 lines.
                    wkTemplate.AddData(String.Format("サイクリック書き込み (最大行数{0}行)", wkTreeDb.Thread("txtCommonLogCyclicMax").DataValue("Text")), "LogType")
                End If
            End If

            wkPath = "\Home\MailServerList\"
            wkTreeDb = mA2Setting.ThreadOfPath(wkPath)
            ' Each list section resolves its own path under Home and passes a new child thread of
            ' the template to its helper.
            Call ReadMailServerSetting(wkTemplate.CreateThread("MailServerList"), wkTreeDb)

            wkPath = "\Home\SequentialNumberList\"
            wkTreeDb = mA2Setting.ThreadOfPath(wkPath)
            Call ReadSequentialNumberSetting(wkTemplate.CreateThread("SequentialNumberList"), wkTreeDb)


            wkPath = "\Home\DatabaseList\"
            wkTreeDb = mA2Setting.ThreadOfPath(wkPath)
            Call ReadDatabaseSetting(wkTemplate.CreateThread("DatabaseList"), wkTreeDb)

            wkPath = "\Home\BatchList\"
            wkTreeDb = mA2Setting.ThreadOfPath(wkPath)

            ' Both counters start at 1 and are passed to ReadSetting with the SettingList,
            ' SettingListTree and FolderList threads.
            Dim wkSettingListNo As Integer = 1
            Dim wkBatchListNo As Integer = 1
            Call ReadSetting(wkBatchListNo, wkTemplate.CreateThread("SettingList"), wkTemplate.CreateThread("SettingListTree"), wkTreeDb, wkSettingListNo, wkTemplate.CreateThread("FolderList"), "")

            ' wkI is reset and reused to number the global data entries.
            wkI = 1
            wkPath = "\Home\HomeType\livGlobalDataList\ListViewItem\"
            ' Global data is optional; without this path no GlobalDataList thread is created at
            ' all.
            If mA2Setting.ExistsOfPath(wkPath) Then
                Dim wkGlobalDataList As DataClass = wkTemplate.CreateThread("GlobalDataList")
                Dim wkGlobalData As DataClass
                For Each wkKey As String In mA2Setting.ThreadOfPath(wkPath).Keys
                    wkGlobalData = wkGlobalDataList.CreateThread(CStr(wkI))
                    wkGlobalData.AddData(wkKey, "Name")
                    ' The item key is the Name, and its value is read from that item's SubItem,
                    ' e.g. key Foo gives
                    ' \Home\HomeType\livGlobalDataList\ListViewItem\Foo\SubItem\.
                    Dim wkSubItemPath As String = wkPath + wkKey + "\SubItem\"
                    wkGlobalData.AddData(mA2Setting.ThreadOfPath(wkSubItemPath).DataValue("String"), "Value")
                    wkI += 1
                Next
            End If

            ' When chkFolder is unchecked the folder tree is added; a False result from
            ' SetFolderTreeData ends the method before the file is written and without any status
            ' message.
            If chkFolder.Checked = False Then
                If Me.SetFolderTreeData(wkHtmlTemplate.Data) = False Then
                    Exit Sub
                End If
            End If


            ' Append is False, so an existing file is replaced; the Using block closes the writer
            ' even if Entry throws.
            Using wkStreamWriter As New StreamWriter(txtOutputFilePath.Text, False, System.Text.Encoding.GetEncoding("utf-8"))
                wkHtmlTemplate.Entry(wkStreamWriter)
            End Using

            ' Invoke runs the status update on the thread that owns the form.
            Me.Invoke(Sub()
                          lblStatus.Text = txtOutputFilePath.Text + "に出力しました。"
                      End Sub)
        Catch ex As Exception
            ' The error is shown the same way, on the form's thread, with the exception message
            ' added to the fixed text.
            Me.Invoke(Sub()
                          MessageBoxEx.Show(Me, "設定HTML出力でエラーが発生しました。" + ex.Message, "文書くんツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                      End Sub)
        End Try
    End Sub
    ''' <summary>
    ''' Appends one numbered child to template for each Node thread directly under wkTreeDb, reading
    ''' the SMTP fields from its MailServerType thread. Non-thread keys and non-Node threads are
    ''' skipped without using a number, so the numbering runs 1, 2, 3 in key order.
    ''' </summary>
    Private Sub ReadMailServerSetting(template As DataClass,
                                      wkTreeDb As TreeDBClass)
        Dim wkAutoNo As Integer = 1
        For Each wkKey As String In wkTreeDb.Keys()
            If wkTreeDb.DataType(wkKey) = TreeDBClass.eDataType.Thread Then  '上のKeyがスレッドであれば
                If wkTreeDb.Thread(wkKey).DataValue("ThreadType") = "Node" Then  'スレッドの属性がNodeなら,
                    Dim wkSettingName As String = wkTreeDb.Thread(wkKey).DataValue("Text")
                    Dim wkData As DataClass = template.CreateThread(CStr(wkAutoNo))
                    wkData.AddData(wkSettingName, "Name")
                    Dim wkTreeDb1 As TreeDBClass = wkTreeDb.Thread(wkKey).Thread("MailServerType")
                    wkData.AddData(wkTreeDb1.Thread("txtMailServerSmtpServer").DataValue("Text"), "txtMailServerSmtpServer")
                    wkData.AddData(wkTreeDb1.Thread("txtMailServerSmtpPort").DataValue("Text"), "txtMailServerSmtpPort")
                    ' Secure type and auth mode go through GetComboText with the control name; the
                    ' other fields are copied as stored strings.
                    wkData.AddData(GetComboText(wkTreeDb1.Thread("cboMailServerSecureType"), "cboMailServerSecureType"), "cboMailServerSecureType")
                    wkData.AddData(wkTreeDb1.Thread("chkMailServerSmtpAuth").DataValue("Checked"), "chkMailServerSmtpAuth")
                    wkData.AddData(wkTreeDb1.Thread("txtMailServerSmtpAuthUser").DataValue("Text"), "txtMailServerSmtpAuthUser")
                    wkData.AddData(GetComboText(wkTreeDb1.Thread("cboMailServerSmtpAuthMode"), "cboMailServerSmtpAuthMode"), "cboMailServerSmtpAuthMode")
                    wkTreeDb1 = Nothing
                    wkAutoNo += 1
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same Node walk and numbering as ReadMailServerSetting, copying the counter fields
    ''' of each node's SequentialNumberType thread as stored strings.
    ''' </summary>
    Private Sub ReadSequentialNumberSetting(template As DataClass,
                                            wkTreeDb As TreeDBClass)
        Dim wkAutoNo As Integer = 1
        Dim wkData As DataClass = Nothing
        For Each wkKey As String In wkTreeDb.Keys()
            If wkTreeDb.DataType(wkKey) = TreeDBClass.eDataType.Thread Then  '上のKeyがスレッドであれば
                If wkTreeDb.Thread(wkKey).DataValue("ThreadType") = "Node" Then  'スレッドの属性がNodeなら,
                    Dim wkSettingName As String = wkTreeDb.Thread(wkKey).DataValue("Text")
                    wkData = template.CreateThread(CStr(wkAutoNo))
                    wkData.AddData(wkSettingName, "Name")
                    Dim wkTreeDb1 As TreeDBClass = wkTreeDb.Thread(wkKey).Thread("SequentialNumberType")
                    wkData.AddData(wkTreeDb1.Thread("txtSeqNumber").DataValue("Text"), "txtSeqNumber")
                    wkData.AddData(wkTreeDb1.Thread("txtSeqNumberStep").DataValue("Text"), "txtSeqNumberStep")
                    wkData.AddData(wkTreeDb1.Thread("txtSeqNumberInit").DataValue("Text"), "txtSeqNumberInit")
                    wkData.AddData(wkTreeDb1.Thread("txtSeqNumberLimit").DataValue("Text"), "txtSeqNumberLimit")
                    wkData.AddData(wkTreeDb1.Thread("chkSeqNumberZeroPadding").DataValue("Checked"), "chkSeqNumberZeroPadding")
                    wkData.AddData(wkTreeDb1.Thread("txtSeqNumberLength").DataValue("Text"), "txtSeqNumberLength")
                    wkData.AddData(wkTreeDb1.Thread("chkSeqNumberShare").DataValue("Checked"), "chkSeqNumberShare")
                    wkData.AddData(wkTreeDb1.Thread("txtSeqNumberShareFilePath").DataValue("Text"), "txtSeqNumberShareFilePath")
                    ' Reset rows are found at \livSeqNumberReset\ListViewItem\ relative to
                    ' SequentialNumberType, and each row is written as a child under List.
                    Dim wkTreeDb2 As TreeDBClass = wkTreeDb1.ThreadOfPath("\livSeqNumberReset\ListViewItem\")
                    For Each wkSubKey As String In wkTreeDb2.Keys()
                        Dim wkData2 As DataClass = wkData.CreateThread("List").CreateThread("")
                        ' The row text is the SubItem value whose key matches the row's own key;
                        ' it is paired with the row's Timing column.
                        wkData2.AddData(wkTreeDb2.Thread(wkSubKey).Thread("SubItem").DataValue(wkSubKey), "Text")
                        wkData2.AddData(wkTreeDb2.Thread(wkSubKey).Thread("SubItem").DataValue("Timing"), "Timing")
                    Next
                    wkTreeDb2 = Nothing
                    wkTreeDb1 = Nothing
                    wkAutoNo += 1
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same Node walk and numbering, writing each database's path and its table rows from
    ''' the node's DatabaseType thread.
    ''' </summary>
    Private Sub ReadDatabaseSetting(template As DataClass,
                                    wkTreeDb As TreeDBClass)
        Dim wkAutoNo As Integer = 1
        Dim wkData As DataClass = Nothing
        For Each wkKey As String In wkTreeDb.Keys()
            If wkTreeDb.DataType(wkKey) = TreeDBClass.eDataType.Thread Then  '上のKeyがスレッドであれば
                If wkTreeDb.Thread(wkKey).DataValue("ThreadType") = "Node" Then  'スレッドの属性がNodeなら,
                    Dim wkSettingName As String = wkTreeDb.Thread(wkKey).DataValue("Text")
                    wkData = template.CreateThread(CStr(wkAutoNo))
                    wkData.AddData(wkSettingName, "Name")
                    Dim wkTreeDb1 As TreeDBClass = wkTreeDb.Thread(wkKey).Thread("DatabaseType")
                    wkData.AddData(wkTreeDb1.Thread("txtDatabaseUserDbPath").DataValue("Text"), "txtDatabaseUserDbPath")
                    ' Each row under livDatabaseDbTableSql becomes a List child with Text from the
                    ' SubItem value keyed by the row key, plus its Type and Sql columns.
                    Dim wkTreeDb2 As TreeDBClass = wkTreeDb1.ThreadOfPath("\livDatabaseDbTableSql\ListViewItem\")
                    For Each wkSubKey As String In wkTreeDb2.Keys()
                        Dim wkData2 As DataClass = wkData.CreateThread("List").CreateThread("")
                        wkData2.AddData(wkTreeDb2.Thread(wkSubKey).Thread("SubItem").DataValue(wkSubKey), "Text")
                        wkData2.AddData(wkTreeDb2.Thread(wkSubKey).Thread("SubItem").DataValue("Type"), "Type")
                        wkData2.AddData(wkTreeDb2.Thread(wkSubKey).Thread("SubItem").DataValue("Sql"), "Sql")
                    Next
                    wkTreeDb2 = Nothing
                    wkTreeDb1 = Nothing
                    wkAutoNo += 1
                End If
            End If
        Next
    End Sub
End Class
