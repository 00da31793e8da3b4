' Copies the values of a saved settings tree into a template data object, with one private
' procedure per kind of step or settings page. Each procedure reads named nodes from the
' TreeDBClass with Thread and DataValue, or through GetComboText for combo boxes, and writes each
' value into the DataClass with AddData under a key that is usually the control name. Nothing is
' returned, and the template passed in is changed in place. Where a group of nodes may be absent,
' Exists is checked first and fixed defaults are written, so those keys are still present. One
' optional key in the file move step is left out instead. Option Strict Off lets the objects
' returned by DataValue go to AddData and Select Case in this file without explicit conversions.
Option Strict Off
Imports DocumentToolOfeDocArrangement.BelvoRo.VB

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the template for a file loop step. Key spelling is not uniform: cboLoopTarget keeps
    ''' its prefix, the next six keys drop the control prefix (for example LoopFileGroup and
    ''' LoopFileSort), and the error and user-data keys keep it. Anything that reads the template
    ''' must use these exact strings.
    ''' </summary>
    Private Sub LoopFileProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting

            ' Combo boxes go through GetComboText, which receives both the stored node and the
            ' control name. Text boxes and check boxes are read directly from their "Text" or
            ' "Checked" values.
            aTemplate.AddData(GetComboText(aSetting.Thread("cboLoopTarget"), "cboLoopTarget"),                         "cboLoopTarget")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboLoopFileGroup"), "cboLoopFileGroup"),                   "LoopFileGroup")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboLoopFileGroupSortOrder"), "cboLoopFileGroupSortOrder"), "LoopFileGroupSortOrder")
            ' The stored Checked value is passed through as is. No conversion to Boolean happens
            ' here.
            aTemplate.AddData(aSetting.Thread("chkLoopFileSort").DataValue("Checked"),                                 "LoopFileSort")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboLoopFileSortTarget"), "cboLoopFileSortTarget"),         "LoopFileSortTarget")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboLoopFileSortOrder"), "cboLoopFileSortOrder"),           "LoopFileSortOrder")
            aTemplate.AddData(aSetting.Thread("txtLoopFileUntil").DataValue("Text"),                                   "LoopFileUntil")
            aTemplate.AddData(aSetting.Thread("chkLoopFileErrCatch").DataValue("Checked"),                             "chkLoopFileErrCatch")
            aTemplate.AddData(aSetting.Thread("txtLoopFileErrorProc").DataValue("Text"),                               "txtLoopFileErrorProc")
            ' Only the check box node is tested. When it exists, the txtLoopFileUserDataNotCleared
            ' node is read too, so the two must be saved together.
            If aSetting.Exists("chkLoopFileClearUserData") Then
                aTemplate.AddData(aSetting.Thread("chkLoopFileClearUserData").DataValue("Checked"),    "chkLoopFileClearUserData")
                aTemplate.AddData(aSetting.Thread("txtLoopFileUserDataNotCleared").DataValue("Text"), "txtLoopFileUserDataNotCleared")
            Else
                ' Defaults for settings saved without this group. chkLoopFileClearUserData becomes
                ' the string "False" and the text key becomes empty, so both keys always appear in
                ' the template.
                aTemplate.AddData("False", "chkLoopFileClearUserData")
                aTemplate.AddData("",      "txtLoopFileUserDataNotCleared")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for opening an XDW document. The open mode is translated from its stored
    ''' value to a display label here, not taken through GetComboText.
    ''' </summary>
    Private Sub OpenXdwProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(aSetting.Thread("txtOpenXdwInputFile").DataValue("Text"), "txtOpenXdwInputFile")

            ' SelectedValue "ReadOnly" becomes the Japanese read-only label and "ReadWrite"
            ' becomes the read-write label. Any other stored value, including an empty one,
            ' matches no Case, and no cboOpenXdwOpenMode key is written at all.
            Select Case aSetting.Thread("cboOpenXdwOpenMode").DataValue("SelectedValue")
                Case "ReadOnly"
                    aTemplate.AddData("読み込み専用",  "cboOpenXdwOpenMode")
                Case "ReadWrite"
                    aTemplate.AddData("読み書き可能",  "cboOpenXdwOpenMode")
            End Select

            ' The extract flag and the binder size and colour are copied whatever the open mode
            ' is.
            aTemplate.AddData(aSetting.Thread("chkOpenXdwExtract").DataValue("Checked"),                                   "chkOpenXdwExtract")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboOpenXdwOpenBinderSize"), "cboOpenXdwOpenBinderSize"),       "cboOpenXdwOpenBinderSize")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboOpenXdwOpenBinderColor"), "cboOpenXdwOpenBinderColor"),     "cboOpenXdwOpenBinderColor")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for closing an XDW document. All three values are combo text read through
    ''' GetComboText, under keys equal to the control names.
    ''' </summary>
    Private Sub CloseXdwProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(aSetting.Thread("cboCloseXdwOpenReference"), "cboCloseXdwOpenReference"),             "cboCloseXdwOpenReference")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboCloseXdwSaveFile"), "cboCloseXdwSaveFile"),                       "cboCloseXdwSaveFile")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboCloseXdwPositionToAddBinder"), "cboCloseXdwPositionToAddBinder"), "cboCloseXdwPositionToAddBinder")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for a page loop. It has the same until, error-catch and error-procedure
    ''' trio as the file loop, but the keys keep their prefixes and there is no Exists fallback, so
    ''' every node read here must be present.
    ''' </summary>
    Private Sub LoopXdwPageProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(aSetting.Thread("cboLoopXdwPageOpenReference"), "cboLoopXdwPageOpenReference"), "cboLoopXdwPageOpenReference")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboLoopXdwPageDirection"), "cboLoopXdwPageDirection"),         "cboLoopXdwPageDirection")
            ' The stop condition is copied as raw text. It is not parsed or checked here.
            aTemplate.AddData(aSetting.Thread("txtLoopXdwPageUntil").DataValue("Text"),        "txtLoopXdwPageUntil")
            aTemplate.AddData(aSetting.Thread("chkLoopXdwPageErrCatch").DataValue("Checked"),  "chkLoopXdwPageErrCatch")
            aTemplate.AddData(aSetting.Thread("txtLoopXdwPageErrorProc").DataValue("Text"),    "txtLoopXdwPageErrorProc")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for the first QR decode step. The page, detection count, resolution and
    ''' range coordinates are all copied as text, with no numeric check and no check that a start
    ''' coordinate is below its end.
    ''' </summary>
    Private Sub DecodeQrProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(aSetting.Thread("cboDecodeQrOpenReference"), "cboDecodeQrOpenReference"), "cboDecodeQrOpenReference")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrPage").DataValue("Text"),               "txtDecodeQrPage")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrMaximunDetection").DataValue("Text"),   "txtDecodeQrMaximunDetection")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrResolution").DataValue("Text"),         "txtDecodeQrResolution")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboDecodeCharSet"), "cboDecodeCharSet"), "cboDecodeCharSet")
            aTemplate.AddData(aSetting.Thread("chkDecodeQrRange").DataValue("Checked"),           "chkDecodeQrRange")
            ' The four range coordinates are written whether or not chkDecodeQrRange is ticked.
            ' This procedure never consults the check box.
            aTemplate.AddData(aSetting.Thread("txtDecodeQrRangeStartX").DataValue("Text"),        "txtDecodeQrRangeStartX")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrRangeEndX").DataValue("Text"),          "txtDecodeQrRangeEndX")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrRangeStartY").DataValue("Text"),        "txtDecodeQrRangeStartY")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrRangeEndY").DataValue("Text"),          "txtDecodeQrRangeEndY")
            ' Each search-string and split-mark pair is copied as a check flag plus its text,
            ' again independently of the flag's state.
            aTemplate.AddData(aSetting.Thread("chkDecodeQrSearchString").DataValue("Checked"),    "chkDecodeQrSearchString")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrSearchString").DataValue("Text"),       "txtDecodeQrSearchString")
            aTemplate.AddData(aSetting.Thread("chkDecodeQrSplitMark").DataValue("Checked"),       "chkDecodeQrSplitMark")
            aTemplate.AddData(aSetting.Thread("txtDecodeQrSplitData").DataValue("Text"),          "txtDecodeQrSplitData")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for the second QR decode step. It has the same page, range, search and
    ''' split keys as DecodeQrProc under DecodeQr2 names, plus a mode combo and a block of advanced
    ''' tuning values.
    ''' </summary>
    Private Sub DecodeQr2Proc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(aSetting.Thread("cboDecodeQr2OpenReference"), "cboDecodeQr2OpenReference"), "cboDecodeQr2OpenReference")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2Page").DataValue("Text"),                     "txtDecodeQr2Page")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboDecodeQr2Mode"), "cboDecodeQr2Mode"),       "cboDecodeQr2Mode")
            aTemplate.AddData(GetComboText(aSetting.Thread("cboDecodeQr2CharSet"), "cboDecodeQr2CharSet"), "cboDecodeQr2CharSet")
            aTemplate.AddData(aSetting.Thread("chkDecodeQr2Range").DataValue("Checked"),                 "chkDecodeQr2Range")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2RangeStartX").DataValue("Text"),              "txtDecodeQr2RangeStartX")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2RangeEndX").DataValue("Text"),                "txtDecodeQr2RangeEndX")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2RangeStartY").DataValue("Text"),              "txtDecodeQr2RangeStartY")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2RangeEndY").DataValue("Text"),                "txtDecodeQr2RangeEndY")
            aTemplate.AddData(aSetting.Thread("chkDecodeQr2SearchString").DataValue("Checked"),          "chkDecodeQr2SearchString")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2SearchString").DataValue("Text"),             "txtDecodeQr2SearchString")
            aTemplate.AddData(aSetting.Thread("chkDecodeQr2SplitMark").DataValue("Checked"),             "chkDecodeQr2SplitMark")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2SplitData").DataValue("Text"),                "txtDecodeQr2SplitData")
            ' The advanced values on the following lines are copied even when
            ' chkDecodeQr2AdvancedSettings is unchecked. Whether to use them is not decided here.
            aTemplate.AddData(aSetting.Thread("chkDecodeQr2AdvancedSettings").DataValue("Checked"),      "chkDecodeQr2AdvancedSettings")
            ' The time budget, brightness border, module sizes and symbol count are all stored as
            ' the raw text of their boxes.
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2TimeBudgetMs").DataValue("Text"),             "txtDecodeQr2TimeBudgetMs")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2BrightnessBorder").DataValue("Text"),         "txtDecodeQr2BrightnessBorder")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2MinimumModuleSize").DataValue("Text"),        "txtDecodeQr2MinimumModuleSize")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2MinFinderModuleSize").DataValue("Text"),      "txtDecodeQr2MinFinderModuleSize")
            aTemplate.AddData(aSetting.Thread("txtDecodeQr2MaxSymbols").DataValue("Text"),               "txtDecodeQr2MaxSymbols")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for a comment step. The key is CommentText, without the control prefix.
    ''' </summary>
    Private Sub CommentProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(aSetting.Thread("txtCommentText").DataValue("Text"), "CommentText")
        End With
    End Sub

    Private Sub MacroProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            ' This is the only line in the file that uses the With block's shorthand, so .Thread
            ' here is aSetting.Thread. The key is MacroSource, without the control prefix.
            aTemplate.AddData(.Thread("txtMacroSource").DataValue("Text"), "MacroSource")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for a condition step. Both radio button states are written as separate
    ''' keys, so the template carries one flag per mode rather than a single mode value.
    ''' </summary>
    Private Sub IfProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(aSetting.Thread("rdoIfError").DataValue("Checked"),     "rdoIfError")
            aTemplate.AddData(aSetting.Thread("rdoIfCondition").DataValue("Checked"), "rdoIfCondition")
            ' The error count and the condition text are copied whichever radio button is checked.
            aTemplate.AddData(GetComboText(aSetting.Thread("cboIfErrorCount"), "cboIfErrorCount"), "cboIfErrorCount")
            aTemplate.AddData(aSetting.Thread("txtIfCondition").DataValue("Text"),    "txtIfCondition")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for a file move or copy step. The source and destination folders, the
    ''' rename option and the overlap choice are always read, so those nodes must exist.
    ''' </summary>
    Private Sub FileMoveCopyProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(aSetting.Thread("txtMoveCopyFolderFrom").DataValue("Text"),  "txtMoveCopyFolderFrom")  'ファイルを移動する前のフォルダー
            aTemplate.AddData(aSetting.Thread("txtMoveCopyFolderTo").DataValue("Text"),    "txtMoveCopyFolderTo")    'ファイルを移動する後のフォルダー
            aTemplate.AddData(aSetting.Thread("chkMoveCopyRename").DataValue("Checked"),   "chkMoveCopyRename")
            aTemplate.AddData(aSetting.Thread("txtMoveCopyRename").DataValue("Text"),      "txtMoveCopyRename")      'リネームする場合はリネーム名をセット
            aTemplate.AddData(GetComboText(aSetting.Thread("cboMoveCopyOverlap"), "cboMoveCopyOverlap"), "cboMoveCopyOverlap")
            ' Unlike the other optional values in this file, this one has no Else branch. Settings
            ' without chkMoveCopyCopyDelete produce a template with no such key at all, not a
            ' "False" default.
            If aSetting.Exists("chkMoveCopyCopyDelete") Then
                aTemplate.AddData(aSetting.Thread("chkMoveCopyCopyDelete").DataValue("Checked"), "chkMoveCopyCopyDelete")
            End If
            ' The split options are always read. The page-check and condition texts are copied
            ' alongside their check flags, whatever the flags' state.
            aTemplate.AddData(aSetting.Thread("chkMoveCopySplit").DataValue("Checked"),          "chkMoveCopySplit")
            aTemplate.AddData(aSetting.Thread("chkMoveCopySplitPageCheck").DataValue("Checked"), "chkMoveCopySplitPageCheck")
            aTemplate.AddData(aSetting.Thread("txtMoveCopySplitPageCheck").DataValue("Text"),    "txtMoveCopySplitPageCheck")
            aTemplate.AddData(aSetting.Thread("chkMoveCopySplitCondition").DataValue("Checked"), "chkMoveCopySplitCondition")
            aTemplate.AddData(aSetting.Thread("txtMoveCopySplitCondition").DataValue("Text"),    "txtMoveCopySplitCondition")
            ' This optional flag does fall back. When the node is missing, the key is written as
            ' the string "False".
            If aSetting.Exists("chkMoveCopySetFileNameToUserData") Then
                aTemplate.AddData(aSetting.Thread("chkMoveCopySetFileNameToUserData").DataValue("Checked"), "chkMoveCopySetFileNameToUserData")
            Else
                aTemplate.AddData("False", "chkMoveCopySetFileNameToUserData")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for the home settings: list and icon flags, logging, the log file group
    ''' and one global data entry.
    ''' </summary>
    Private Sub HomeProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("chkCommonNotListClearBeforeSearch").DataValue("Checked"), "chkCommonNotListClearBeforeSearch")
            aTemplate.AddData(   aSetting.Thread("chkCommonIconDisable").DataValue("Checked"),              "chkCommonIconDisable")
            aTemplate.AddData(   aSetting.Thread("chkCommonWriteLog").DataValue("Checked"),                 "chkCommonWriteLog")
            aTemplate.AddData(   GetComboText(aSetting.Thread("cboCommonLogMaxLine"), "cboCommonLogMaxLine"), "cboCommonLogMaxLine")
            ' The presence of txtCommonLogFile alone decides whether all seven log-group keys are
            ' read from the settings or filled with empty strings.
            If aSetting.Exists("txtCommonLogFile") Then
                aTemplate.AddData( GetComboText(aSetting.Thread("cboCommonLogAppendType"), "cboCommonLogAppendType"), "cboCommonLogAppendType")
                aTemplate.AddData( aSetting.Thread("txtCommonLogCyclicMax").DataValue("Text"),          "txtCommonLogCyclicMax")
                aTemplate.AddData( aSetting.Thread("rdoCommonLogCyclic").DataValue("Checked"),          "rdoCommonLogCyclic")
                aTemplate.AddData( aSetting.Thread("rdoCommonLogAppend").DataValue("Checked"),          "rdoCommonLogAppend")
                aTemplate.AddData( aSetting.Thread("txtCommonErrLogFile").DataValue("Text"),            "txtCommonErrLogFile")
                aTemplate.AddData( aSetting.Thread("txtCommonLogFile").DataValue("Text"),               "txtCommonLogFile")
                aTemplate.AddData( GetComboText(aSetting.Thread("cboCommonLogCharSet"), "cboCommonLogCharSet"), "cboCommonLogCharSet")
            Else
                ' When the group is missing, every key of the group is filled with an empty
                ' string. The radio keys therefore hold "" here, not "False".
                aTemplate.AddData( "",                   "cboCommonLogAppendType")
                aTemplate.AddData( "",                   "txtCommonLogCyclicMax")
                aTemplate.AddData( "",                   "rdoCommonLogCyclic")
                aTemplate.AddData( "",                   "rdoCommonLogAppend")
                aTemplate.AddData( "",                   "txtCommonErrLogFile")
                aTemplate.AddData( "",                   "txtCommonLogFile")
                aTemplate.AddData( "",                   "cboCommonLogCharSet")
            End If
            ' The global data name, its multi-line flag and its string are always read, after the
            ' log group is handled either way.
            aTemplate.AddData(   aSetting.Thread("txtGlobalDataName").DataValue("Text"),                "txtGlobalDataName")
            aTemplate.AddData(   aSetting.Thread("chkGlobalDataMultiLine").DataValue("Checked"),        "chkGlobalDataMultiLine")
            aTemplate.AddData(   aSetting.Thread("txtGlobalDataString").DataValue("Text"),              "txtGlobalDataString")
        End With
    End Sub

    ''' <summary>
    ''' Writes nothing to the template for this page.
    ''' </summary>
    Private Sub SequentialNumberListProc(aTemplate As DataClass, aSetting As TreeDBClass)
    End Sub
    ''' <summary>
    ''' Fills the template for a sequential number definition. It copies the sharing file, length,
    ''' padding, limit, initial value, step, current value and reset rules. There is no Exists
    ''' check, so every node listed must be present.
    ''' </summary>
    Private Sub SequentialNumberProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberShareFilePath").DataValue("Text"),                "txtSeqNumberShareFilePath")
            aTemplate.AddData(   aSetting.Thread("chkSeqNumberShare").DataValue("Checked"),                     "chkSeqNumberShare")
            ' The numeric values are copied as text exactly as stored. Nothing here checks that
            ' the initial value or step is a number, or that it fits under the limit.
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberLength").DataValue("Text"),                       "txtSeqNumberLength")
            aTemplate.AddData(   aSetting.Thread("chkSeqNumberZeroPadding").DataValue("Checked"),               "chkSeqNumberZeroPadding")
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberLimit").DataValue("Text"),                        "txtSeqNumberLimit")
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberInit").DataValue("Text"),                         "txtSeqNumberInit")
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberStep").DataValue("Text"),                         "txtSeqNumberStep")
            aTemplate.AddData(   aSetting.Thread("txtSeqNumber").DataValue("Text"),                             "txtSeqNumber")
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberResetDesignationInDay").DataValue("Text"),        "txtSeqNumberResetDesignationInDay")
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberResetMonthInDay").DataValue("Text"),              "txtSeqNumberResetMonthInDay")
            aTemplate.AddData(   GetComboText(aSetting.Thread("cboSeqNumberResetYearInMonth"), "cboSeqNumberResetYearInMonth"), "cboSeqNumberResetYearInMonth")
            ' Each of the four reset radio buttons is written as its own flag. Exactly one being
            ' checked is not enforced here.
            aTemplate.AddData(   aSetting.Thread("rdoSeqNumberDesignation").DataValue("Checked"),               "rdoSeqNumberDesignation")
            aTemplate.AddData(   aSetting.Thread("rdoSeqNumberResetDay").DataValue("Checked"),                  "rdoSeqNumberResetDay")
            aTemplate.AddData(   aSetting.Thread("rdoSeqNumberResetMonth").DataValue("Checked"),                "rdoSeqNumberResetMonth")
            aTemplate.AddData(   aSetting.Thread("rdoSeqNumberResetYear").DataValue("Checked"),                 "rdoSeqNumberResetYear")
            ' The last reset day is copied as stored text, alongside the rule it belongs to.
            aTemplate.AddData(   aSetting.Thread("txtSeqNumberLastResetDay").DataValue("Text"),                 "txtSeqNumberLastResetDay")
        End With

    End Sub
    ''' <summary>
    ''' Writes nothing to the template for this page.
    ''' </summary>
    Private Sub DatabaseListProc(aTemplate As DataClass, aSetting As TreeDBClass)
    End Sub
    ''' <summary>
    ''' Fills the template for a database entry with the path and the table SQL, both copied as raw
    ''' text.
    ''' </summary>
    Private Sub DatabaseProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("txtDatabaseUserDbPath").DataValue("Text"),                    "txtDatabaseUserDbPath")
            aTemplate.AddData(   aSetting.Thread("txtDatabaseDbTableSql").DataValue("Text"),                    "txtDatabaseDbTableSql")
        End With
    End Sub
    ''' <summary>
    ''' Writes nothing to the template for this page.
    ''' </summary>
    Private Sub MailServerListProc(aTemplate As DataClass, aSetting As TreeDBClass)
    End Sub
    ''' <summary>
    ''' Fills the template for a mail server entry: the SMTP host and port, the authentication flag
    ''' and credentials, the auth mode and secure type from combo text, and the test message fields.
    ''' All are copied as stored text or flags.
    ''' </summary>
    Private Sub MailServerProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("txtMailServerSmtpServer").DataValue("Text"),             "txtMailServerSmtpServer")
            ' The port is copied as text and is not converted to a number here.
            aTemplate.AddData(   aSetting.Thread("txtMailServerSmtpPort").DataValue("Text"),               "txtMailServerSmtpPort")
            aTemplate.AddData(   aSetting.Thread("chkMailServerSmtpAuth").DataValue("Checked"),            "chkMailServerSmtpAuth")
            aTemplate.AddData(   aSetting.Thread("txtMailServerSmtpAuthUser").DataValue("Text"),           "txtMailServerSmtpAuthUser")
            aTemplate.AddData(   aSetting.Thread("txtMailServerSmtpAuthPassword").DataValue("Text"),       "txtMailServerSmtpAuthPassword")
            aTemplate.AddData(   GetComboText(aSetting.Thread("cboMailServerSmtpAuthMode"), "cboMailServerSmtpAuthMode"), "cboMailServerSmtpAuthMode")
            aTemplate.AddData(   GetComboText(aSetting.Thread("cboMailServerSecureType"), "cboMailServerSecureType"),     "cboMailServerSecureType")
            aTemplate.AddData(   aSetting.Thread("txtMailServerTestTo").DataValue("Text"),                 "txtMailServerTestTo")
            aTemplate.AddData(   aSetting.Thread("txtMailServerTestFrom").DataValue("Text"),               "txtMailServerTestFrom")
            aTemplate.AddData(   aSetting.Thread("txtMailServerTestSubject").DataValue("Text"),            "txtMailServerTestSubject")
            aTemplate.AddData(   aSetting.Thread("txtMailServerTestBody").DataValue("Text"),               "txtMailServerTestBody")
        End With
    End Sub

    ''' <summary>
    ''' Writes nothing to the template for this page.
    ''' </summary>
    Private Sub BatchListProc(aTemplate As DataClass, aSetting As TreeDBClass)
    End Sub
    ''' <summary>
    ''' Fills the template for a folder node with two visibility flags, copied from their Checked
    ''' values.
    ''' </summary>
    Private Sub FolderProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("chkFolderHiddenToolbar").DataValue("Checked"),    "chkFolderHiddenToolbar")
            aTemplate.AddData(   aSetting.Thread("chkFolderHiddenSchedule").DataValue("Checked"),   "chkFolderHiddenSchedule")
        End With
    End Sub
    ''' <summary>
    ''' Fills the template for a batch. The log options mirror the home page log group under Batch
    ''' names, plus a cboBatchLog combo. There is no Exists fallback here, so every one of these
    ''' nodes must exist.
    ''' </summary>
    Private Sub BatchProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("txtBatchDescription").DataValue("Text"),        "txtBatchDescription")
            aTemplate.AddData(   aSetting.Thread("txtBatchErrorProc").DataValue("Text"),          "txtBatchErrorProc")
            aTemplate.AddData(   GetComboText(aSetting.Thread("cboBatchLogAppendType"), "cboBatchLogAppendType"), "cboBatchLogAppendType")
            aTemplate.AddData(   aSetting.Thread("txtBatchLogCyclicMax").DataValue("Text"),       "txtBatchLogCyclicMax")
            ' Both the append and the cyclic radio states are written, each under its own key.
            aTemplate.AddData(   aSetting.Thread("rdoBatchLogAppend").DataValue("Checked"),       "rdoBatchLogAppend")
            aTemplate.AddData(   aSetting.Thread("rdoBatchLogCyclic").DataValue("Checked"),       "rdoBatchLogCyclic")
            aTemplate.AddData(   aSetting.Thread("txtBatchErrLogFile").DataValue("Text"),         "txtBatchErrLogFile")
            aTemplate.AddData(   aSetting.Thread("txtBatchLogFile").DataValue("Text"),            "txtBatchLogFile")
            aTemplate.AddData(   GetComboText(aSetting.Thread("cboBatchLog"), "cboBatchLog"),               "cboBatchLog")
            aTemplate.AddData(   GetComboText(aSetting.Thread("cboBatchLogCharSet"), "cboBatchLogCharSet"), "cboBatchLogCharSet")
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for an external command step. First come the flags and text fields, then
    ''' one list entry for each saved environment variable row.
    ''' </summary>
    Private Sub CommandProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("chkCommandStandardErrorOut").DataValue("Checked"),    "chkCommandStandardErrorOut")
            aTemplate.AddData(   aSetting.Thread("chkCommandStandardOut").DataValue("Checked"),         "chkCommandStandardOut")
            ' These are the name and value boxes, copied as single text values. The full variable
            ' list is added separately below.
            aTemplate.AddData(   aSetting.Thread("txtCommandEnvValName").DataValue("Text"),             "txtCommandEnvValName")
            aTemplate.AddData(   aSetting.Thread("txtCommandEnvValValue").DataValue("Text"),            "txtCommandEnvValValue")
            aTemplate.AddData(   aSetting.Thread("txtCommandParameter").DataValue("Text"),              "txtCommandParameter")
            aTemplate.AddData(   aSetting.Thread("txtCommandExeFile").DataValue("Text"),                "txtCommandExeFile")
            aTemplate.AddData(   aSetting.Thread("chkCommandStandardErrorOutLog").DataValue("Checked"), "chkCommandStandardErrorOutLog")
            aTemplate.AddData(   aSetting.Thread("chkCommandStandardOutLog").DataValue("Checked"),      "chkCommandStandardOutLog")

            ' The saved list view rows are reached through a backslash-separated path. Each key of
            ' the returned tree is one saved list item.
            Dim wlivCommandEnvVar As TreeDBClass = aSetting.ThreadOfPath("\livCommandEnvVar\ListViewItem\")
            For Each wKey As String In wlivCommandEnvVar.Keys()
                ' For every item, CreateThread("List") followed by CreateThread("") gives the
                ' thread that receives that row's two values.
                Dim WDataClass As DataClass = aTemplate.CreateThread("List").CreateThread("")
                ' The first column's text is stored in the item's SubItem node under the item's
                ' own key, so that key is used to read it. The second column is read under
                ' "Value".
                WDataClass.AddData(wlivCommandEnvVar.Thread(wKey).Thread("SubItem").DataValue(wKey),   "Text")
                WDataClass.AddData(wlivCommandEnvVar.Thread(wKey).Thread("SubItem").DataValue("Value"), "Value")
            Next
            ' Releases the local reference to the list subtree once every row has been copied.
            wlivCommandEnvVar = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Fills the template for a create folder step with the target folder, copied as raw text.
    ''' </summary>
    Private Sub CreateFolderProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(   aSetting.Thread("txtCreateFolderFolder").DataValue("Text"), "txtCreateFolderFolder")
        End With
    End Sub

End Class
