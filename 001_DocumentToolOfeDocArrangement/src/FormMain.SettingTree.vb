' Walks a hierarchical settings store (TreeDBClass) recursively and copies it into in-memory
' DataClass containers. ReadSetting handles folder and setting nodes: each setting node becomes a
' numbered entry in a flat template list, with its description, error handling, log and local data
' details. Its child procedures are then read by ReadProcedure into that entry's own ProcList and
' ProcListTree. Folder nodes that carry a data list or a set hidden flag get a numbered entry in a
' separate folder list. Both methods also build a parallel tree that mirrors the node hierarchy,
' and they pass their counters ByRef so numbering continues through the recursion in depth-first
' order.
Imports System.Data.SQLite
Imports DocumentToolOfeDocArrangement.BelvoRo.VB

Partial Public Class FormMain
    Inherits Form

    ' *******************************************************************
    '  設定値読込(単一シート分)
    '
    '  機能：指定されたシートから設定値を読み込み、メモリーに格納する
    '
    '     i          : (I/O) メモリー格納位置ポインタ
    '     template   : (I/O) メモリー格納位置
    '     templateTree: (I/O) フォルダ情報メモリー格納位置
    '     wkTreeDb   : (I)   読込Sheet
    '     folderNo:  : (I/O) フォルダ通し番号
    '     folderTemplate: (I/O) フォルダ情報メモリー格納位置
    '     folderPath: (I)   フォルダパス
    ' *******************************************************************
    Private Sub ReadSetting(ByRef i As Integer,
                            template As DataClass,
                            templateTree As DataClass,
                            wkTreeDb As TreeDBClass,
                            ByRef folderNo As Integer,
                            folderTemplate As DataClass,
                            folderPath As String
                            )

        ' Reassigned for each setting node and only used within that iteration. Folder nodes leave
        ' it untouched.
        Dim thread As DataClass = Nothing

        ' The order of Keys decides numbering order. Entries that are not Thread data, or whose
        ' ThreadType is not "Node", are skipped together with everything beneath them.
        For Each wKey As String In wkTreeDb.Keys

            ' 処理スレッドのみを対象にする
            If wkTreeDb.DataType(wKey) = TreeDBClass.eDataType.Thread AndAlso
                wkTreeDb.Thread(wKey).DataValue("ThreadType") = "Node" Then
                ' スレッド名保持
                Dim wName As String = wkTreeDb.Thread(wKey).DataValue("Text")
                ' タグ
                Dim wTag As String = wkTreeDb.Thread(wKey).DataValue("Tag")

                ' Folder nodes get no entry in the flat template list and do not advance i, so
                ' only setting nodes are numbered there.
                If wTag <> "FolderType" Then
                    '
                    ' 処理スレッド
                    ' 処理スレッドIDにより書式処理分け
                    '
                    thread = template.CreateThread(i)
                    '
                    thread.AddData(wName, "Name")

                    ' 説明
                    Dim wTxtBatchDescription As String =
                        wkTreeDb.Thread(wKey).Thread("BatchType").Thread("txtBatchDescription").DataValue("Text")

                    ' A non-empty description adds the flag "1" plus the text. An empty one adds
                    ' neither, so consumers can test the Description flag alone.
                    If wTxtBatchDescription <> "" Then
                        thread.AddData("1", "Description")
                        thread.AddData(wTxtBatchDescription, "txtBatchDescription")
                    End If

                    ' エラー処理
                    Dim wTxtBatchErrorProc As String =
                        wkTreeDb.Thread(wKey).Thread("BatchType").Thread("txtBatchErrorProc").DataValue("Text")

                    ' Uses the same flag-plus-text pattern as the description: nothing is stored
                    ' when the error handling text is empty.
                    If wTxtBatchErrorProc <> "" Then
                        thread.AddData("1", "ErrorProc")
                        thread.AddData(wTxtBatchErrorProc, "txtBatchErrorProc")
                    End If

                    ' 実行ログ制御
                    Dim wCboBatchLog As String =
                        wkTreeDb.Thread(wKey).Thread("BatchType").Thread("cboBatchLog").DataValue("SelectedValue")

                    ' BatchLog is stored whatever its value, even empty. The file names and write
                    ' mode below are added only when it equals "OutLog".
                    thread.AddData(wCboBatchLog, "BatchLog")

                    ' ログファイル書き込み制御
                    ' 書込ファイル
                    If wCboBatchLog = "OutLog" Then
                        ' Caches the BatchType subtree, which all log settings below are read
                        ' from.
                        Dim batchType As TreeDBClass = wkTreeDb.Thread(wKey).Thread("BatchType")

                        thread.AddData(batchType.Thread("txtBatchLogFile").DataValue("Text"), "txtBatchLogFile")
                        thread.AddData(batchType.Thread("txtBatchErrLogFile").DataValue("Text"), "txtBatchErrLogFile")
                        ' File names and character set are copied as stored, with no validation.
                        thread.AddData(batchType.Thread("cboBatchLogCharSet").DataValue("SelectedValue"), "cboBatchLogCharSet")
                        'ファイル出力種別
                        If batchType.Thread("rdoBatchLogAppend").DataValue("Checked") = "True" Then
                            ' Checked is compared as the string "True", so any other value,
                            ' including an empty one, falls through to the cyclic branch.
                            Dim wCboLogAppendType As String =
                                batchType.Thread("cboBatchLogAppendType").DataValue("SelectedValue")

                            ' The replacements build a readable label, e.g. "Month" becomes "月単位"
                            ' and the stored LogType is "追加書き込み (月単位)". Replace works on
                            ' substrings, so any occurrence of these words is translated.
                            wCboLogAppendType = wCboLogAppendType.Replace("Day", "日単位")
                            wCboLogAppendType = wCboLogAppendType.Replace("Month", "月単位")
                            wCboLogAppendType = wCboLogAppendType.Replace("Year", "年単位")

                            thread.AddData(
                                String.Format(
                                    "追加書き込み ({0})",
                                    wCboLogAppendType
                                ),
                                "LogType"
                            )
                        Else
                            ' The maximum line count is inserted as raw text, e.g. "500" gives
                            ' "サイクリック書き込み (最大行数500行)". An empty value still produces the label.
                            thread.AddData(
                                String.Format(
                                    "サイクリック書き込み (最大行数{0}行)",
                                    batchType.Thread("txtBatchLogCyclicMax").DataValue("Text")
                                ),
                                "LogType"
                            )
                        End If
                    End If

                    ' ローカルデータ定義一覧
                    Dim index As Integer = 1
                    ' The path is relative to the BatchType subtree. Each key under it is one list
                    ' item's name, and its value sits under that key's SubItem node.
                    Dim setPath As String = "\livLocalDataList\ListViewItem\"

                    ' ローカルデータノードが存在している場合、処理スレッドのデータを作成する
                    If wkTreeDb.Thread(wKey).Thread("BatchType").ExistsOfPath(setPath) = True Then
                        ' LocalDataList is created only when the path exists, so a missing node
                        ' means the setting has no local data list at all.
                        Dim localDataListThread As DataClass = thread.CreateThread("LocalDataList")
                        For Each KeyData As String In wkTreeDb.Thread(wKey).Thread("BatchType").ThreadOfPath(setPath).Keys
                            ' The index restarts at 1 for each setting node, so items are numbered
                            ' 1, 2, 3 in key order.
                            Dim detailThread As DataClass = localDataListThread.CreateThread(index)
                            detailThread.AddData(KeyData, "Name")

                            Dim setPath2 As String = setPath & KeyData & "\SubItem\"
                            ' For key "A" the lookup path is
                            ' "\livLocalDataList\ListViewItem\A\SubItem\", and its "String" value
                            ' becomes Value.
                            detailThread.AddData(wkTreeDb.Thread(wKey).Thread("BatchType").ThreadOfPath(setPath2).DataValue("String"), "Value")

                            index += 1
                        Next
                    End If

                    ' i advances before the procedures are read. Procedures use their own counter
                    ' j, so their numbering restarts at 1 for every setting.
                    i = i + 1
                    Dim j As Integer = 1
                    ' ProcList receives the flat numbered procedures and ProcListTree their
                    ' hierarchy. Both are children of this setting's entry, and j is discarded
                    ' afterwards.
                    ReadProcedure(j, thread.CreateThread("ProcList"), thread.CreateThread("ProcListTree"), wkTreeDb.Thread(wKey)) ' 子プロシージャー検索
                End If

                '
                ' 処理スレッドを検索し設定値を格納
                '
                Dim templateWork As DataClass = templateTree.CreateThread("")
                ' Every accepted node, folder or setting, gets a tree entry under the caller's
                ' templateTree. Its Type tells consumers which kind it is.
                With templateWork
                    ' スレッド名の書式設定
                    .AddData(wName, "Name")

                    If wTag = "FolderType" Then
                        .AddData("Folder", "Type")
                    Else
                        .AddData("Setting", "Type")
                    End If
                End With

                ' スレッドタグを判断
                ' タグがフォルダーの場合処理を実施
                If wTag = "FolderType" Then

                    ' フォルダー名称,最上層のノードは削除しているため親のフォルダ名称のみ保存しておく
                    Dim folderNodeName As String = folderPath & "\" & wName

                    ' フォルダ情報が存在している場合、フォルダ情報を作成する
                    ' すべてのテキストボックスが空の場合、フォルダ情報は作成しない
                    Dim setPath As String = "\livFolderDataList\ListViewItem\"
                    ' Stays False when the node has no FolderType subtree.
                    Dim hasFolderList As Boolean = False

                    ' Both flags default to the string "False" and are later compared as strings,
                    ' so a missing checkbox counts as not hidden.
                    Dim hiddenToolbar As String = "False"
                    Dim hiddenSchedule As String = "False"

                    ' タグがフォルダーの場合は、ノードタグ(\tree\Nodes_?\Tag)を取得
                    If wkTreeDb.Thread(wKey).Exists("FolderType") Then
                        Dim folderType As TreeDBClass = wkTreeDb.Thread(wKey).Thread("FolderType")
                        ' True only if the data list path exists under FolderType.
                        hasFolderList = folderType.ExistsOfPath(setPath)

                        ' ツールバー情報
                        If folderType.Exists("chkFolderHiddenToolbar") = True Then
                            ' The raw Checked string is kept. Only the exact value "True" later
                            ' triggers a folder entry.
                            hiddenToolbar = folderType.Thread("chkFolderHiddenToolbar").DataValue("Checked")
                        End If

                        ' スクジュール情報
                        If folderType.Exists("chkFolderHiddenSchedule") = True Then
                            ' Read the same way as the toolbar flag.
                            hiddenSchedule = folderType.Thread("chkFolderHiddenSchedule").DataValue("Checked")
                        End If
                    End If

                    ' A folder entry is made only if a data list exists or either flag is "True".
                    ' For example, with no list but the toolbar flag "True", an entry without
                    ' FolderDataList is created.
                    If hasFolderList OrElse hiddenToolbar = "True" OrElse hiddenSchedule = "True" Then
                        ' Keyed by folderNo, which is shared ByRef across the whole recursion, so
                        ' numbers are unique across all nesting levels.
                        Dim folderThread As DataClass = folderTemplate.CreateThread(folderNo)

                        ' The number is also stored as data, so consumers can read it without the
                        ' key.
                        folderThread.AddData(folderNo, "No")
                        folderThread.AddData(wName, "Name")
                        ' The path accumulates through the recursion, e.g. a folderPath of "\A"
                        ' and a name of "B" give "\A\B".
                        folderThread.AddData(folderNodeName, "Path")
                        folderThread.AddData(hiddenToolbar, "HiddenToolbar")
                        folderThread.AddData(hiddenSchedule, "HiddenSchedule")

                        If hasFolderList = True Then
                            ' Item numbering restarts at 1 for each folder.
                            Dim detail As Integer = 1
                            Dim detailThread As DataClass = folderThread.CreateThread("FolderDataList")
                            For Each KeyData As String In wkTreeDb.Thread(wKey).Thread("FolderType").ThreadOfPath(setPath).Keys
                                Dim setFolderThread As DataClass = detailThread.CreateThread(detail)

                                setFolderThread.AddData(KeyData, "Name")

                                Dim setPath2 As String = setPath & KeyData & "\SubItem\"
                                ' Built the same way as the local data list: the key's SubItem
                                ' "String" value becomes Value.
                                setFolderThread.AddData(wkTreeDb.Thread(wKey).Thread("FolderType").ThreadOfPath(setPath2).DataValue("String"), "Value")

                                detail += 1
                            Next
                        End If

                        ' HasFolderInfo and FolderNo link the tree entry to its entry in the
                        ' folder list.
                        templateWork.AddData("1", "HasFolderInfo")
                        templateWork.AddData(folderNo, "FolderNo")

                        ' The counter advances only after linking, so folders without folder info
                        ' never use up a number.
                        folderNo = folderNo + 1
                    Else
                        ' No FolderNo is added in this case, so consumers must check HasFolderInfo
                        ' first.
                        templateWork.AddData("0", "HasFolderInfo")
                    End If

                    ' Recursion happens only for folders. Settings in nested folders share the
                    ' same template list and counters, so their numbering continues, while their
                    ' tree entries go under this folder's SettingListTree.
                    ReadSetting(i, template, templateWork.CreateThread("SettingListTree"), wkTreeDb.Thread(wKey), folderNo, folderTemplate, folderNodeName)

                End If
            End If
        Next

    End Sub

    ' *******************************************************************
    '  設定値読込(単一プロシージャー分)
    '
    '  機能：指定されたプロシージャーから設定値を読み込み、メモリーに格納する
    '
    '     i          : (I/O) メモリー格納位置ポインタ
    '     template   : (I) メモリー格納位置
    '     templateTree: (I) ツリービューメモリー格納位置
    '     wkTreeDb   : (I)   読込Sheet
    ' *******************************************************************
    Private Sub ReadProcedure(ByRef i As Integer, template As DataClass, templateTree As DataClass, wkTreeDb As TreeDBClass)

        ' 指定されたシートから、すべてのプロシージャ設定読み込みを実施
        Dim thread As DataClass = Nothing

        ' Uses the same filter as ReadSetting: only Thread entries whose ThreadType is "Node" are
        ' read, and skipped entries hide their descendants.
        For Each wKey As String In wkTreeDb.Keys

            ' 処理スレッドのみを対象にする
            If wkTreeDb.DataType(wKey) = TreeDBClass.eDataType.Thread AndAlso
                wkTreeDb.Thread(wKey).DataValue("ThreadType") = "Node" Then
                ' スレッド名保持
                Dim wName As String = wkTreeDb.Thread(wKey).DataValue("Text")
                ' タグ
                Dim wTag As String = wkTreeDb.Thread(wKey).DataValue("Tag")

                '
                ' 処理スレッドID
                '
                thread = template.CreateThread(i)
                '
                thread.AddData(wName, "Name")
                ' The title text and icon are both derived from the tag. The tag itself is also
                ' kept as ProcType.
                thread.AddData(GetProcTitleSubText(wTag), "ProcTitleSubText") ' 文字列抽出（ロード）
                thread.AddData(GetIconText(wTag), "ProcIcon")                 ' 文字列抽出（アイコン種別）
                thread.AddData(wTag, "ProcType")

                ' Each handler receives the procedure's entry and the subtree named after its tag.
                ' A tag not listed here still keeps the common fields. Move and copy share one
                ' handler and differ only by ProcType.
                Select Case wTag
                    Case "HomeType"
                        HomeProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "SequentialNumberListType"
                        SequentialNumberListProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "SequentialNumberType"
                        SequentialNumberProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "DatabaseListType"
                        DatabaseListProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "DatabaseType"
                        DatabaseProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "MailServerListType"
                        MailServerListProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "MailServerType"
                        MailServerProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "BatchListType"
                        BatchListProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "BatchType"
                        BatchProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "LoopFileType"
                        LoopFileProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "LoopTextType"
                        LoopTextProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "LoopRecordType"
                        LoopRecordProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "LoopType"
                        LoopProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "LoopProcessType"
                        LoopProcessProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "LoopXdwPageType"
                        LoopXdwPageProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "LoopXdwAnnotationType"
                        LoopXdwAnnotationProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "CommandType"
                        CommandProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "CreateFolderType"
                        CreateFolderProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "ConvertPdfType"
                        ConvertPdfProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "CommentType"
                        CommentProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "MacroType"
                        MacroProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "ReadTextType"
                        ReadTextProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "WriteTextOpenType"
                        WriteTextOpenProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "WriteTextType"
                        WriteTextProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "WriteTextCloseType"
                        WriteTextCloseProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "ExecuteSqlType"
                        ExecuteSqlProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "DbConnectType"
                        DbConnectProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "IfType"
                        IfProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "SearchFileType"
                        SearchFileProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "SearchProcessType"
                        SearchProcessProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "ArchiveType"
                        ArchiveProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "OpenXdwType"
                        OpenXdwProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "CloseXdwType"
                        CloseXdwProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "XdwGetAnnotationType"
                        XdwGetAnnotationProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "FileMoveType"
                        FileMoveCopyProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "FileCopyType"
                        FileMoveCopyProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "DeleteFileType"
                        DeleteFileProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "FolderType"
                        FolderProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "PasteAnnoTextType"
                        PasteAnnoTextProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "PasteAnnoQrType"
                        PasteAnnoQrProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "PasteAnnoImageType"
                        PasteAnnoImageProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "PasteAnnoRectType"
                        PasteAnnoRectProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "PasteAnnoStraightLineType"
                        ' 本処理追加
                        PasteAnnoStraightLineProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "PrintXdwType"
                        PrintXdwProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "ImagingXdwType"
                        ImagingXdwProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "DecodeQrType"
                        DecodeQrProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "DecodeQr2Type"
                        DecodeQr2Proc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "OcrType"
                        OcrProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                    Case "ConvertXdwType"
                        ConvertXdwProc(thread, wkTreeDb.Thread(wKey).Thread(wTag))
                End Select

                ' i is shared ByRef through the recursion, so procedures get depth-first preorder
                ' numbers. For example, a parent gets 1, its two children 2 and 3, and the
                ' parent's next sibling 4.
                i = i + 1
                ' The tree entry holds only the name and icon. All details stay in the flat list
                ' entry.
                Dim templateWork As DataClass = templateTree.CreateThread("")
                With templateWork
                    ' スレッド名の書式設定
                    .AddData(wName, "Name")
                    .AddData(GetIconText(wTag), "IconType")
                End With

                ' Recurses into every procedure, even ones without children, where the loop simply
                ' finds no nodes. Nested procedures join the same flat list, while their tree
                ' entries go under this entry's ProcListTree.
                ReadProcedure(i, template, templateWork.CreateThread("ProcListTree"), wkTreeDb.Thread(wKey))

            End If

        Next

    End Sub

End Class
