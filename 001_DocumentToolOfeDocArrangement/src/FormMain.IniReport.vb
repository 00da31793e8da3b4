Imports System.IO
Imports System.Text
Imports DocumentToolOfeDocArrangement.BelvoRo.VB

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The report of a priroRoArrangement.ini, twin of writeHtmlA2: every setting in ProcSet order
    ''' with its display text (ProcPropertySet "\setting\" Text) and monitoring switch (DetailSet
    ''' "\setting\" chkProcScheduleSw Value "1"), its procs with their DetailSet values, and the
    ''' global data of BasicSet.
    ''' </summary>
    Private Sub writeHtml()
        Try
            Dim wkFileStream As New FileStreamClass
            wkFileStream.Encoding = Encoding.GetEncoding("utf-8")
            ' Only the first element of Data is used as the template text. The marker comment is
            ' removed before parsing, so it never reaches the written report.
            Call wkFileStream.ReadToEnd(CommonLibClass.GetAppPath + "\Template.html")
            Dim wkHtmlTemplateStr As String = Replace(wkFileStream.Data(0), "<!--HTML Template-->", "")
            Dim wkHtmlTemplate As New ParseOfHtmlTemplateClass(New StringTokenizerOfHtmlTemplateClass(wkHtmlTemplateStr))
            Dim wkTemplate As DataClass = wkHtmlTemplate.Data
            wkTemplate.AddData(Format(Date.Today, "yyyy/MM/dd"), "WriteDate")

            ' Each setting becomes one unnamed entry of SettingList, in ProcSet key order. The key
            ' wrapped in backslashes addresses that setting in ProcPropertySet and DetailSet, so
            ' key "A" gives path "\A\".
            Dim wkSettingList As DataClass = wkTemplate.CreateThread("SettingList")
            For Each wkSettingKey As String In mDataProcSet.Key
                Dim wkSetting As DataClass = wkSettingList.CreateThread("")
                Dim wkSettingPath As String = "\" & wkSettingKey & "\"
                wkSetting.AddData(wkSettingKey, "Name")
                wkSetting.AddData(IniValue(mDataProcPropertySet, wkSettingPath, "Text"), "Text")
                ' Monitored is "True" only when the DetailSet thread, its chkProcScheduleSw
                ' subthread and a Value of exactly "1" all exist. A missing thread gives "False"
                ' without error, because AndAlso skips DataValue on Nothing.
                Dim wkSwitch As DataClass = mDataDetailSet.Thread(wkSettingPath)
                If wkSwitch IsNot Nothing Then wkSwitch = wkSwitch.Thread("chkProcScheduleSw")
                wkSetting.AddData(CStr(wkSwitch IsNot Nothing AndAlso wkSwitch.DataValue("Value") = "1"), "Monitored")
                ' ProcList is created before the ProcSet check, so a setting without procs still
                ' appears with Name, Text, Monitored and an empty ProcList.
                Dim wkProcList As DataClass = wkSetting.CreateThread("ProcList")
                Dim wkProcs As DataClass = mDataProcSet.Thread(wkSettingKey)
                If wkProcs Is Nothing Then Continue For
                For Each wkProcKey As String In wkProcs.Key
                    Dim wkProc As DataClass = wkProcList.CreateThread("")
                    ' The proc key nests under the setting path: setting "A" with proc "P" gives
                    ' "\A\P\", which both IniValue and AddIniDetails read.
                    Dim wkProcPath As String = wkSettingPath & wkProcKey & "\"
                    wkProc.AddData(wkProcKey, "Name")
                    wkProc.AddData(IniValue(mDataDetailSet, wkProcPath, "ProcType"), "ProcType")
                    ' Without a DetailSet thread for the proc, the entry keeps its Name and the ""
                    ' ProcType from IniValue but gets no DetailList.
                    If mDataDetailSet.Thread(wkProcPath) IsNot Nothing Then
                        AddIniDetails(wkProc.CreateThread("DetailList"), mDataDetailSet.Thread(wkProcPath), "")
                    End If
                Next
            Next

            ' GlobalDataList is created only when BasicSet holds the グローバルデータ thread. Its values
            ' are listed as Name/Value pairs in key order.
            If mDataBasicSet.Thread("グローバルデータ") IsNot Nothing Then
                Dim wkGlobalDataList As DataClass = wkTemplate.CreateThread("GlobalDataList")
                With mDataBasicSet.Thread("グローバルデータ")
                    For Each wkKey As String In .Key
                        Dim wkGlobalData As DataClass = wkGlobalDataList.CreateThread("")
                        wkGlobalData.AddData(wkKey, "Name")
                        wkGlobalData.AddData(.DataValue(wkKey), "Value")
                    Next
                End With
            End If

            ' When the top folder is missing, writeHtml returns before opening the output file. No
            ' report is written, and SetFolderTreeData has already cleared the status.
            If chkFolder.Checked = False Then
                If Me.SetFolderTreeData(wkHtmlTemplate.Data) = False Then
                    Exit Sub
                End If
            End If

            ' Append is False, so an existing output file is overwritten. Using closes the writer
            ' even when Entry throws, and the exception then reaches the Catch below.
            Using wkStreamWriter As New StreamWriter(txtOutputFilePath.Text, False, System.Text.Encoding.GetEncoding("utf-8"))
                wkHtmlTemplate.Entry(wkStreamWriter)
            End Using

            ' Invoke runs the status update on the form's own thread.
            Me.Invoke(Sub()
                          lblStatus.Text = txtOutputFilePath.Text + "に出力しました。"
                      End Sub)
        Catch ex As Exception
            ' Any failure in reading, parsing, building or writing ends here. The exception
            ' message is appended to the fixed error text.
            Me.Invoke(Sub()
                          MessageBoxEx.Show(Me, "設定HTML出力でエラーが発生しました。" + ex.Message, "文書くんツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                      End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' The value aValueKey of the flat thread aPath of an ini set; "" when either is missing.
    ''' </summary>
    Private Function IniValue(aSet As DataClass, aPath As String, aValueKey As String) As String
        If aSet.Thread(aPath) Is Nothing Then Return ""
        Return aSet.Thread(aPath).DataValue(aValueKey)
    End Function

    ''' <summary>
    ''' One Name/Value entry per value of aSource, the values of its threads named "thread\key".
    ''' </summary>
    Private Sub AddIniDetails(aList As DataClass, aSource As DataClass, aPrefix As String)
        ' A key that names a thread is descended with the key added to the prefix, so nested
        ' values are flattened depth-first. For example, value "Size" inside thread "Opt" becomes
        ' Name "Opt\Size".
        For Each wkKey As String In aSource.Key
            If aSource.Thread(wkKey) IsNot Nothing Then
                AddIniDetails(aList, aSource.Thread(wkKey), aPrefix & wkKey & "\")
            Else
                Dim wkDetail As DataClass = aList.CreateThread("")
                wkDetail.AddData(aPrefix & wkKey, "Name")
                wkDetail.AddData(aSource.DataValue(wkKey), "Value")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds FolderTree to the report: the folders under the top folder (the input file's own folder
    ''' when the box is blank) with the settings files found in each. A top folder that does not
    ''' exist is reported and gives False.
    ''' </summary>
    Private Function SetFolderTreeData(aTemplate As DataClass) As Boolean
        Dim wkTopFolder As String = txtTopFolderPath.Text.Trim()
        ' GetFullPath resolves a relative ini path against the current directory before its folder
        ' is taken.
        If wkTopFolder = "" Then wkTopFolder = Path.GetDirectoryName(Path.GetFullPath(txtIniFilePath.Text))
        If Not Directory.Exists(wkTopFolder) Then
            Me.Invoke(Sub()
                          MessageBoxEx.Show(Me, "トップフォルダが存在しません。" & Environment.NewLine & wkTopFolder, "DocumentToolOfeDocArrangement", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                          lblStatus.Text = ""
                      End Sub)
            Return False
        End If
        aTemplate.AddData(wkTopFolder, "TopFolder")
        ' FolderTree holds a single entry for the top folder, and AddFolder fills it recursively.
        AddFolder(aTemplate.CreateThread("FolderTree").CreateThread(""), wkTopFolder)
        Return True
    End Function

    Private Sub AddFolder(aFolder As DataClass, aPath As String)
        ' Trimming a trailing separator keeps the name from coming out empty: "C:\Docs\" gives
        ' Name "Docs".
        aFolder.AddData(Path.GetFileName(aPath.TrimEnd(Path.DirectorySeparatorChar)), "Name")
        aFolder.AddData(aPath, "Path")
        Dim wkFileList As DataClass = aFolder.CreateThread("FileList")
        ' Only these two file names are checked, in this fixed order. FileList is still created
        ' when neither exists, so every folder entry has one.
        For Each wkName As String In {"priroRoArrangement.ini", "priroRoArrangement2.db"}
            If File.Exists(Path.Combine(aPath, wkName)) Then wkFileList.CreateThread("").AddData(wkName, "Name")
        Next
        Dim wkSubFolders As DataClass = aFolder.CreateThread("FolderTree")
        Dim wkDirectories As String() = Directory.GetDirectories(aPath)
        ' The ordinal case-insensitive sort fixes the report order regardless of the order
        ' GetDirectories returns. An exception from GetDirectories propagates to writeHtml's
        ' Catch.
        Array.Sort(wkDirectories, StringComparer.OrdinalIgnoreCase)
        For Each wkDirectory As String In wkDirectories
            ' Each recursion adds a nested FolderTree, so the report's nesting follows the folder
            ' depth on disk.
            AddFolder(wkSubFolders.CreateThread(""), wkDirectory)
        Next
    End Sub

End Class
