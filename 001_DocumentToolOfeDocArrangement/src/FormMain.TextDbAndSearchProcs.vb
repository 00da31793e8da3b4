' Copies the saved settings of individual processing steps from a TreeDBClass settings tree into a
' flat DataClass template, with one method per step type. The step types are PDF conversion, text
' read and write, SQL, loops, file and process search, archiving, annotations and file deletion.
' Each method reads control-state nodes by control name: the Text value for text boxes and the
' Checked value for check boxes and radio buttons, while combo boxes go through GetComboText. Each
' value is written with AddData(value, key) under that same control name, and list views are
' copied row by row into entries under List. Nodes that only some setting layouts contain are
' guarded by Exists checks, or by IsSettingVersionAtLeast, which compares against the class field
' mA2SettingVersion. CreateComboTextMap rebuilds the shared fields mComboTextMap and mColorTextMap
' from a tree database.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' PDF変換
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub ConvertPdfProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' The two version blocks are independent Ifs, not ElseIf: chkConvertPdfDpi marks the older
        ' layout and txtConvertPdfRename the newer one, so a setting holding both markers runs
        ' both blocks, and txtConvertPdfDpi, cboConvertPdfTargetFile and txtConvertPdfTargetFile
        ' are then added by each block under the same names.
        With aSetting
            '**** Version 2.4.6以前用 ****
            If .Exists("chkConvertPdfDpi") Then
                ' AddData takes the value first and the destination key second; every key here
                ' equals the source control name, so each value ends up under the name of the
                ' control it came from.
                aTemplate.AddData(.Thread("chkConvertPdfDpi").DataValue("Checked"), "chkConvertPdfDpi")                'DPI指定-チェック
                aTemplate.AddData(.Thread("txtConvertPdfDpi").DataValue("Text"), "txtConvertPdfDpi")                      'DPI
                ' Combo boxes are passed to GetComboText together with their control name instead
                ' of being read with DataValue.
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfPageDirection"), "cboConvertPdfPageDirection"), "cboConvertPdfPageDirection")  '変換ページ
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfPageSize"), "cboConvertPdfPageSize"), "cboConvertPdfPageSize")  '用紙サイズ
                aTemplate.AddData(.Thread("chkConvertPdfPageSize").DataValue("Checked"), "chkConvertPdfPageSize")      '用紙サイズ指定-チェック
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfTargetFile"), "cboConvertPdfTargetFile"), "cboConvertPdfTargetFile")  '出力対象
                aTemplate.AddData(.Thread("txtConvertPdfTargetFile").DataValue("Text"), "txtConvertPdfTargetFile")        '出力後ファイル
                aTemplate.AddData(.Thread("txtConvertPdfOutputFile").DataValue("Text"), "txtConvertPdfOutputFile")        '出力文字列(複数時連結文字)
            End If

            '**** Version 2.5.0以降 ****
            If .Exists("txtConvertPdfRename") Then
                ' Written only in the newer-layout branch, so the presence of a ConvertPdfVersion
                ' entry in aTemplate is what separates newer-layout output from older-layout
                ' output.
                aTemplate.AddData("2.5.0以降", "ConvertPdfVersion")
                aTemplate.AddData(.Thread("chkConvertPdfSetFileNameToUserData").DataValue("Checked"), "chkConvertPdfSetFileNameToUserData") 'PDFのファイル名をPDFのユーザー設定データに書き込む
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfOverlap"), "cboConvertPdfOverlap"), "cboConvertPdfOverlap")  '既定ファイル重複時
                aTemplate.AddData(.Thread("txtConvertPdfRename").DataValue("Text"), "txtConvertPdfRename")                'ファイル名フォーマット
                aTemplate.AddData(.Thread("chkConvertPdfRename").DataValue("Checked"), "chkConvertPdfRename")             'ファイル名フォーマット指定
                aTemplate.AddData(.Thread("chkConvertPdfBeforePdfToImageAntiAliasingPath").DataValue("Checked"), "chkConvertPdfBeforePdfToImageAntiAliasingPath") 'アンチエリアシング-パス
                aTemplate.AddData(.Thread("chkConvertPdfBeforePdfToImageAntiAliasingImage").DataValue("Checked"), "chkConvertPdfBeforePdfToImageAntiAliasingImage")  'アンチエリアシング-イメージ
                aTemplate.AddData(.Thread("chkConvertPdfBeforePdfToImageAntiAliasingText").DataValue("Checked"), "chkConvertPdfBeforePdfToImageAntiAliasingText")     'アンチエリアシング-テキスト
                ' The text-layer node can be missing even when the newer layout applies; then the
                ' literal "False" is written, so this key is always present whenever this branch
                ' runs.
                aTemplate.AddData(If(.Exists("chkConvertPdfTextLayer"), .Thread("chkConvertPdfTextLayer").DataValue("Checked"), "False"), "chkConvertPdfTextLayer")    '再構成PDFにテキスト画層を追加する
                aTemplate.AddData(.Thread("txtConvertPdfSizeFile").DataValue("Text"), "txtConvertPdfSizeFile")            '変換前ファイルサイズ確認対象ファイル
                aTemplate.AddData(.Thread("chkConvertPdfSizeFile").DataValue("Checked"), "chkConvertPdfSizeFile")         '変換前ファイルサイズ確認指定
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfSizeSelect"), "cboConvertPdfSizeSelect"), "cboConvertPdfSizeSelect")  '変換パターン
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfSizePattern"), "cboConvertPdfSizePattern"), "cboConvertPdfSizePattern")  '変換
                ' Stores the raw SelectedValue next to the text from GetComboText, under a key
                ' with a _SelectedValue suffix, so both forms of the size pattern are available in
                ' the template.
                aTemplate.AddData(.Thread("cboConvertPdfSizePattern").DataValue("SelectedValue"), "cboConvertPdfSizePattern_SelectedValue")
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfColorReduction"), "cboConvertPdfColorReduction"), "cboConvertPdfColorReduction")  '色数
                aTemplate.AddData(.Thread("txtConvertPdfDpi").DataValue("Text"), "txtConvertPdfDpi")                      'DPI
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfDpi"), "cboConvertPdfDpi"), "cboConvertPdfDpi")      'カラーモード
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfCompress"), "cboConvertPdfCompress"), "cboConvertPdfCompress") '圧縮
                aTemplate.AddData(.Thread("txtConvertPdfToFolder").DataValue("Text"), "txtConvertPdfToFolder")            '変換先フォルダ
                aTemplate.AddData(.Thread("txtConvertPdfTargetFile").DataValue("Text"), "txtConvertPdfTargetFile")        'ファイル名(単一または複数の場合)
                aTemplate.AddData(GetComboText(.Thread("cboConvertPdfTargetFile"), "cboConvertPdfTargetFile"), "cboConvertPdfTargetFile") 'ファイル名(複数の場合)
            End If
        End With
    End Sub

    ''' <summary>
    ''' テキスト読み込み
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub ReadTextProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Copies the text-reading step: the plain values first, then the skip-condition list view.
        With aSetting
            '入力ファイル
            aTemplate.AddData(.Thread("txtReadTextInputFile").DataValue("Text"), "txtReadTextInputFile")
            'ファイル形式
            aTemplate.AddData(GetComboText(.Thread("cboReadTextFileType"), "cboReadTextFileType"), "cboReadTextFileType")
            '読込文字コード
            aTemplate.AddData(GetComboText(.Thread("cboReadTextEncoding"), "cboReadTextEncoding"), "cboReadTextEncoding")
            '見出し行
            aTemplate.AddData(.Thread("txtReadTextHeaderLine").DataValue("Text"), "txtReadTextHeaderLine")
            'データ開始行
            aTemplate.AddData(.Thread("txtReadTextDataLine").DataValue("Text"), "txtReadTextDataLine")
            '閉じ桁処理区分
            aTemplate.AddData(GetComboText(.Thread("cboReadTextQuartProcType"), "cboReadTextQuartProcType"), "cboReadTextQuartProcType")
            '区切り文字チェック
            aTemplate.AddData(.Thread("chkReadTextSeparateCheck").DataValue("Checked"), "chkReadTextSeparateCheck")
            '区切り文字カウント数
            aTemplate.AddData(.Thread("txtReadTextSeparateCount").DataValue("Text"), "txtReadTextSeparateCount")
            'スキップ項目名(単一の場合のみ)
            aTemplate.AddData(.Thread("txtReadTextSkipItemName").DataValue("Text"), "txtReadTextSkipItemName")
            ' スキップ時動作
            aTemplate.AddData(GetComboText(.Thread("cboReadTextSkipBehavior"), "cboReadTextSkipBehavior"), "cboReadTextSkipBehavior")
            'リスト
            With .ThreadOfPath("\livReadTextSkipList\ListViewItem\")
                ' Iterates every item key under livReadTextSkipList\ListViewItem; an empty list
                ' view adds no List entries at all.
                For Each key In .Keys()
                    ' Each row is written into its own child created under List, holding the five
                    ' values of that row.
                    Dim lItem As BelvoRo.VB.DataClass = aTemplate.CreateThread("List").CreateThread("")
                    ' The first-column text is stored in SubItem under the item's own key, so it
                    ' is read with DataValue(key) and renamed to Text; the other columns use fixed
                    ' value names.
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue(key), "Text")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("ItemType"), "ItemType")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("Sign"), "Sign")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("Value"), "Value")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("Operation"), "Operation")
                Next
            End With
        End With
    End Sub

    ''' <summary>
    ''' テキストループ処理
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub LoopTextProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Loop over the lines of a text-read step: the referenced read step by its combo text,
        ' then error handling, then the optional end condition.
        With aSetting
            'テキスト読み込み処理
            aTemplate.AddData(GetComboText(.Thread("cboLoopTextReadTextOpenReference"), "cboLoopTextReadTextOpenReference"), "cboLoopTextReadTextOpenReference")
            'エラー時処理(バックグランド専用)
            aTemplate.AddData(.Thread("chkLoopTextErrCatch").DataValue("Checked"), "chkLoopTextErrCatch")
            ' The error-procedure text is copied whatever the state of chkLoopTextErrCatch; the
            ' two keys are written independently.
            aTemplate.AddData(.Thread("txtLoopTextErrorProc").DataValue("Text"), "txtLoopTextErrorProc")
            'ループ終了条件(ブレークポイントモードのみ追加 2.5.0)
            If .Exists("txtLoopTextUntil") Then
                aTemplate.AddData(.Thread("txtLoopTextUntil").DataValue("Text"), "txtLoopTextUntil")
            End If
        End With
    End Sub

    ''' <summary>
    ''' テキスト書込(開く)
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub WriteTextOpenProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' The two write-mode radio buttons are copied separately, each as its own Checked value,
        ' not merged into one mode entry.
        With aSetting
            'ファイルパス
            aTemplate.AddData(.Thread("txtWriteTextOpenFilePath").DataValue("Text"), "txtWriteTextOpenFilePath")
            '書込文字コード
            aTemplate.AddData(GetComboText(.Thread("cboWriteTextOpenEncoding"), "cboWriteTextOpenEncoding"), "cboWriteTextOpenEncoding")
            '書込モード-追記
            aTemplate.AddData(.Thread("rdoWriteTextOpenWriteModeAppend").DataValue("Checked"), "rdoWriteTextOpenWriteModeAppend")
            '書込モード-上書き
            aTemplate.AddData(.Thread("rdoWriteTextOpenWriteModeOverwrite").DataValue("Checked"), "rdoWriteTextOpenWriteModeOverwrite")
            'BOMを削除
            aTemplate.AddData(.Thread("chkWriteTextBom").DataValue("Checked"), "chkWriteTextBom")
            '改行コード選択
            aTemplate.AddData(GetComboText(.Thread("cboWriteTextNewLine"), "cboWriteTextNewLine"), "cboWriteTextNewLine")
        End With
    End Sub

    ''' <summary>
    ''' テキスト書込(書込)
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub WriteTextProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Only the reference to the open step and the output text are copied here; file path,
        ' encoding and line-ending choices are copied by WriteTextOpenProc.
        With aSetting
            'テキスト書込（開く）処理
            aTemplate.AddData(GetComboText(.Thread("cboWriteTextOpenReference"), "cboWriteTextOpenReference"), "cboWriteTextOpenReference")
            '読み込みテキスト
            aTemplate.AddData(.Thread("txtWriteTextOutputText").DataValue("Text"), "txtWriteTextOutputText")
        End With
    End Sub

    ''' <summary>
    ''' テキスト書込(閉じる)
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub WriteTextCloseProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Copies only the combo naming the write-open step that this close step refers to.
        With aSetting
            'テキスト書込（開く）処理
            aTemplate.AddData(GetComboText(.Thread("cboWriteTextCloseOpenReference"), "cboWriteTextCloseOpenReference"), "cboWriteTextCloseOpenReference")
        End With
    End Sub

    ''' <summary>
    ''' SQL実行
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub ExecuteSqlProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Target database, SQL text and the result-as-SQL flag are copied as they stand; the SQL
        ' text is not parsed or checked here.
        With aSetting
            '対象データベース
            aTemplate.AddData(GetComboText(.Thread("cboExecuteSqlTargetDb"), "cboExecuteSqlTargetDb"), "cboExecuteSqlTargetDb")
            'SQL
            aTemplate.AddData(.Thread("txtExecuteSqlSql").DataValue("Text"), "txtExecuteSqlSql")
            '実行結果をSQL文で取得
            aTemplate.AddData(.Thread("chkExecuteSqlResultSql").DataValue("Checked"), "chkExecuteSqlResultSql")
        End With
    End Sub

    ''' <summary>
    ''' SQL繰り返し処理
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub LoopRecordProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Same shape as the other loop methods: reference combo, error-catch flag, error
        ' procedure, then the optional end condition.
        With aSetting
            'SQL実行処理
            aTemplate.AddData(GetComboText(.Thread("cboLoopRecordExecuteSqlReference"), "cboLoopRecordExecuteSqlReference"), "cboLoopRecordExecuteSqlReference")
            'エラー時処理(バックグランド専用)
            aTemplate.AddData(.Thread("chkLoopRecordErrCatch").DataValue("Checked"), "chkLoopRecordErrCatch")
            aTemplate.AddData(.Thread("txtLoopRecordErrorProc").DataValue("Text"), "txtLoopRecordErrorProc")
            'ループ終了条件(ブレークポイントモードのみ追加 2.5.0)
            If .Exists("txtLoopRecordUntil") Then
                ' Reached only for settings that have a txtLoopRecordUntil node; otherwise no key
                ' is written.
                aTemplate.AddData(.Thread("txtLoopRecordUntil").DataValue("Text"), "txtLoopRecordUntil")
            End If
        End With
    End Sub

    ''' <summary>
    ''' データベース接続
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub DbConnectProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Copies the connection reference and whether a transaction is started on connect.
        With aSetting
            'データベース接続処理
            aTemplate.AddData(GetComboText(.Thread("cboDbConnectDbReference"), "cboDbConnectDbReference"), "cboDbConnectDbReference")
            'トランザクション
            aTemplate.AddData(.Thread("chkDbConnectTransactionStart").DataValue("Checked"), "chkDbConnectTransactionStart")
        End With
    End Sub

    ''' <summary>
    ''' 繰り返し処理
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub LoopProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' The loop-mode combo and the free condition text are copied before the error-handling and
        ' end-condition keys shared with the other loops.
        With aSetting
            '繰り返しモード
            aTemplate.AddData(GetComboText(.Thread("cboLoopMode"), "cboLoopMode"), "cboLoopMode")
            '条件
            aTemplate.AddData(.Thread("txtLoopCondition").DataValue("Text"), "txtLoopCondition")
            'エラー時処理(バックグランド専用)
            aTemplate.AddData(.Thread("chkLoopErrCatch").DataValue("Checked"), "chkLoopErrCatch")
            aTemplate.AddData(.Thread("txtLoopErrorProc").DataValue("Text"), "txtLoopErrorProc")
            'ループ終了条件(ブレークポイントモードのみ追加 2.5.0)
            If .Exists("txtLoopUntil") Then
                ' Reached only for settings that have a txtLoopUntil node.
                aTemplate.AddData(.Thread("txtLoopUntil").DataValue("Text"), "txtLoopUntil")
            End If
        End With
    End Sub

    ''' <summary>
    ''' [ファイル]ファイル検索
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub SearchFileProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Folder, name pattern, subfolder flag and two retry checks with their second counts are
        ' copied as raw strings; the seconds are not converted to numbers here.
        With aSetting
            aTemplate.AddData(.Thread("txtSearchFileFolder").DataValue("Text"), "txtSearchFileFolder")                'フォルダ
            aTemplate.AddData(.Thread("txtSearchFileFileName").DataValue("Text"), "txtSearchFileFileName")            'ファイル名
            aTemplate.AddData(.Thread("chkSearchFileUnderFolder").DataValue("Checked"), "chkSearchFileUnderFolder")   'ファイル名-下層のフォルダも対象とする
            aTemplate.AddData(.Thread("chkSearchFileOpenCheck").DataValue("Checked"), "chkSearchFileOpenCheck")         '開くチェックリトライ
            aTemplate.AddData(.Thread("txtSearchFileOpenCheckTime").DataValue("Text"), "txtSearchFileOpenCheckTime")   '秒間
            aTemplate.AddData(.Thread("chkSearchFileSizeCheck").DataValue("Checked"), "chkSearchFileSizeCheck")         'サイズチェックリトライ
            aTemplate.AddData(.Thread("txtSearchFileSizeCheckTime").DataValue("Text"), "txtSearchFileSizeCheckTime")   '秒間

            'フォルダリスト
            With .ThreadOfPath("\livSearchFileFolderList\ListViewItem\")
                ' Each row of livSearchFileFolderList becomes one List entry with Text, File and
                ' UnderFolder, the same three columns the archive target list starts with.
                For Each key In .Keys()
                    Dim lItem As BelvoRo.VB.DataClass = aTemplate.CreateThread("List").CreateThread("")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue(key), "Text")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("File"), "File")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("UnderFolder"), "UnderFolder")
                Next
            End With
        End With

    End Sub

    ''' <summary>
    ''' プロセス検索
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub SearchProcessProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' The node names use the spelling Prosess; keys must match it exactly, or Thread would
        ' look up different nodes.
        With aSetting
            'プロセスモジュール-比較条件
            aTemplate.AddData(GetComboText(.Thread("cboProsessModuleCompareMode"), "cboProsessModuleCompareMode"), "cboProsessModuleCompareMode")
            'プロセスモジュール-条件パス条件
            aTemplate.AddData(.Thread("txtProsessModuleCondition").DataValue("Text"), "txtProsessModuleCondition")
            'プロセスタイトル-比較条件
            aTemplate.AddData(GetComboText(.Thread("cboProsessTitleCompareMode"), "cboProsessTitleCompareMode"), "cboProsessTitleCompareMode")
            'プロセスタイトル-条件パス条件
            aTemplate.AddData(.Thread("txtProsessTitleCondition").DataValue("Text"), "txtProsessTitleCondition")
            '既存プロセスの利用条件
            aTemplate.AddData(GetComboText(.Thread("cboProsessCondition"), "cboProsessCondition"), "cboProsessCondition")

            '対象-条件合成
            If .Thread("txtProsessModuleCondition").DataValue("Text") <> "" OrElse .Thread("txtProsessTitleCondition").DataValue("Text") <> "" Then
                aTemplate.AddData("以下の条件で", "対象")
            Else
                aTemplate.AddData("全ての", "対象")
            End If
        End With
    End Sub

    ''' <summary>
    ''' プロセスループ
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub LoopProcessProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Same loop shape, referring to a process-search step.
        With aSetting
            'プロセス検索処理
            aTemplate.AddData(GetComboText(.Thread("cboLoopProcessProcessSearchReference"), "cboLoopProcessProcessSearchReference"), "cboLoopProcessProcessSearchReference")
            'エラー時処理(バックグランド専用)
            aTemplate.AddData(.Thread("chkLoopProcessErrCatch").DataValue("Checked"), "chkLoopProcessErrCatch")
            aTemplate.AddData(.Thread("txtLoopProcessErrorProc").DataValue("Text"), "txtLoopProcessErrorProc")
            'ループ終了条件(ブレークポイントモードのみ追加 2.5.0)
            If .Exists("txtLoopProcessUntil") Then
                ' Reached only for settings that have a txtLoopProcessUntil node.
                aTemplate.AddData(.Thread("txtLoopProcessUntil").DataValue("Text"), "txtLoopProcessUntil")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Compares mA2SettingVersion with aVersion part by part, splitting both on "." and reading
    ''' each part as an integer; returns True when the stored version is equal to or newer than
    ''' aVersion.
    ''' </summary>
    Private Function IsSettingVersionAtLeast(aVersion As String) As Boolean
        ' An empty stored version counts as older than every target, so callers treat settings of
        ' unknown version as old.
        If mA2SettingVersion = "" Then Return False
        Dim lCurrentParts As String() = mA2SettingVersion.Split("."c)
        Dim lTargetParts As String() = aVersion.Split("."c)
        ' Runs over the longer of the two part lists; a part missing on one side stays 0, so "2.6"
        ' against "2.6.0" compares equal and returns True.
        For i As Integer = 0 To System.Math.Max(lCurrentParts.Length, lTargetParts.Length) - 1
            Dim lCur As Integer = 0
            Dim lTgt As Integer = 0
            ' TryParse leaves 0 in lCur or lTgt when a part is not a number, so a part such as
            ' "14a" counts as 0 instead of throwing.
            If i < lCurrentParts.Length Then Integer.TryParse(lCurrentParts(i), lCur)
            If i < lTargetParts.Length Then Integer.TryParse(lTargetParts(i), lTgt)
            ' The first differing part decides: "2.7.0" against "2.6.14" returns True at the
            ' second part (7 > 6), and "2.6.13" against "2.6.14" returns False at the third part
            ' (13 < 14).
            If lCur > lTgt Then Return True
            If lCur < lTgt Then Return False
        Next
        ' Every part matched, so the stored version equals the target and counts as at least it.
        Return True
    End Function

    ''' <summary>
    ''' 圧縮(アーカイブ)
    ''' </summary>
    ''' <param name="aTemplate"></param>
    ''' <param name="aSetting"></param>
    ''' <remarks></remarks>
    Private Sub ArchiveProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Copies archive settings: the plain values, then two optional nodes, then the target list
        ' view.
        With aSetting
            '対象ファイル名
            aTemplate.AddData(.Thread("txtArchiveTargetFile").DataValue("Text"), "txtArchiveTargetFile")
            '対象フォルダ名
            aTemplate.AddData(.Thread("txtArchiveTargetFolder").DataValue("Text"), "txtArchiveTargetFolder")
            '1階層下のフォルダも対象とする
            aTemplate.AddData(.Thread("chkArchiveTargetLowerFolder").DataValue("Checked"), "chkArchiveTargetLowerFolder")
            '圧縮後ファイル名
            aTemplate.AddData(.Thread("txtArchiveSaveFile").DataValue("Text"), "txtArchiveSaveFile")
            '検索ファイルをログ出力する
            aTemplate.AddData(.Thread("chkArchiveFileWriteLog").DataValue("Checked"), "chkArchiveFileWriteLog")
            '空フォルダも圧縮する(2.7.2)
            aTemplate.AddData(.Thread("chkArchiveEmptyFolder").DataValue("Checked"), "chkArchiveEmptyFolder")
            '暗号化
            aTemplate.AddData(GetComboText(.Thread("cboArchiveEncryption"), "cboArchiveEncryption"), "cboArchiveEncryption")
            'パスワード
            aTemplate.AddData(.Thread("txtArchivePassword").DataValue("Text"), "txtArchivePassword")
            '圧縮ファイル名 / ファイル名エンコード(2.8.0)
            If .Exists("cboArchiveEncoding") Then
                ' The encoding combo exists only in some layouts; when it is absent no key is
                ' written.
                aTemplate.AddData(GetComboText(.Thread("cboArchiveEncoding"), "cboArchiveEncoding"), "cboArchiveEncoding")
            End If
            '高速モード / マルチスレッドで処理をする(2.6.13以前)
            If .Exists("chkArchiveMultiThread") AndAlso Not IsSettingVersionAtLeast("2.6.14") Then
                ' Written only when the node exists and the stored version is below 2.6.14 or
                ' empty. Example: "2.6.13" fails the check at 13 < 14, so the flag is copied;
                ' "2.7.0" passes, so an existing chkArchiveMultiThread node is skipped.
                aTemplate.AddData(.Thread("chkArchiveMultiThread").DataValue("Checked"), "chkArchiveMultiThread")
            End If
            '対象(複数項目)
            With .ThreadOfPath("\livArchiveTarget\ListViewItem\")
                ' Each archive target row becomes a List entry; beyond the file-search columns it
                ' also carries WithOutFile and, when present, WithOutSearchFolder.
                For Each lKey In .Keys()
                    Dim lItem As BelvoRo.VB.DataClass = aTemplate.CreateThread("List").CreateThread("")
                    lItem.AddData(.Thread(lKey).Thread("SubItem").DataValue(lKey), "Text")
                    lItem.AddData(.Thread(lKey).Thread("SubItem").DataValue("File"), "File")
                    lItem.AddData(.Thread(lKey).Thread("SubItem").DataValue("UnderFolder"), "UnderFolder")
                    lItem.AddData(.Thread(lKey).Thread("SubItem").DataValue("WithOutFile"), "WithOutFile")
                    ' WithOutSearchFolder is copied only if that row's SubItem has it; otherwise
                    ' the key is omitted rather than defaulted, so rows in one List can carry
                    ' different sets of keys.
                    If .Thread(lKey).Thread("SubItem").Exists("WithOutSearchFolder") Then lItem.AddData(.Thread(lKey).Thread("SubItem").DataValue("WithOutSearchFolder"), "WithOutSearchFolder")
                Next
            End With
        End With
    End Sub

    ''' <summary>
    ''' 注釈取得
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub XdwGetAnnotationProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Annotation retrieval: the open-document reference, page, type, filter controls and
        ' output options, followed by the condition list.
        With aSetting
            '利用中の図面
            aTemplate.AddData(GetComboText(.Thread("cboXdwGetAnnotationOpenReference"), "cboXdwGetAnnotationOpenReference"), "cboXdwGetAnnotationOpenReference")
            'ページ
            aTemplate.AddData(.Thread("txtXdwGetAnnotationPage").DataValue("Text"), "txtXdwGetAnnotationPage")
            '外形種別
            aTemplate.AddData(GetComboText(.Thread("cboXdwGetAnnotationType"), "cboXdwGetAnnotationType"), "cboXdwGetAnnotationType")
            '種類指定-チェック
            aTemplate.AddData(.Thread("chkXdwGetAnnotationSignEnabled").DataValue("Checked"), "chkXdwGetAnnotationSignEnabled")
            '種類指定-利用設定値
            aTemplate.AddData(GetComboText(.Thread("cboXdwGetAnnotationAttribute"), "cboXdwGetAnnotationAttribute"), "cboXdwGetAnnotationAttribute")
            '値条件-項目
            aTemplate.AddData(GetComboText(.Thread("cboXdwGetAnnotationSign"), "cboXdwGetAnnotationSign"), "cboXdwGetAnnotationSign")
            '値条件-値
            aTemplate.AddData(.Thread("txtXdwGetAnnotationValue").DataValue("Text"), "txtXdwGetAnnotationValue")
            '値条件-条件式
            aTemplate.AddData(GetComboText(.Thread("cboXdwGetAnnotationOperation"), "cboXdwGetAnnotationOperation"), "cboXdwGetAnnotationOperation")
            '区切り文字-チェック
            aTemplate.AddData(.Thread("chkXdwGetAnnotationSplitMark").DataValue("Checked"), "chkXdwGetAnnotationSplitMark")
            '区切り文字-プロパティ
            aTemplate.AddData(.Thread("txtXdwGetAnnotationSplitData").DataValue("Text"), "txtXdwGetAnnotationSplitData")
            'ページ(チェック)
            aTemplate.AddData(.Thread("chkXdwGetAnnotationPage").DataValue("Checked"), "chkXdwGetAnnotationPage")
            'FUSENデータ(チェック)
            aTemplate.AddData(.Thread("chkXdwGetAnnotationFusen").DataValue("Checked"), "chkXdwGetAnnotationFusen")
            'グループ化テキスト(チェック)
            aTemplate.AddData(.Thread("chkXdwGetAnnotationGroup").DataValue("Checked"), "chkXdwGetAnnotationGroup")
            '名前付きカスタムプロパティ(チェック)
            aTemplate.AddData(.Thread("chkXdwGetAnnotationCustom").DataValue("Checked"), "chkXdwGetAnnotationCustom")
            '細別リスト
            With .ThreadOfPath("\livXdwGetAnnotationList\ListViewItem\")
                ' Each condition row becomes a List entry with Text, Sign, Value and Operation;
                ' unlike the read-text skip list there is no ItemType column.
                For Each key In .Keys()
                    Dim lItem As BelvoRo.VB.DataClass = aTemplate.CreateThread("List").CreateThread("")
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue(key), "Text")                         '項目名
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("Sign"), "Sign")                      '種類指定(実際に利用する値)
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("Value"), "Value")                    '値条件
                    lItem.AddData(.Thread(key).Thread("SubItem").DataValue("Operation"), "Operation")            '条件式
                Next
            End With
        End With
    End Sub

    ''' <summary>
    ''' 注釈繰り返し処理
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub LoopXdwAnnotationProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Same loop shape as the other loops, plus the search-direction combo.
        With aSetting
            '注釈の参照
            aTemplate.AddData(GetComboText(.Thread("cboLoopXdwAnnotationAnnotationReference"), "cboLoopXdwAnnotationAnnotationReference"), "cboLoopXdwAnnotationAnnotationReference")
            '検索順序
            aTemplate.AddData(GetComboText(.Thread("cboLoopXdwAnnotationDirection"), "cboLoopXdwAnnotationDirection"), "cboLoopXdwAnnotationDirection")
            'エラー時処理(バックグランド専用)
            aTemplate.AddData(.Thread("chkLoopXdwAnnotationErrCatch").DataValue("Checked"), "chkLoopXdwAnnotationErrCatch")
            aTemplate.AddData(.Thread("txtLoopXdwAnnotationErrorProc").DataValue("Text"), "txtLoopXdwAnnotationErrorProc")
            'ループ終了条件(ブレークポイントモードのみ追加 2.5.0)
            If .Exists("txtLoopXdwAnnotationUntil") Then
                ' Reached only for settings that have a txtLoopXdwAnnotationUntil node.
                aTemplate.AddData(.Thread("txtLoopXdwAnnotationUntil").DataValue("Text"), "txtLoopXdwAnnotationUntil")
            End If
        End With
    End Sub

    ''' <summary>
    ''' ファイル削除
    ''' </summary>
    ''' <param name="aTemplate">変換後ツリーデータ</param>
    ''' <param name="aSetting">元ツリーデータ</param>
    ''' <remarks></remarks>
    Private Sub DeleteFileProc(ByVal aTemplate As BelvoRo.VB.DataClass, ByVal aSetting As BelvoRo.VB.TreeDBClass)
        ' Only the input file text is copied for this step.
        With aSetting
            '入力ファイル
            aTemplate.AddData(.Thread("txtDeleteFileInputFile").DataValue("Text"), "txtDeleteFileInputFile")
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds mComboTextMap and mColorTextMap from aTreeDb. Every node with both a SelectedValue
    ''' and a non-empty Text at the same path adds an entry keyed by node name, a tab and the
    ''' selected value, mapping to the text; nodes whose name ends in Color also feed mColorTextMap,
    ''' keyed by the selected value alone.
    ''' </summary>
    Private Sub CreateComboTextMap(aTreeDb As BelvoRo.VB.TreeDBClass)
        ' Both maps are replaced first, so a Nothing tree or a failed query leaves them empty
        ' rather than holding entries from an earlier tree.
        mComboTextMap = New Generic.Dictionary(Of String, String)
        mColorTextMap = New Generic.Dictionary(Of String, String)
        If Not aTreeDb Is Nothing Then
            Try
                ' Self-join on TreeData: row s is the SelectedValue entry and row t the Text entry
                ' at the same itempath; rows with empty Text are dropped by the query itself.
                Dim lSql As String = "Select s.itempath As itempath, s.itemvalue As sel, t.itemvalue As txt " &
                    "  from TreeData s " &
                    " inner join TreeData t On t.itempath = s.itempath And t.itemkey = 'Text' " &
                    " where s.itemkey = 'SelectedValue' and t.itemvalue <> ''"
                Dim lColList As New Generic.List(Of String)({"itempath", "sel", "txt"}) ' 結果を取得する列名
                ' Each row is read by position in the order of lColList: index 0 is the path, 1
                ' the selected value, 2 the text.
                For Each lRow In aTreeDb.CustomSelect(lSql, lColList)
                    ' Trailing backslashes are removed before splitting, so the last part is the
                    ' node name. Example: "\Proc\cboLoopMode\" splits into "", "Proc",
                    ' "cboLoopMode", giving cboLoopMode.
                    Dim lPathParts As String() = lRow(0).TrimEnd("\"c).Split("\"c)
                    If lPathParts.Length <> 0 Then
                        Dim lNodeName As String = lPathParts(lPathParts.Length - 1)
                        ' The tab separates node name from value, so the same selected value under
                        ' different combos gives different keys, e.g. "cboLoopMode" & Tab & "1".
                        Dim lKey As String = lNodeName & vbTab & lRow(1)
                        ' The first row for a key wins; later rows with the same node name and
                        ' selected value, such as the same combo in another step, are ignored even
                        ' if their text differs.
                        If Not mComboTextMap.ContainsKey(lKey) Then mComboTextMap.Add(lKey, lRow(2))
                        ' Color nodes are also collected by selected value alone, so equal values
                        ' from different Color nodes share one entry, again first one wins.
                        If lNodeName.EndsWith("Color") AndAlso Not mColorTextMap.ContainsKey(lRow(1)) Then
                            mColorTextMap.Add(lRow(1), lRow(2))
                        End If
                    End If
                Next
            Catch ex As System.Exception
                ' Any failure while querying or filling resets both maps to empty, dropping
                ' entries added before the error, and the exception is not passed on.
                mComboTextMap = New Generic.Dictionary(Of String, String)
                mColorTextMap = New Generic.Dictionary(Of String, String)
            End Try
        End If
    End Sub
End Class
