' Flattens a saved form setting, held as a TreeDBClass tree of control nodes, into a DataClass
' macro template, with one procedure per operation kind (text, QR, image, rectangle and
' straight-line annotations, printing, imaging, OCR, conversion). Each procedure reads control
' nodes by name and calls AddData with the read value and that same control name as the entry key,
' so template keys mirror setting node names. Combo boxes go through GetComboText, which turns a
' stored selection into readable text using the mComboTextMap and mColorTextMap lookups. Where a
' setting may lack some nodes, Exists checks either skip those entries or, in ConvertXdwProc,
' write fixed defaults.
Option Strict On

Imports DocumentToolOfeDocArrangement.BelvoRo.VB

Partial Public Class FormMain
    Inherits Form

#Region "CreateMacroData"
    ''' <summary>
    ''' Resolves a combo box node to one string by trying, in order, the saved Text, a mComboTextMap
    ''' entry for this control and value, a mColorTextMap entry or hex form for controls whose name
    ''' ends in "Color", and finally the raw SelectedValue. Callers pass the node and its own
    ''' control name; the name matters only for the map key and the "Color" suffix test. A Nothing
    ''' node yields "" rather than an error, so a combo missing from the setting still adds an empty
    ''' entry.
    ''' </summary>
    Private Function GetComboText(aThread As TreeDBClass, aName As String) As String
        If aThread Is Nothing Then
            Return ""
        End If

        ' A non-empty Text wins outright, so neither map is consulted when the combo already
        ' recorded its display text.
        Dim wText As String = aThread.DataValue("Text")
        If wText <> "" Then
            Return wText
        End If

        ' With no Text and no SelectedValue there is nothing to look up, so the result is the
        ' empty string.
        Dim wSelectedValue As String = aThread.DataValue("SelectedValue")
        If wSelectedValue = "" Then
            Return ""
        End If

        ' The key joins control name and value with a tab, e.g. "cboOcrForm" and "2" give
        ' "cboOcrForm<TAB>2", so the same value can map to different text for different combos.
        Dim wKey As String = aName & vbTab & wSelectedValue
        If mComboTextMap.ContainsKey(wKey) Then
            Return mComboTextMap(wKey)
        End If

        ' The color fallbacks apply only when the per-control map has no entry; the suffix test is
        ' case-sensitive and checks the whole control name.
        If aName.EndsWith("Color") Then
            If mColorTextMap.ContainsKey(wSelectedValue) Then
                Return mColorTextMap(wSelectedValue)
            End If

            Dim wValue As Integer
            ' Values parsing to 0 through &HFFFFFF (16777215) are written as six upper-case hex
            ' digits: "255" gives "#0000FF" and "16777215" gives "#FFFFFF". Negative, larger or
            ' non-numeric values skip this branch.
            If Integer.TryParse(wSelectedValue, wValue) AndAlso wValue >= 0 AndAlso wValue <= &HFFFFFF Then
                Return String.Format("#{0:X6}", wValue)
            End If
        End If

        ' Any unmatched value is returned unchanged, e.g. "-1" or "abc" for a color combo, so the
        ' template never loses a selection.
        Return wSelectedValue
    End Function

    ''' <summary>
    ''' Copies the text annotation settings into the template: the reference combo, page, format,
    ''' colors, hold and inside flags, base point, position, margins, spacing, orientation,
    ''' direction and word-wrap values, and then the font details from the font list view.
    ''' </summary>
    Private Sub PasteAnnoTextProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoTextOpenReference"), "cboPasteAnnoTextOpenReference"), "cboPasteAnnoTextOpenReference")
            aTemplate.AddData(.Thread("txtPasteAnnoTextPage").DataValue("Text"), "txtPasteAnnoTextPage")
            aTemplate.AddData(.Thread("txtPasteAnnoTextFormat").DataValue("Text"), "txtPasteAnnoTextFormat")
            ' The font display checkbox is written only when its node exists, so its key is absent
            ' from the template for settings without it, unlike the entries after it, which are
            ' read unconditionally.
            If .Exists("chkPasteAnnoTextFontDisp") Then
                aTemplate.AddData(.Thread("chkPasteAnnoTextFontDisp").DataValue("Checked"), "chkPasteAnnoTextFontDisp")
            End If
            ' Both color combos pass through GetComboText, so a numeric color value becomes
            ' "#RRGGBB" when no mapped text exists.
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoTextBackColor"), "cboPasteAnnoTextBackColor"), "cboPasteAnnoTextBackColor")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoTextForeColor"), "cboPasteAnnoTextForeColor"), "cboPasteAnnoTextForeColor")
            aTemplate.AddData(.Thread("chkPasteAnnoTextHold").DataValue("Checked"), "chkPasteAnnoTextHold")
            aTemplate.AddData(.Thread("chkPasteAnnoTextInside").DataValue("Checked"), "chkPasteAnnoTextInside")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoTextBasePoint"), "cboPasteAnnoTextBasePoint"), "cboPasteAnnoTextBasePoint")
            aTemplate.AddData(.Thread("txtPasteAnnoTextY").DataValue("Text"), "txtPasteAnnoTextY")
            aTemplate.AddData(.Thread("txtPasteAnnoTextX").DataValue("Text"), "txtPasteAnnoTextX")
            aTemplate.AddData(.Thread("txtPasteAnnoTextLeftMargin").DataValue("Text"), "txtPasteAnnoTextLeftMargin")
            aTemplate.AddData(.Thread("txtPasteAnnoTextBottomMargin").DataValue("Text"), "txtPasteAnnoTextBottomMargin")
            aTemplate.AddData(.Thread("txtPasteAnnoTextRightMargin").DataValue("Text"), "txtPasteAnnoTextRightMargin")
            aTemplate.AddData(.Thread("txtPasteAnnoTextTopMargin").DataValue("Text"), "txtPasteAnnoTextTopMargin")
            aTemplate.AddData(.Thread("txtPasteAnnoTextSpacing").DataValue("Text"), "txtPasteAnnoTextSpacing")
            aTemplate.AddData(.Thread("txtPasteAnnoTextLineSpace").DataValue("Text"), "txtPasteAnnoTextLineSpace")
            aTemplate.AddData(.Thread("txtPasteAnnoTextOrientation").DataValue("Text"), "txtPasteAnnoTextOrientation")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoTextDirection"), "cboPasteAnnoTextDirection"), "cboPasteAnnoTextDirection")
            aTemplate.AddData(.Thread("chkPasteAnnoTextWordWrapAutoHeight").DataValue("Checked"), "chkPasteAnnoTextWordWrapAutoHeight")
            aTemplate.AddData(.Thread("txtPasteAnnoTextWordWrapHeight").DataValue("Text"), "txtPasteAnnoTextWordWrapHeight")
            aTemplate.AddData(.Thread("txtPasteAnnoTextWordWrapWidth").DataValue("Text"), "txtPasteAnnoTextWordWrapWidth")
            aTemplate.AddData(.Thread("chkPasteAnnoTextWordWrap").DataValue("Checked"), "chkPasteAnnoTextWordWrap")
            ' The font data lives as sub-item nodes under the list view's item node; the inner
            ' With rebinds the leading dot to that item node.
            With .ThreadOfPath("\livPasteAnnoTextFont\ListViewItem")
                ' The seven font entries are added only when the first one's node is present, and
                ' all seven are then read assuming they exist together; each is stored under its
                ' own node name.
                If .Exists("フォント名") Then
                    aTemplate.AddData(.ThreadOfPath("\フォント名\SubItem\").DataValue("Value"), "フォント名")
                    aTemplate.AddData(.ThreadOfPath("\フォントサイズ\SubItem\").DataValue("Value"), "フォントサイズ")
                    aTemplate.AddData(.ThreadOfPath("\太字\SubItem\").DataValue("Value"), "太字")
                    aTemplate.AddData(.ThreadOfPath("\斜体\SubItem\").DataValue("Value"), "斜体")
                    aTemplate.AddData(.ThreadOfPath("\取り消し線\SubItem\").DataValue("Value"), "取り消し線")
                    aTemplate.AddData(.ThreadOfPath("\下線\SubItem\").DataValue("Value"), "下線")
                    aTemplate.AddData(.ThreadOfPath("\文字セット\SubItem\").DataValue("Value"), "文字セット")
                End If
            End With
        End With
    End Sub

    ''' <summary>
    ''' Copies the QR code annotation settings: reference, page, encoded text, position, cell size,
    ''' level, margin, DPI, base point and the hold and inside flags. Every node is read
    ''' unconditionally.
    ''' </summary>
    Private Sub PasteAnnoQrProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoQrOpenReference"), "cboPasteAnnoQrOpenReference"), "cboPasteAnnoQrOpenReference")
            aTemplate.AddData(.Thread("txtPasteAnnoQrPage").DataValue("Text"), "txtPasteAnnoQrPage")
            aTemplate.AddData(.Thread("txtPasteAnnoQrText").DataValue("Text"), "txtPasteAnnoQrText")
            aTemplate.AddData(.Thread("txtPasteAnnoQrX").DataValue("Text"), "txtPasteAnnoQrX")
            aTemplate.AddData(.Thread("txtPasteAnnoQrY").DataValue("Text"), "txtPasteAnnoQrY")
            aTemplate.AddData(.Thread("txtPasteAnnoQrCellSize").DataValue("Text"), "txtPasteAnnoQrCellSize")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoQrLevel"), "cboPasteAnnoQrLevel"), "cboPasteAnnoQrLevel")
            aTemplate.AddData(.Thread("txtPasteAnnoQrMargin").DataValue("Text"), "txtPasteAnnoQrMargin")
            aTemplate.AddData(.Thread("txtPasteAnnoQrDpi").DataValue("Text"), "txtPasteAnnoQrDpi")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoQrBasePoint"), "cboPasteAnnoQrBasePoint"), "cboPasteAnnoQrBasePoint")
            aTemplate.AddData(.Thread("chkPasteAnnoQrHold").DataValue("Checked"), "chkPasteAnnoQrHold")
            aTemplate.AddData(.Thread("chkPasteAnnoQrInside").DataValue("Checked"), "chkPasteAnnoQrInside")
        End With
    End Sub

    ''' <summary>
    ''' Copies the image annotation settings: reference, page, image file, position, base point and
    ''' the hold and inside flags, plus the size and DPI group when present.
    ''' </summary>
    Private Sub PasteAnnoImageProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoImageOpenReference"), "cboPasteAnnoImageOpenReference"), "cboPasteAnnoImageOpenReference")
            aTemplate.AddData(.Thread("txtPasteAnnoImagePage").DataValue("Text"), "txtPasteAnnoImagePage")
            aTemplate.AddData(.Thread("txtPasteAnnoImageFile").DataValue("Text"), "txtPasteAnnoImageFile")
            aTemplate.AddData(.Thread("txtPasteAnnoImageX").DataValue("Text"), "txtPasteAnnoImageX")
            aTemplate.AddData(.Thread("txtPasteAnnoImageY").DataValue("Text"), "txtPasteAnnoImageY")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoImageBasePoint"), "cboPasteAnnoImageBasePoint"), "cboPasteAnnoImageBasePoint")
            aTemplate.AddData(.Thread("chkPasteAnnoImageHold").DataValue("Checked"), "chkPasteAnnoImageHold")
            aTemplate.AddData(.Thread("chkPasteAnnoImageInside").DataValue("Checked"), "chkPasteAnnoImageInside")
            ' The height node alone gates four entries; width, DPI and DPI handling are read on
            ' the assumption that they exist whenever height does. Without height none of the four
            ' keys is written.
            If .Exists("txtPasteAnnoImageHeight") Then
                aTemplate.AddData(.Thread("txtPasteAnnoImageHeight").DataValue("Text"), "txtPasteAnnoImageHeight")
                aTemplate.AddData(.Thread("txtPasteAnnoImageWidth").DataValue("Text"), "txtPasteAnnoImageWidth")
                aTemplate.AddData(.Thread("txtPasteAnnoImageDpi").DataValue("Text"), "txtPasteAnnoImageDpi")
                aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoImageDpiHandling"), "cboPasteAnnoImageDpiHandling"), "cboPasteAnnoImageDpiHandling")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Copies the rectangle annotation settings: placement, size, border on/off with its color and
    ''' width, and fill on/off with its color and transparency flag. Both colors use GetComboText,
    ''' so numeric colors become hex text.
    ''' </summary>
    Private Sub PasteAnnoRectProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoRectOpenReference"), "cboPasteAnnoRectOpenReference"), "cboPasteAnnoRectOpenReference")
            aTemplate.AddData(.Thread("txtPasteAnnoRectPage").DataValue("Text"), "txtPasteAnnoRectPage")
            aTemplate.AddData(.Thread("txtPasteAnnoRectX").DataValue("Text"), "txtPasteAnnoRectX")
            aTemplate.AddData(.Thread("txtPasteAnnoRectY").DataValue("Text"), "txtPasteAnnoRectY")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoRectBasePoint"), "cboPasteAnnoRectBasePoint"), "cboPasteAnnoRectBasePoint")
            aTemplate.AddData(.Thread("chkPasteAnnoRectHold").DataValue("Checked"), "chkPasteAnnoRectHold")
            aTemplate.AddData(.Thread("chkPasteAnnoRectInside").DataValue("Checked"), "chkPasteAnnoRectInside")
            aTemplate.AddData(.Thread("txtPasteAnnoRectWidth").DataValue("Text"), "txtPasteAnnoRectWidth")
            aTemplate.AddData(.Thread("txtPasteAnnoRectHeight").DataValue("Text"), "txtPasteAnnoRectHeight")
            aTemplate.AddData(.Thread("chkPasteAnnoRectBorder").DataValue("Checked"), "chkPasteAnnoRectBorder")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoRectBorderColor"), "cboPasteAnnoRectBorderColor"), "cboPasteAnnoRectBorderColor")
            aTemplate.AddData(.Thread("txtPasteAnnoRectBorderWidth").DataValue("Text"), "txtPasteAnnoRectBorderWidth")
            aTemplate.AddData(.Thread("chkPasteAnnoRectFill").DataValue("Checked"), "chkPasteAnnoRectFill")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoRectFillColor"), "cboPasteAnnoRectFillColor"), "cboPasteAnnoRectFillColor")
            aTemplate.AddData(.Thread("chkPasteAnnoRectFillTransparent").DataValue("Checked"), "chkPasteAnnoRectFillTransparent")
        End With
    End Sub

    ''' <summary>
    ''' Copies the straight-line annotation settings: placement, horizontal and vertical vector,
    ''' border width, type, color and transparency, and arrowhead type and style.
    ''' </summary>
    Private Sub PasteAnnoStraightLineProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoStraightLineOpenReference"), "cboPasteAnnoStraightLineOpenReference"), "cboPasteAnnoStraightLineOpenReference")
            aTemplate.AddData(.Thread("txtPasteAnnoStraightLinePage").DataValue("Text"), "txtPasteAnnoStraightLinePage")
            aTemplate.AddData(.Thread("txtPasteAnnoStraightLineX").DataValue("Text"), "txtPasteAnnoStraightLineX")
            aTemplate.AddData(.Thread("txtPasteAnnoStraightLineY").DataValue("Text"), "txtPasteAnnoStraightLineY")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoStraightLineBasePoint"), "cboPasteAnnoStraightLineBasePoint"), "cboPasteAnnoStraightLineBasePoint")
            aTemplate.AddData(.Thread("chkPasteAnnoStraightLineHold").DataValue("Checked"), "chkPasteAnnoStraightLineHold")
            aTemplate.AddData(.Thread("chkPasteAnnoStraightLineInside").DataValue("Checked"), "chkPasteAnnoStraightLineInside")
            aTemplate.AddData(.Thread("txtPasteAnnoStraightLineHorVec").DataValue("Text"), "txtPasteAnnoStraightLineHorVec")
            aTemplate.AddData(.Thread("txtPasteAnnoStraightLineVerVec").DataValue("Text"), "txtPasteAnnoStraightLineVerVec")
            aTemplate.AddData(.Thread("txtPasteAnnoStraightLineBorderWidth").DataValue("Text"), "txtPasteAnnoStraightLineBorderWidth")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoStraightLineBorderType"), "cboPasteAnnoStraightLineBorderType"), "cboPasteAnnoStraightLineBorderType")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoStraightLineBorderColor"), "cboPasteAnnoStraightLineBorderColor"), "cboPasteAnnoStraightLineBorderColor")
            aTemplate.AddData(.Thread("chkPasteAnnoStraightLineBorderTransparent").DataValue("Checked"), "chkPasteAnnoStraightLineBorderTransparent")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoStraightLineArrowheadType"), "cboPasteAnnoStraightLineArrowheadType"), "cboPasteAnnoStraightLineArrowheadType")
            aTemplate.AddData(GetComboText(.Thread("cboPasteAnnoStraightLineArrowheadStyle"), "cboPasteAnnoStraightLineArrowheadStyle"), "cboPasteAnnoStraightLineArrowheadStyle")
        End With
    End Sub

    ''' <summary>
    ''' The print operation records only its input file path.
    ''' </summary>
    Private Sub PrintXdwProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(.Thread("txtPrintXdwInputFile").DataValue("Text"), "txtPrintXdwInputFile")
        End With
    End Sub

    ''' <summary>
    ''' Copies the imaging settings as two parallel groups, color, DPI and DPI type, one for image
    ''' documents and one for application documents, under their separate control names.
    ''' </summary>
    Private Sub ImagingXdwProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(.Thread("txtImagingXdwInputFile").DataValue("Text"), "txtImagingXdwInputFile")
            aTemplate.AddData(GetComboText(.Thread("cboImagingXdwColorForImageXdw"), "cboImagingXdwColorForImageXdw"), "cboImagingXdwColorForImageXdw")
            aTemplate.AddData(.Thread("txtImagingXdwDpiForImageXdw").DataValue("Text"), "txtImagingXdwDpiForImageXdw")
            aTemplate.AddData(GetComboText(.Thread("cboImagingXdwColorForAppXdw"), "cboImagingXdwColorForAppXdw"), "cboImagingXdwColorForAppXdw")
            aTemplate.AddData(.Thread("txtImagingXdwDpiForAppXdw").DataValue("Text"), "txtImagingXdwDpiForAppXdw")
            aTemplate.AddData(GetComboText(.Thread("cboImagingXdwDpiTypeForAppXdw"), "cboImagingXdwDpiTypeForAppXdw"), "cboImagingXdwDpiTypeForAppXdw")
            aTemplate.AddData(GetComboText(.Thread("cboImagingXdwDpiTypeForImageXdw"), "cboImagingXdwDpiTypeForImageXdw"), "cboImagingXdwDpiTypeForImageXdw")
        End With
    End Sub

    ''' <summary>
    ''' Copies the OCR settings (reference, match mode, tags, regular expression, engine options,
    ''' language flags, area rectangle fields and split options) and then appends one child entry
    ''' per row of the area rectangle list view.
    ''' </summary>
    Private Sub OcrProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            aTemplate.AddData(GetComboText(.Thread("cboOcrOpenReference"), "cboOcrOpenReference"), "cboOcrOpenReference")
            ' Both radio buttons are written with their own Checked values, so the template
            ' carries the choice as two flags rather than one combined value.
            aTemplate.AddData(.Thread("rdoOcrRegexp").DataValue("Checked"), "rdoOcrRegexp")
            aTemplate.AddData(.Thread("rdoOcrTag").DataValue("Checked"), "rdoOcrTag")
            aTemplate.AddData(.Thread("txtOcrPage").DataValue("Text"), "txtOcrPage")
            aTemplate.AddData(.Thread("txtOcrEndTag").DataValue("Text"), "txtOcrEndTag")
            aTemplate.AddData(.Thread("txtOcrStartTag").DataValue("Text"), "txtOcrStartTag")
            aTemplate.AddData(.Thread("txtOcrRegexp").DataValue("Text"), "txtOcrRegexp")
            aTemplate.AddData(.Thread("chkOcrGlobalMatch").DataValue("Checked"), "chkOcrGlobalMatch")
            aTemplate.AddData(.Thread("chkOcrTextExtraction").DataValue("Checked"), "chkOcrTextExtraction")
            aTemplate.AddData(GetComboText(.Thread("cboOcrForm"), "cboOcrForm"), "cboOcrForm")
            aTemplate.AddData(GetComboText(.Thread("cboOcrPriorityV9"), "cboOcrPriorityV9"), "cboOcrPriorityV9")
            aTemplate.AddData(GetComboText(.Thread("cboOcrPriorityV7"), "cboOcrPriorityV7"), "cboOcrPriorityV7")
            aTemplate.AddData(GetComboText(.Thread("cboOcrColumn"), "cboOcrColumn"), "cboOcrColumn")
            aTemplate.AddData(GetComboText(.Thread("cboOcrNoiseReduction"), "cboOcrNoiseReduction"), "cboOcrNoiseReduction")
            aTemplate.AddData(GetComboText(.Thread("cboOcrAutoDeskew"), "cboOcrAutoDeskew"), "cboOcrAutoDeskew")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9Japanese").DataValue("Checked"), "chkOcrLanguagesV9Japanese")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9English").DataValue("Checked"), "chkOcrLanguagesV9English")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9SimplifiedChinese").DataValue("Checked"), "chkOcrLanguagesV9SimplifiedChinese")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9TraditionalChinese").DataValue("Checked"), "chkOcrLanguagesV9TraditionalChinese")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9Thai").DataValue("Checked"), "chkOcrLanguagesV9Thai")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9Korean").DataValue("Checked"), "chkOcrLanguagesV9Korean")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9Vietnamese").DataValue("Checked"), "chkOcrLanguagesV9Vietnamese")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9Indonesian").DataValue("Checked"), "chkOcrLanguagesV9Indonesian")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9Malay").DataValue("Checked"), "chkOcrLanguagesV9Malay")
            aTemplate.AddData(.Thread("chkOcrLanguagesV9Tagalog").DataValue("Checked"), "chkOcrLanguagesV9Tagalog")
            aTemplate.AddData(GetComboText(.Thread("cboOcrLanguageV7"), "cboOcrLanguageV7"), "cboOcrLanguageV7")
            aTemplate.AddData(.Thread("txtOcrAreaRectsHeight").DataValue("Text"), "txtOcrAreaRectsHeight")
            aTemplate.AddData(.Thread("txtOcrAreaRectsWidth").DataValue("Text"), "txtOcrAreaRectsWidth")
            aTemplate.AddData(.Thread("txtOcrAreaRectsY").DataValue("Text"), "txtOcrAreaRectsY")
            aTemplate.AddData(.Thread("txtOcrAreaRectsX").DataValue("Text"), "txtOcrAreaRectsX")
            aTemplate.AddData(GetComboText(.Thread("cboOcrHalfSizeChar"), "cboOcrHalfSizeChar"), "cboOcrHalfSizeChar")
            aTemplate.AddData(GetComboText(.Thread("cboOcrInsertSpaceCharacter"), "cboOcrInsertSpaceCharacter"), "cboOcrInsertSpaceCharacter")
            aTemplate.AddData(GetComboText(.Thread("cboOcrEngineLevel"), "cboOcrEngineLevel"), "cboOcrEngineLevel")
            aTemplate.AddData(.Thread("chkOcrSplitMark").DataValue("Checked"), "chkOcrSplitMark")
            aTemplate.AddData(.Thread("txtOcrSplitData").DataValue("Text"), "txtOcrSplitData")
            aTemplate.AddData(GetComboText(.Thread("cboOcrLanguageMixedRateV7"), "cboOcrLanguageMixedRateV7"), "cboOcrLanguageMixedRateV7")
            ' Each key under the list view's item node stands for one rectangle row; an empty node
            ' gives no iterations and so no list entries.
            With .ThreadOfPath("\livOcrAreaRectsList\ListViewItem\")
                For Each wKey In .Keys
                    ' Each row goes into a new unnamed child created under "List", so rows stay
                    ' separate and keep the order in which Keys returns them.
                    Dim wList As DataClass = aTemplate.CreateThread("List").CreateThread("")
                    ' The row's Text comes from the sub-item whose name equals the row key itself,
                    ' while Y, Width and Height come from fixed sub-item names.
                    wList.AddData(.Thread(wKey).Thread("SubItem").DataValue(wKey), "Text")
                    wList.AddData(.Thread(wKey).Thread("SubItem").DataValue("Y"), "Y")
                    wList.AddData(.Thread(wKey).Thread("SubItem").DataValue("Width"), "Width")
                    wList.AddData(.Thread(wKey).Thread("SubItem").DataValue("Height"), "Height")
                Next
            End With
        End With
    End Sub

    ''' <summary>
    ''' Copies the conversion settings: target file, auto rotation, size file and size choices,
    ''' compression, overlap, rename and output folder, and then the optional user data and
    ''' pre-conversion PDF-to-image groups.
    ''' </summary>
    Private Sub ConvertXdwProc(aTemplate As DataClass, aSetting As TreeDBClass)
        With aSetting
            ' The target file appears both as combo text and as a text box value, each under its
            ' own control name.
            aTemplate.AddData(GetComboText(.Thread("cboConvertXdwTargetFile"), "cboConvertXdwTargetFile"), "cboConvertXdwTargetFile")
            aTemplate.AddData(.Thread("txtConvertXdwTargetFile").DataValue("Text"), "txtConvertXdwTargetFile")
            aTemplate.AddData(.Thread("chkConvertXdwAutoRotation").DataValue("Checked"), "chkConvertXdwAutoRotation")
            aTemplate.AddData(.Thread("txtConvertXdwSizeFile").DataValue("Text"), "txtConvertXdwSizeFile")
            aTemplate.AddData(.Thread("chkConvertXdwSizeFile").DataValue("Checked"), "chkConvertXdwSizeFile")
            aTemplate.AddData(GetComboText(.Thread("cboConvertXdwSizeSelect"), "cboConvertXdwSizeSelect"), "cboConvertXdwSizeSelect")
            aTemplate.AddData(GetComboText(.Thread("cboConvertXdwSizePattern"), "cboConvertXdwSizePattern"), "cboConvertXdwSizePattern")
            aTemplate.AddData(GetComboText(.Thread("cboConvertXdwCompress"), "cboConvertXdwCompress"), "cboConvertXdwCompress")
            aTemplate.AddData(GetComboText(.Thread("cboConvertXdwOverlap"), "cboConvertXdwOverlap"), "cboConvertXdwOverlap")
            aTemplate.AddData(.Thread("txtConvertXdwRename").DataValue("Text"), "txtConvertXdwRename")
            aTemplate.AddData(.Thread("chkConvertXdwRename").DataValue("Checked"), "chkConvertXdwRename")
            aTemplate.AddData(.Thread("txtConvertXdwToFolder").DataValue("Text"), "txtConvertXdwToFolder")
            ' When the node is missing, "False" is written instead, so this key is present in the
            ' template whether or not the setting has it.
            If .Exists("chkConvertXdwSetFileNameToUserData") Then
                aTemplate.AddData(.Thread("chkConvertXdwSetFileNameToUserData").DataValue("Checked"), "chkConvertXdwSetFileNameToUserData")
            Else
                aTemplate.AddData("False", "chkConvertXdwSetFileNameToUserData")
            End If
            ' The PDF-to-image flag gates its DPI and the three anti-aliasing flags; every branch
            ' below writes all five keys so that readers of the template always find them.
            If .Exists("chkConvertXdwBeforePdfToImage") Then
                aTemplate.AddData(.Thread("chkConvertXdwBeforePdfToImage").DataValue("Checked"), "chkConvertXdwBeforePdfToImage")
                aTemplate.AddData(.Thread("txtConvertXdwBeforePdfToImageDpi").DataValue("Text"), "txtConvertXdwBeforePdfToImageDpi")
                ' The text anti-aliasing node alone gates the path and image flags, which are read
                ' assuming all three exist together; otherwise all three become "False".
                If .Exists("chkConvertXdwBeforePdfToImageAntiAliasingText") Then
                    aTemplate.AddData(.Thread("chkConvertXdwBeforePdfToImageAntiAliasingText").DataValue("Checked"), "chkConvertXdwBeforePdfToImageAntiAliasingText")
                    aTemplate.AddData(.Thread("chkConvertXdwBeforePdfToImageAntiAliasingPath").DataValue("Checked"), "chkConvertXdwBeforePdfToImageAntiAliasingPath")
                    aTemplate.AddData(.Thread("chkConvertXdwBeforePdfToImageAntiAliasingImage").DataValue("Checked"), "chkConvertXdwBeforePdfToImageAntiAliasingImage")
                Else
                    aTemplate.AddData("False", "chkConvertXdwBeforePdfToImageAntiAliasingText")
                    aTemplate.AddData("False", "chkConvertXdwBeforePdfToImageAntiAliasingPath")
                    aTemplate.AddData("False", "chkConvertXdwBeforePdfToImageAntiAliasingImage")
                End If
            Else
                ' With no PDF-to-image group at all, each flag defaults to "False" and the DPI to
                ' an empty string, the same five keys the present case writes.
                aTemplate.AddData("False", "chkConvertXdwBeforePdfToImage")
                aTemplate.AddData("", "txtConvertXdwBeforePdfToImageDpi")
                aTemplate.AddData("False", "chkConvertXdwBeforePdfToImageAntiAliasingText")
                aTemplate.AddData("False", "chkConvertXdwBeforePdfToImageAntiAliasingPath")
                aTemplate.AddData("False", "chkConvertXdwBeforePdfToImageAntiAliasingImage")
            End If
        End With
    End Sub
#End Region

End Class
