' Checks the active drawing against settings read through iniFile and appends HTML table rows to a
' per-file report. CheckText runs two independent checks, one on fonts and one on text heights.
' Each check walks every layout: the model layout through ModelSpace, and each other layout by
' making it active and then walking PaperSpace, which leaves the document on the last layout
' visited. CheckLayernames compares every layer name against a supplied list. Each check adds at
' most one error, to ReportList(iPos), FileListErrors(iPos) and the shared noOfglobalErrors, and a
' row without errors is written only when ShowAll is set.
Partial Public Class FormMain
    Inherits Form

    ''' <summary>
    ''' iList picks the settings suffix, so iList 2 reads sections and keys ending in "F2". iPos
    ''' picks the report slot. Arrays are reference types, so writing ReportList(iPos) and
    ''' FileListErrors(iPos) changes the caller's arrays even though they are passed ByVal.
    ''' </summary>
    Private Sub CheckText(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        Dim RtnFont As Boolean
        Dim RtnBigFont As Boolean
        Dim TextTypeHeight As Long
        Dim TextTypeWidth As Long
        Dim ok As Boolean
        Dim found As Boolean
        Dim exists As Boolean
        Dim sFont As String
        Dim FontList As String
        Dim TextLayoutObj As TeighaX.IAcadLayout
        Dim AcadTextObj As TeighaX.IAcadText
        Dim AcadMTextObj As TeighaX.IAcadMText
        Dim AcadStyleObj As TeighaX.IAcadTextStyle
        Dim errors As Integer
        Dim shxPos As Integer
        Dim i As Integer
        Dim sTmp As String
        Dim tolerance As Double
        Dim txtSizeObj As Double
        Dim LT As Object
        Dim otherFonts() As String
        Dim TextElement As Object

        ' errors counts report rows, not fonts. It goes from 0 to 1 at the first unapproved font
        ' or failure and never higher, so a file with ten bad fonts still adds one error.
        errors = 0
        FontList = ""
        sFont = ""
        ' ReDim to -1 gives an empty array. otherFonts collects each unapproved name already
        ' written, so a name appears in the row only once.
        ReDim otherFonts(-1)

        'Skall textobjekt kontrolleras
        If iniFile.GetString("AutoCad.Text", "AutoCad.Text.Font.F" & iList, "False") = "True" Then

            'Lista uppteckningen som skall användas i rapporten
            FontList = FontList & "<tr><td class=""nmiddle""><b>Fonter (godkända)</b></td>"
            ' Any exception in the walk, including one from a COM call, ends the whole font check
            ' at once, and the Catch below records that in the row.
            Try
                'Hämta fontnamnet för de olika objekten av typen Text
                For Each TextLayoutObj In odaApp.ActiveDocument.Layouts
                    'Modellområdet
                    If TextLayoutObj.Name.ToUpper = "MODEL" Then

                        ' Each model-space entity is judged separately. Only AcDbText and
                        ' AcDbMText set ok, and every other entity type is passed over.
                        For Each TextElement In odaApp.ActiveDocument.ModelSpace

                            ok = False
                            'Text
                            If TextElement.ObjectName = "AcDbText" Then
                                ok = True
                                AcadTextObj = TextElement
                                ' found stays False unless a style with the entity's style name is
                                ' found and its font is in the approved list.
                                found = False

                                'Hämta fontnamnet från objekten av typen Text
                                For Each AcadStyleObj In odaApp.ActiveDocument.TextStyles
                                    ' Style names are matched without regard to case, so an entity
                                    ' styled "standard" finds the style "Standard".
                                    If UCase(AcadTextObj.StyleName) = UCase(AcadStyleObj.Name) Then
                                        ' GetFont fills sFont by reference with the typeface name.
                                        ' When that name comes back empty, the font file name is
                                        ' used instead, so shape-file styles are still compared.
                                        AcadStyleObj.GetFont(sFont, RtnBigFont, RtnFont, TextTypeWidth, TextTypeHeight)
                                        If sFont = "" Then
                                            ' InStr is 1-based and returns 0 when ".SHX" is
                                            ' absent. For "romans.shx", shxPos is 7 and
                                            ' Substring(0, 6) gives "romans". Anything after the
                                            ' extension is dropped as well.
                                            shxPos = InStr(UCase(AcadStyleObj.fontFile), ".SHX", CompareMethod.Text)
                                            If shxPos > 0 Then
                                                sFont = AcadStyleObj.fontFile.Substring(0, shxPos - 1)
                                            Else
                                                sFont = AcadStyleObj.fontFile
                                            End If
                                        End If

                                        'Hämta fonten och inför rätt fontnamn
                                        i = 1
                                        ' The approved fonts are read as keys 1, 2, 3 and so on
                                        ' until the first empty value. A missing key 2 therefore
                                        ' hides key 3 and every later key.
                                        sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        While sTmp <> ""
                                            If UCase(sTmp) = UCase(sFont) Then
                                                found = True
                                                ' Exit For leaves the enclosing For Each over text
                                                ' styles, not only the While, so no further styles
                                                ' are looked at once the font is approved.
                                                Exit For
                                            End If
                                            i = i + 1
                                            sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        End While
                                    End If
                                Next
                                'Mtext
                            ElseIf TextElement.ObjectName = "AcDbMText" Then
                                ok = True
                                AcadMTextObj = TextElement
                                ' MText follows the same path as single-line text: the style is
                                ' found by name, its font is resolved, and that font is looked up
                                ' in the same approved list.
                                found = False

                                'Hämta fontnamnet från objekten av typen Text
                                For Each AcadStyleObj In odaApp.ActiveDocument.TextStyles
                                    If UCase(AcadMTextObj.StyleName) = UCase(AcadStyleObj.Name) Then
                                        AcadStyleObj.GetFont(sFont, RtnBigFont, RtnFont, TextTypeWidth, TextTypeHeight)
                                        If sFont = "" Then
                                            shxPos = InStr(UCase(AcadStyleObj.fontFile), ".SHX", CompareMethod.Text)
                                            If shxPos > 0 Then
                                                sFont = AcadStyleObj.fontFile.Substring(0, shxPos - 1)
                                            Else
                                                sFont = AcadStyleObj.fontFile
                                            End If
                                        End If

                                        'Hämta fonten och inför rätt fontnamn
                                        i = 1
                                        sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        While sTmp <> ""
                                            If UCase(sTmp) = UCase(sFont) Then
                                                found = True
                                                Exit For
                                            End If
                                            i = i + 1
                                            sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        End While
                                    End If
                                Next
                            End If

                            'Godkänd font för en textrad
                            If ok AndAlso Not found Then
                                exists = False
                                ' Linear scan of the names already reported. The list stays short
                                ' because it holds distinct fonts only.
                                For i = 0 To otherFonts.Length - 1
                                    If otherFonts(i) = sFont Then
                                        exists = True
                                    End If
                                Next
                                If exists = False Then
                                    ' Grows the array by one and keeps the existing entries. The
                                    ' new last slot then takes the font name.
                                    ReDim Preserve otherFonts(otherFonts.Length)
                                    otherFonts(otherFonts.Length - 1) = sFont
                                End If

                                ' The first unapproved font opens the red cell. Later fonts are
                                ' added only if new, so fonts A, B, A in that order produce "A,
                                ' B".
                                If errors = 0 Then
                                    FontList = FontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fonter: " & sFont
                                    errors = errors + 1
                                Else
                                    If exists = False Then
                                        FontList = FontList & ", " & sFont
                                    End If
                                End If
                            End If

                        Next
                    Else
                        'mellanrummet
                        odaApp.ActiveDocument.ActiveLayout = TextLayoutObj
                        ' Making this layout active causes PaperSpace to return this layout's
                        ' entities. The change is not undone, so the active layout after the loop
                        ' is the last non-model one.
                        For Each TextElement In odaApp.ActiveDocument.PaperSpace

                            ' The paper-space logic is identical to the model-space branch above.
                            ' Font names are collected into the same otherFonts and FontList, so
                            ' one row covers all layouts.
                            ok = False
                            'Text
                            If TextElement.ObjectName = "AcDbText" Then
                                ok = True
                                AcadTextObj = TextElement
                                found = False

                                'Hämta fontnamnet från objekten av typen Text
                                For Each AcadStyleObj In odaApp.ActiveDocument.TextStyles
                                    If UCase(AcadTextObj.StyleName) = UCase(AcadStyleObj.Name) Then
                                        AcadStyleObj.GetFont(sFont, RtnBigFont, RtnFont, TextTypeWidth, TextTypeHeight)
                                        If sFont = "" Then
                                            shxPos = InStr(UCase(AcadStyleObj.fontFile), ".SHX", CompareMethod.Text)
                                            If shxPos > 0 Then
                                                sFont = AcadStyleObj.fontFile.Substring(0, shxPos - 1)
                                            Else
                                                sFont = AcadStyleObj.fontFile
                                            End If
                                        End If

                                        'Hämta fonten och inför rätt fontnamn
                                        i = 1
                                        sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        While sTmp <> ""
                                            If UCase(sTmp) = UCase(sFont) Then
                                                found = True
                                                Exit For
                                            End If
                                            i = i + 1
                                            sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        End While
                                    End If
                                Next
                                'Mtext
                            ElseIf TextElement.ObjectName = "AcDbMText" Then
                                ok = True
                                AcadMTextObj = TextElement
                                found = False

                                'Hämta fontnamnet från objekten av typen Text
                                For Each AcadStyleObj In odaApp.ActiveDocument.TextStyles
                                    If UCase(AcadMTextObj.StyleName) = UCase(AcadStyleObj.Name) Then
                                        AcadStyleObj.GetFont(sFont, RtnBigFont, RtnFont, TextTypeWidth, TextTypeHeight)
                                        If sFont = "" Then
                                            shxPos = InStr(UCase(AcadStyleObj.fontFile), ".SHX", CompareMethod.Text)
                                            If shxPos > 0 Then
                                                sFont = AcadStyleObj.fontFile.Substring(0, shxPos - 1)
                                            Else
                                                sFont = AcadStyleObj.fontFile
                                            End If
                                        End If

                                        'Hämta fonten och inför rätt fontnamn
                                        i = 1
                                        sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        While sTmp <> ""
                                            If UCase(sTmp) = UCase(sFont) Then
                                                found = True
                                                Exit For
                                            End If
                                            i = i + 1
                                            sTmp = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        End While
                                    End If
                                Next
                            End If

                            'Godkänd font för en textrad
                            If ok AndAlso Not found Then
                                exists = False
                                For i = 0 To otherFonts.Length - 1
                                    If otherFonts(i) = sFont Then
                                        exists = True
                                    End If
                                Next
                                If exists = False Then
                                    ReDim Preserve otherFonts(otherFonts.Length)
                                    otherFonts(otherFonts.Length - 1) = sFont
                                End If

                                If errors = 0 Then
                                    FontList = FontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fonter: " & sFont
                                    errors = errors + 1
                                Else
                                    If exists = False Then
                                        FontList = FontList & ", " & sFont
                                    End If
                                End If
                            End If

                        Next
                    End If
                Next

            Catch ex As Exception
                ' If nothing was reported yet, the failure opens the red cell and counts as the
                ' row's one error. Otherwise a note is added to the open list and the count stays
                ' at 1.
                If errors = 0 Then
                    FontList = FontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras"
                    errors = errors + 1
                Else
                    FontList = FontList & " (kontrollen avbröts)"
                End If
            End Try

            ' Either writes the green cell or closes the red cell opened earlier, so the row
            ' always ends with a closed row tag.
            If errors = 0 Then
                FontList = FontList & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga fonter godkända.</font></td></tr>"
            Else
                FontList = FontList & ".</font></td></tr>"
            End If

            ' Rows without errors reach the report only when ShowAll is set. A failing row is
            ' always written.
            If errors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & FontList
            End If
            ' Adds 0 or 1 to this file's error total.
            FileListErrors(iPos) = FileListErrors(iPos) + errors
        End If
        ' This line is outside the If. When the font check is switched off, errors is still 0, so
        ' nothing is added.
        noOfglobalErrors = noOfglobalErrors + errors

        'Skall textobjekt kontrolleras
        errors = 0
        FontList = ""
        ' Reset for the size check. otherFonts is reused to hold sizes as strings, so sizes
        ' already seen in the font pass cannot collide.
        ReDim otherFonts(-1)
        If iniFile.GetString("AutoCad.Text", "AutoCad.Text.Size.F" & iList, "False") = "True" Then

            'Lista uppteckningen som skall användas i rapporten
            FontList = FontList & "<tr><td class=""nmiddle""><b>Fontstorlekar (godkända)</b></td>"
            ' As with fonts, any exception ends the whole size check and is reported as one error
            ' in this row.
            Try

                ' CDbl parses with the current culture. A value it cannot parse throws into the
                ' Catch before any entity is read, so the row reports that the check could not be
                ' carried through.
                tolerance = CDbl(iniFile.GetString("AutoCad.Text.Size.F" & iList, "Tolerance", "0"))

                'Hämta fontstorlekarna för de olika objekten av typen Text
                For Each TextLayoutObj In odaApp.ActiveDocument.Layouts
                    'Modellområdet
                    If TextLayoutObj.Name.ToUpper = "MODEL" Then

                        ' LTSCALE is read for each model layout. Model-space heights are divided
                        ' by it before the comparison, while paper-space heights below are used as
                        ' they stand.
                        LT = odaApp.ActiveDocument.GetVariable("LTSCALE")
                        For Each TextElement In odaApp.ActiveDocument.ModelSpace

                            'Fler objektnamn som skall kontrolleras
                            ok = False
                            ' Both flags are reset for every entity here, so an entity of another
                            ' type leaves both False and is skipped.
                            found = False

                            'Text
                            If TextElement.ObjectName = "AcDbText" Then
                                ok = True
                                AcadTextObj = TextElement
                                ' Example: a height of 250 with an LTSCALE of 100 gives 2.5.
                                ' Math.Round to one decimal rounds midpoints to even, so 2.25
                                ' becomes 2.2.
                                txtSizeObj = System.Math.Round(AcadTextObj.Height / LT, 1)
                                i = 1
                                sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                ' Unlike the font lookup, this loop does not stop at a match.
                                ' Every listed size up to the first empty key is read and parsed.
                                While sTmp <> ""
                                    ' The test is inclusive. Size 2.5 against listed "2.0" with
                                    ' tolerance 0.5 gives a difference of 0.5, which passes. With
                                    ' the default tolerance of 0 only exact matches pass. A
                                    ' non-numeric list entry throws and ends the whole check,
                                    ' which the row then reports.
                                    If System.Math.Abs(txtSizeObj - CDbl(sTmp)) <= tolerance Then
                                        found = True
                                    End If
                                    i = i + 1
                                    sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                End While
                                'Mtext
                            ElseIf TextElement.ObjectName = "AcDbMText" Then
                                ok = True
                                AcadMTextObj = TextElement
                                ' MText height goes through the same LTSCALE division and rounding
                                ' as single-line text.
                                txtSizeObj = System.Math.Round(AcadMTextObj.Height / LT, 1)
                                i = 1
                                sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                While sTmp <> ""
                                    If System.Math.Abs(txtSizeObj - CDbl(sTmp)) <= tolerance Then
                                        found = True
                                    End If
                                    i = i + 1
                                    sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                End While
                            End If

                            'Godkänd fontstorlek för en textrad
                            If ok AndAlso Not found Then
                                exists = False
                                For i = 0 To otherFonts.Length - 1
                                    ' Sizes are compared by their CStr text. The same rounded
                                    ' Double always gives the same string, so repeated sizes
                                    ' collapse to one entry.
                                    If otherFonts(i) = CStr(txtSizeObj) Then
                                        exists = True
                                    End If
                                Next
                                If exists = False Then
                                    ReDim Preserve otherFonts(otherFonts.Length)
                                    otherFonts(otherFonts.Length - 1) = CStr(txtSizeObj)
                                End If

                                If errors = 0 Then
                                    ' The & operator converts txtSizeObj to text in the current
                                    ' culture, so 2.5 may appear as "2,5" in the report.
                                    FontList = FontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fontstorlekar: " & txtSizeObj
                                    errors = errors + 1
                                Else
                                    If exists = False Then
                                        FontList = FontList & ", " & txtSizeObj
                                    End If
                                End If
                            End If
                        Next
                    Else
                        'Mellanrummet
                        odaApp.ActiveDocument.ActiveLayout = TextLayoutObj

                        'Hämta fontstorlekarna för de olika objekten av typen Text
                        For Each TextElement In odaApp.ActiveDocument.PaperSpace

                            'Fler objektnamn som skall kontrolleras
                            ok = False
                            found = False

                            'Text
                            If TextElement.ObjectName = "AcDbText" Then
                                ok = True
                                AcadTextObj = TextElement
                                ' In paper space the height is only rounded. There is no LTSCALE
                                ' division, so a height of 2.5 is compared as 2.5.
                                txtSizeObj = System.Math.Round(AcadTextObj.Height, 1)
                                i = 1
                                sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                While sTmp <> ""
                                    If System.Math.Abs(txtSizeObj - CDbl(sTmp)) <= tolerance Then
                                        found = True
                                    End If
                                    i = i + 1
                                    sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                End While
                                'Mtext
                            ElseIf TextElement.ObjectName = "AcDbMText" Then
                                ok = True
                                AcadMTextObj = TextElement
                                txtSizeObj = System.Math.Round(AcadMTextObj.Height, 1)
                                i = 1
                                sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                ' Same inclusive tolerance test as in model space, against the
                                ' same list of sizes.
                                While sTmp <> ""
                                    If System.Math.Abs(txtSizeObj - CDbl(sTmp)) <= tolerance Then
                                        found = True
                                    End If
                                    i = i + 1
                                    sTmp = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                End While
                            End If

                            'Godkänd fontstorlek för en textrad
                            If ok AndAlso Not found Then
                                exists = False
                                For i = 0 To otherFonts.Length - 1
                                    If otherFonts(i) = CStr(txtSizeObj) Then
                                        exists = True
                                    End If
                                Next
                                If exists = False Then
                                    ReDim Preserve otherFonts(otherFonts.Length)
                                    otherFonts(otherFonts.Length - 1) = CStr(txtSizeObj)
                                End If

                                ' The first unapproved size opens the red cell. Later sizes are
                                ' appended only when otherFonts did not already hold them.
                                If errors = 0 Then
                                    FontList = FontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fontstorlekar: " & txtSizeObj
                                    errors = errors + 1
                                Else
                                    If exists = False Then
                                        FontList = FontList & ", " & txtSizeObj
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

            Catch ex As Exception
                ' Same failure handling as the font check: either a new red cell counting one
                ' error, or an "aborted" note on the list already open.
                If errors = 0 Then
                    FontList = FontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras"
                    errors = errors + 1
                Else
                    FontList = FontList & " (kontrollen avbröts)"
                End If
            End Try

            ' Closes the size row the same way the font row is closed.
            If errors = 0 Then
                FontList = FontList & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga fontstorlekar godkända.</font></td></tr>"
            Else
                FontList = FontList & ".</font></td></tr>"
            End If

            If errors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & FontList
            End If
            ' As with fonts, this adds 0 or 1 to the file total, and the global total below adds
            ' nothing when the check is off.
            FileListErrors(iPos) = FileListErrors(iPos) + errors
        End If
        noOfglobalErrors = noOfglobalErrors + errors
    End Sub

    ''' <summary>
    ''' Unlike CheckText, there is no settings flag, so this check always runs. Nothing here catches
    ''' exceptions, so a failing COM call reaches the caller before anything is written to
    ''' ReportList.
    ''' </summary>
    Private Sub CheckLayernames(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal LayerList() As String,
                                ByVal iList As Integer, ByVal iPos As Integer)

        Dim ok As Boolean
        Dim i As Integer
        Dim k As Integer
        Dim sName As String
        Dim errors As Integer
        Dim LayerListTmp As String

        'Kontrollera lagernamnen i filen
        errors = 0
        LayerListTmp = ""

        'Lista uppteckningen som skall användas i rapporten
        LayerListTmp = LayerListTmp & "<tr><td class=""nmiddle""><b>Lager (godkända)</b></td>"

        ' Layers are read by zero-based index. With no layers the loop does not run and the row
        ' ends up green.
        For i = 0 To odaApp.ActiveDocument.Layers.Count - 1

            'Följande lager skall inte kontrolleras
            ok = False
            sName = odaApp.ActiveDocument.Layers.Item(i).Name
            ' InStr returns 0 when "|" is absent. Names containing a pipe are skipped and never
            ' count as errors, which is how layers from external references are named in DWG
            ' files.
            If InStr(sName, "|") = 0 Then
                For k = 0 To LayerList.Length - 1
                    ' Exact string equality against each approved name. The search stops at the
                    ' first match.
                    If sName = LayerList(k) Then
                        ok = True
                        Exit For
                    End If
                Next
                'Karta, lager godkänt
                If ok = False Then
                    ' Every unapproved layer is named in the row. No deduplication is done,
                    ' because each layer is visited once. As in CheckText, errors never exceeds 1.
                    If errors = 0 Then
                        LayerListTmp = LayerListTmp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande lager är ej godkända: " & odaApp.ActiveDocument.Layers.Item(i).Name
                        errors = errors + 1
                    Else
                        LayerListTmp = LayerListTmp & ", " & odaApp.ActiveDocument.Layers.Item(i).Name
                    End If
                End If
            End If
        Next
        ' Either writes the green cell or closes the red cell listing the layers.
        If errors = 0 Then
            LayerListTmp = LayerListTmp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga kontrollerade lager godkända.</font></td></tr>"
        Else
            LayerListTmp = LayerListTmp & ".</font></td></tr>"
        End If

        ' A row without errors is written only when ShowAll is set.
        If errors <> 0 Or ShowAll Then
            ReportList(iPos) = ReportList(iPos) & LayerListTmp
        End If
        FileListErrors(iPos) = FileListErrors(iPos) + errors
        ' Adds this check's 0 or 1 to the shared total across all files.
        noOfglobalErrors = noOfglobalErrors + errors

    End Sub

End Class
