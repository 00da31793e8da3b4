' Turns a process-type key string into the text the main form shows for that process: a short
' Japanese label for its icon and an English subtitle for its title. Both functions are plain
' lookups over the same set of keys, with no shared state, so they can be called in any order and
' as often as needed. A key that neither function knows yields an empty string rather than an
' error, so an unrecognized type shows with blank text. Adding a new process type means adding a
' case to each function; otherwise its icon text or subtitle stays blank.
Imports System.IO
Imports System.Net.Mail

Partial Public Class FormMain
    Inherits Form

#Region "【機能】プロセス名称取得"

    ''' <summary>
    ''' アイコン表示文字列取得
    ''' </summary>
    ''' <param name="aProcType">プロセス種別</param>
    ''' <returns>表示文字列</returns>
    Private Function GetIconText(aProcType As String) As String

        ' Every branch of the Select Case below assigns this, Case Else included, so it is always
        ' set before the Return.
        Dim ret As String

        ' The key is compared against the literal type names below; a key that matches none of
        ' them, such as an empty string, falls through to Case Else.
        Select Case aProcType

            Case "HomeType"
                ret = "ホーム"

            ' A list type and its single-item type share one icon label, so
            ' "SequentialNumberListType" and "SequentialNumberType" show the same text; the
            ' database, mail server and batch pairs below follow the same pattern.
            Case "SequentialNumberListType"
                ret = "連番"

            Case "SequentialNumberType"
                ret = "連番"

            Case "DatabaseListType"
                ret = "DB"

            Case "DatabaseType"
                ret = "DB"

            Case "MailServerListType"
                ret = "メール"

            Case "MailServerType"
                ret = "メール"

            Case "BatchListType"
                ret = "設定"

            Case "BatchType"
                ret = "設定"

            ' All seven loop variants get one shared icon label here, while GetProcTitleSubText
            ' gives each its own subtitle, so the icon alone does not tell the loop kinds apart.
            Case "LoopFileType", "LoopTextType", "LoopRecordType", "LoopType", "LoopProcessType", "LoopXdwPageType", "LoopXdwAnnotationType"
                ret = "繰り返し"

            Case "CommandType"
                ret = "コマンド実行"

            Case "CreateFolderType"
                ret = "フォルダ作成"

            Case "ConvertPdfType"
                ret = "PDF"

            Case "CommentType"
                ret = "コメント"

            Case "MacroType"
                ret = "マクロ"

            Case "ReadTextType"
                ret = "テキスト読み込み"

            ' The open, write and close steps of text writing all share one icon label; only the
            ' subtitle distinguishes them.
            Case "WriteTextOpenType"
                ret = "テキスト書き込み"

            Case "WriteTextType"
                ret = "テキスト書き込み"

            Case "WriteTextCloseType"
                ret = "テキスト書き込み"

            Case "ExecuteSqlType"
                ret = "SQL"

            ' Connecting to a database reuses the same short label as the database list and
            ' database entries above.
            Case "DbConnectType"
                ret = "DB"

            ' The If, If Then and If Else keys share one label, so a branch and its parts look
            ' alike on the icon.
            Case "IfType"
                ret = "条件分岐"

            Case "IfThenType"
                ret = "条件分岐"

            Case "IfElseType"
                ret = "条件分岐"

            Case "SearchFileType"
                ret = "ファイル検索"

            Case "SearchProcessType"
                ret = "プロセス検索"

            Case "ArchiveType"
                ret = "アーカイブ"

            ' Opening and closing an Xdw file share one label.
            Case "OpenXdwType"
                ret = "XDW"

            Case "CloseXdwType"
                ret = "XDW"

            Case "XdwGetAnnotationType"
                ret = "アノテーション読み取り"

            Case "FileMoveType"
                ret = "ファイル移動"

            Case "FileCopyType"
                ret = "ファイルコピー"

            Case "DeleteFileType"
                ret = "ファイル削除"

            Case "FolderType"
                ret = "フォルダ"

            Case "PasteAnnoTextType"
                ret = "テキスト貼り付け"

            Case "PasteAnnoQrType"
                ret = "QR"

            Case "PasteAnnoImageType"
                ret = "画像貼り付け"

            Case "PasteAnnoRectType"
                ret = "矩形貼り付け"

            Case "PasteAnnoStraightLineType"
                ret = "直線貼り付け"

            Case "PrintXdwType"
                ret = "再DocuWorks"

            Case "ImagingXdwType"
                ret = "イメージDocuWorks"

            ' Both QR decode variants share one label; the subtitle marks the second one as v2.
            Case "DecodeQrType"
                ret = "QR読み取り"

            Case "DecodeQr2Type"
                ret = "QR読み取り"

            Case "OcrType"
                ret = "OCR"

            Case "ConvertXdwType"
                ret = "DocuWorks変換"

            ' An unknown key gives an empty label instead of throwing, so callers never need to
            ' guard this call.
            Case Else
                ret = ""

        End Select

        Return ret

    End Function

    ''' <summary>
    ''' Returns the English subtitle for a process-type key, using the same keys as GetIconText but
    ''' giving every listed key its own text. For example, "LoopFileType" gives "Loop File" while
    ''' its icon text is the shared loop label.
    ''' </summary>
    Private Function GetProcTitleSubText(aProcType As String) As String

        Dim ret As String

        Select Case aProcType

            Case "HomeType"
                ret = "Home"

            Case "SequentialNumberListType"
                ret = "Sequential Number List"

            Case "SequentialNumberType"
                ret = "Sequential Number"

            Case "DatabaseListType"
                ret = "Database List"

            Case "DatabaseType"
                ret = "Database"

            Case "MailServerListType"
                ret = "Mail Server List"

            Case "MailServerType"
                ret = "Mail Server"

            Case "BatchListType"
                ret = "Batch List"

            Case "BatchType"
                ret = "Batch"

            ' Unlike GetIconText, each loop variant has its own case here, so the subtitle is what
            ' names the loop kind.
            Case "LoopFileType"
                ret = "Loop File"

            Case "LoopTextType"
                ret = "Loop Text"

            Case "LoopRecordType"
                ret = "Loop Record"

            Case "LoopType"
                ret = "Loop"

            Case "LoopProcessType"
                ret = "Loop Process"

            Case "LoopXdwPageType"
                ret = "Loop DocuWorks Page"

            Case "LoopXdwAnnotationType"
                ret = "Loop DocuWorks Annotation"

            Case "CommandType"
                ret = "Command Execute"

            Case "CreateFolderType"
                ret = "Create Folder"

            Case "ConvertPdfType"
                ret = "Convert PDF"

            Case "CommentType"
                ret = "Comment"

            Case "MacroType"
                ret = "Macro Execute"

            Case "ReadTextType"
                ret = "Read Text"

            ' The three text-writing steps are told apart only here: opening the file, writing to
            ' it, and closing it.
            Case "WriteTextOpenType"
                ret = "Open Text File For Writing"

            Case "WriteTextType"
                ret = "Write Text"

            Case "WriteTextCloseType"
                ret = "Close Text File For Writing"

            Case "ExecuteSqlType"
                ret = "Execute SQL"

            Case "DbConnectType"
                ret = "Connect Database"

            Case "IfType"
                ret = "If"

            Case "IfThenType"
                ret = "If Then"

            Case "IfElseType"
                ret = "If Else"

            Case "SearchFileType"
                ret = "Search Files"

            Case "SearchProcessType"
                ret = "Search Process"

            Case "ArchiveType"
                ret = "Archive"

            Case "OpenXdwType"
                ret = "Open DocuWorks File"

            Case "CloseXdwType"
                ret = "Close DocuWorks File"

            Case "XdwGetAnnotationType"
                ret = "Get Annotations"

            Case "FileMoveType"
                ret = "Move File"

            Case "FileCopyType"
                ret = "Copy File"

            Case "DeleteFileType"
                ret = "Delete File"

            Case "FolderType"
                ret = "Folder"

            Case "PasteAnnoTextType"
                ret = "Paste Text Annotation"

            Case "PasteAnnoQrType"
                ret = "Paste QR Code Annotation"

            Case "PasteAnnoImageType"
                ret = "Paste Image Annotation"

            Case "PasteAnnoRectType"
                ret = "Paste Rectangle Annotation"

            Case "PasteAnnoStraightLineType"
                ret = "Paste Straight Line Annotation"

            Case "PrintXdwType"
                ret = "Print DocuWorks File"

            Case "ImagingXdwType"
                ret = "Image DocuWorks File"

            Case "DecodeQrType"
                ret = "Decode QR Code"

            ' The second QR decode type is distinguished from the first only by the "(v2)" suffix.
            Case "DecodeQr2Type"
                ret = "Decode QR Code (v2)"

            Case "OcrType"
                ret = "Optical Character Reader"

            Case "ConvertXdwType"
                ret = "Convert DocuWorks File"

            ' As in GetIconText, an unmatched key gives an empty subtitle.
            Case Else
                ret = ""

        End Select

        Return ret

    End Function

#End Region

End Class
