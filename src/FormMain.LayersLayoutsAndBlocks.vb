' Checks the drawing open in odaApp.ActiveDocument against rules read from iniFile and writes each
' result as an HTML table row with Swedish text. Each check first reads an on/off key ending in
' ".F" & iList, so iList selects the rule set, while iPos selects the slot in ReportList and
' FileListErrors for the current file. A check builds its row in a local string and appends it to
' ReportList(iPos) only when it found an error or ShowAll is True. Its error count is added to
' both FileListErrors(iPos) and the form-wide noOfglobalErrors, and rows appear in the order the
' checks are called.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Checking routines"

    ''' <summary>
    ''' Reports mandatory layers from LayerListIni that the drawing lacks and, if enabled, whether
    ''' each present one holds closed polylines. The arrays are passed ByVal, but arrays are
    ''' reference types, so the element updates reach the caller. Each of the two rows adds at most
    ''' one error however many layers fail, because noOfErrors is raised only on the first failure
    ''' and later ones are only appended to the text. An empty LayerListIni produces no row at all.
    ''' </summary>
    Private Sub CheckLayernamesIni(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal LayerListIni() As String, ByVal iList As Integer, ByVal iPos As Integer)
        Dim iLayer As Integer
        Dim bLayerFound As Boolean
        Dim i As Integer
        Dim sLayername As String
        Dim noOfErrors As Integer = 0
        Dim oEntObj As TeighaX.IAcadEntity
        Dim sReportTemp As String = ""
        Dim opl As TeighaX.IAcadLWPolyline
        Dim bPolygonFound As Boolean
        Dim bOpenPolygonFound As Boolean

        If LayerListIni.Length > 0 Then
            sReportTemp = sReportTemp & "<tr><td class=""nmiddle""><b>Lager (obligatoriska)</b></td>"
            For iLayer = 0 To LayerListIni.Length - 1
                bLayerFound = False
                For i = 0 To odaApp.ActiveDocument.Layers.Count - 1
                    sLayername = odaApp.ActiveDocument.Layers.Item(i).Name
                    ' A name containing "|" belongs to a layer of an attached xref, so only the
                    ' drawing's own layers can satisfy a requirement. This test uses = without
                    ' UCase, unlike the polyline layer test below.
                    If ((InStr(sLayername, "|") = 0) AndAlso (sLayername = LayerListIni(iLayer))) Then
                        bLayerFound = True
                        Exit For
                    End If
                Next
                If (bLayerFound = False) Then
                    ' The first missing layer opens the red cell and its message, and later ones
                    ' are appended after a comma. With A and B missing the text reads "...saknas:
                    ' A, B", and "." closes the cell after the loop.
                    If (noOfErrors = 0) Then
                        sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande obligatoriska lager saknas: " & LayerListIni(iLayer)
                        noOfErrors = noOfErrors + 1
                    Else
                        sReportTemp = sReportTemp & ", " & LayerListIni(iLayer)
                    End If
                End If
            Next
            If (noOfErrors = 0) Then
                sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen innehåller samtliga obligatoriska lager.</font></td></tr>"
            Else
                sReportTemp = sReportTemp & ".</font></td></tr>"
            End If
            ' With ShowAll False a passing row is dropped, but the two counters below are still
            ' updated, adding zero.
            If Not (noOfErrors = 0 And ShowAll = False) Then
                ReportList(iPos) = ReportList(iPos) & sReportTemp
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
            noOfglobalErrors = noOfglobalErrors + noOfErrors

            'Mandatory: Closed polygons
            If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.MandatoryPolygons.F" & iList, "False") = "True" Then
                ' The counter and row text are reset so the polygon row is judged and counted on
                ' its own, apart from the missing-layer row just written.
                noOfErrors = 0
                sReportTemp = ""
                sReportTemp = sReportTemp & "<tr><td class=""nmiddle""><b>Lager (polygoner)</b></td>"
                For iLayer = 0 To LayerListIni.Length - 1
                    bLayerFound = False
                    For i = 0 To odaApp.ActiveDocument.Layers.Count - 1
                        sLayername = odaApp.ActiveDocument.Layers.Item(i).Name
                        If ((InStr(sLayername, "|") = 0) AndAlso (sLayername = LayerListIni(iLayer))) Then
                            bLayerFound = True
                            Exit For
                        End If
                    Next
                    ' Missing layers were already reported in the row above, so they are skipped
                    ' here rather than failing a second time.
                    If (bLayerFound = True) Then
                        bPolygonFound = False
                        bOpenPolygonFound = False
                        ' Only model space is scanned and only lightweight polylines (ObjectName
                        ' AcDbPolyline) count. The entity's layer is compared case-insensitively
                        ' with the name found in the layer table.
                        For Each oEntObj In odaApp.ActiveDocument.ModelSpace
                            If (oEntObj.ObjectName = "AcDbPolyline") Then
                                opl = CType(oEntObj, TeighaX.IAcadLWPolyline)
                                If (UCase(opl.Layer) = UCase(sLayername)) Then
                                    If (opl.Closed = True) Then
                                        bPolygonFound = True  'Could be more than one closed polygon...
                                    Else
                                        bOpenPolygonFound = True  'Could be more than one open polygon...will just "bang" once though
                                    End If
                                End If
                            End If
                        Next
                        ' A layer fails when it has no closed polyline or has at least one open
                        ' one. For example, one closed and one open polyline on the same layer
                        ' still fails.
                        If (bPolygonFound = False) Or (bOpenPolygonFound = True) Then
                            If (noOfErrors = 0) Then
                                sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande lager saknar eller har öppen polygon: " & LayerListIni(iLayer)
                                noOfErrors = noOfErrors + 1
                            Else
                                sReportTemp = sReportTemp & ", " & LayerListIni(iLayer)
                            End If
                        End If
                    End If
                Next
                If (noOfErrors = 0) Then
                    sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filens samtliga obligatoriska lager innehåller stängd(a) polygon(er) samt inga öppna.</font></td></tr>"
                Else
                    sReportTemp = sReportTemp & ".</font></td></tr>"
                End If
                If Not (noOfErrors = 0 And ShowAll = False) Then
                    ReportList(iPos) = ReportList(iPos) & sReportTemp
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
                noOfglobalErrors = noOfglobalErrors + noOfErrors
            End If


        End If
    End Sub
    ''' <summary>
    ''' Compares the drawing's current layer with the Layer key of section
    ''' AutoCad.Layers.Active.F{iList}. If the check is on but no layer is named, sReportTemp stays
    ''' empty, so no row is written and nothing is counted.
    ''' </summary>
    Private Sub CheckLayerActive(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim MandatoryLayerActive As String
        Dim noOfErrors As Integer = 0
        Dim sReportTemp As String = ""

        If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Active.F" & iList, "False") = "True" Then
            MandatoryLayerActive = iniFile.GetString("AutoCad.Layers.Active.F" & iList, "Layer", "")
            If MandatoryLayerActive <> "" Then
                'We have to check - ignore here if nothing is declared in the ini-file!
                sReportTemp = "<tr><td class=""nmiddle""><b>Lager (aktivt)</b></td>"
                ' The name comparison uses <> without UCase, so its case handling follows the
                ' project's Option Compare setting.
                If odaApp.ActiveDocument.ActiveLayer.Name <> MandatoryLayerActive Then
                    sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen har felaktigt aktivt lager (" & odaApp.ActiveDocument.ActiveLayer.Name & ").</font></td></tr>"
                    noOfErrors = noOfErrors + 1
                Else
                    sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen har godkänt aktivt lager.</font></td></tr>"
                End If
            End If
            If sReportTemp <> "" Then
                If Not (noOfErrors = 0 And ShowAll = False) Then
                    ReportList(iPos) = ReportList(iPos) & sReportTemp
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
            End If
        End If
        ' On every path that skips the check noOfErrors is still zero, so this addition outside
        ' the If adds nothing there.
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub
    ''' <summary>
    ''' Runs the layout-count check before the layout-name check, so their rows appear in that
    ''' order. Each reads its own on/off key and may run without the other.
    ''' </summary>
    Private Sub CheckLayouts(ByVal ReportList() As String, ByVal FileErrorsList() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        CheckLayoutsMaximum(ReportList, FileErrorsList, iList, iPos)
        CheckLayoutsFilename(ReportList, FileErrorsList, iList, iPos)
    End Sub
    ''' <summary>
    ''' Fails when the drawing has more paper layouts than the Maximum key of section
    ''' AutoCad.Layouts.Maximum.F{iList} allows. An empty Maximum writes no row and counts nothing.
    ''' </summary>
    Private Sub CheckLayoutsMaximum(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim MaximumNumber As String
        Dim noOfErrors As Integer = 0
        Dim sReportTemp As String = ""

        If iniFile.GetString("AutoCad.Layouts", "AutoCad.Layouts.Maximum.F" & iList, "False") = "True" Then
            MaximumNumber = iniFile.GetString("AutoCad.Layouts.Maximum.F" & iList, "Maximum", "")
            If MaximumNumber <> "" Then
                'We have to check - ignore here if nothing is declared in the ini-file!
                sReportTemp = "<tr><td class=""nmiddle""><b>Layouter (max antal)</b></td>"
                ' Layouts.Count includes the Model layout, hence the minus one. With Maximum 2,
                ' Model plus three paper layouts gives Count 4, and 3 > 2 fails, while Model plus
                ' two passes. Maximum must be an integer string for the CType conversion.
                If odaApp.ActiveDocument.Layouts.Count - 1 > CType(MaximumNumber, Integer) Then
                    sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen har för många layouter (" & (odaApp.ActiveDocument.Layouts.Count - 1) & ").</font></td></tr>"
                    noOfErrors = noOfErrors + 1
                Else
                    sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen har ett godkänt antal layouter.</font></td></tr>"
                End If
            End If
            If sReportTemp <> "" Then
                If Not (noOfErrors = 0 And ShowAll = False) Then
                    ReportList(iPos) = ReportList(iPos) & sReportTemp
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
            End If
        End If
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub
    ''' <summary>
    ''' Passes when at least one layout, Model included, satisfies MatchLayoutToFilename against the
    ''' drawing's file name. Only the first such layout is named in the green cell.
    ''' </summary>
    Private Sub CheckLayoutsFilename(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim noOfErrors As Integer = 0
        Dim sReportTemp As String = ""
        Dim sFileNameOnlyNoExtension As String
        Dim oLayout As TeighaX.IAcadLayout
        Dim found As Boolean

        If iniFile.GetString("AutoCad.Layouts", "AutoCad.Layouts.Filename.F" & iList, "False") = "True" Then
            sReportTemp = "<tr><td class=""nmiddle""><b>Layoutnamn = filnamn</b></td>"
            For Each oLayout In odaApp.ActiveDocument.Layouts
                ' The last four characters are cut off, which removes a three-letter extension and
                ' its dot: "A-101.dwg" becomes "A-101". The value is the same on every pass of the
                ' loop.
                sFileNameOnlyNoExtension = odaApp.ActiveDocument.Name
                sFileNameOnlyNoExtension = sFileNameOnlyNoExtension.Substring(0, sFileNameOnlyNoExtension.Length - 4)
                If MatchLayoutToFilename(oLayout.Name, sFileNameOnlyNoExtension) = True Then
                    sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Layout " & oLayout.Name & " matchar filnamnet.</font></td></tr>"
                    found = True
                    Exit For
                End If
            Next
            ' found is never assigned before the loop and starts as False by the VB default, so it
            ' stays False unless some layout matched.
            If found = False Then
                sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Ingen layout matchar filnamnet.</font></td></tr>"
                noOfErrors = noOfErrors + 1
            End If
            If (sReportTemp <> "") Then
                If Not (noOfErrors = 0 And ShowAll = False) Then
                    ReportList(iPos) = ReportList(iPos) & sReportTemp
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
            End If
        End If
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub
    ''' <summary>
    ''' Compares the TILEMODE stored in the drawing with the Tilemode key of section
    ''' AutoCad.Mode.F{iList}. The row label names the state the ini asks for, and the cell only
    ''' says Ja or Nej, so a failing row does not state the drawing's actual mode.
    ''' </summary>
    Private Sub CheckMode(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim ThisTileMode As String
        Dim noOfErrors As Integer = 0
        Dim sReportTemp As String = ""

        If iniFile.GetString("AutoCad.Mode", "AutoCad.Mode.F" & iList, "False") = "True" Then
            ThisTileMode = iniFile.GetString("AutoCad.Mode.F" & iList, "Tilemode", "")
            If ThisTileMode <> "" Then
                'We have to check - ignore here if nothing is declared in the ini-file!
                Try
                    'First, get what mode the file is saved in
                    Dim currentTileMode As Object
                    ' TILEMODE is 1 when the drawing was saved with model space active and 0 with
                    ' a layout active. Any exception from here on, including a non-integer
                    ' Tilemode in the ini, is caught and counts one error.
                    currentTileMode = odaApp.ActiveDocument.GetVariable("TILEMODE")
                    'Then set label for what the ini-file states
                    If CType(ThisTileMode, Integer) = 0 Then
                        sReportTemp = "<tr><td class=""nmiddle""><b>Sparad i Layout</b></td>"
                    ElseIf CType(ThisTileMode, Integer) = 1 Then
                        sReportTemp = "<tr><td class=""nmiddle""><b>Sparad i Model</b></td>"
                    End If
                    'Then compare Mode
                    If (CType(ThisTileMode, Integer) <> CType(currentTileMode, Integer)) Then
                        sReportTemp = sReportTemp & "<td class=""wmiddle""><img src=cancel.gif><font color=red>Nej</font></td></tr>"
                        noOfErrors = noOfErrors + 1
                    Else
                        sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Ja</font></td></tr>"
                    End If
                Catch ex As Exception
                    ' The catch replaces any partly built row, so the report shows a single
                    ' failure row for this check.
                    sReportTemp = "<tr><td class=""nmiddle""><b>Sparad i Model/Layout</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras.</font></td></tr>"
                    noOfErrors = noOfErrors + 1
                End Try
            End If
            If (sReportTemp <> "") Then
                If Not (noOfErrors = 0 And ShowAll = False) Then
                    ReportList(iPos) = ReportList(iPos) & sReportTemp
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
            End If
        End If
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub
    ''' <summary>
    ''' Checks the paper size of each selected layout against the numbered allowed formats in
    ''' section AutoCad.Format.F{iList}. Tolerance defaults to 0, and Model and Layout default to
    ''' "True", so by default every layout including Model is checked. All failing layouts are
    ''' collected into one red cell.
    ''' </summary>
    Private Sub CheckFormat(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim sFormatToBeChecked As String
        Dim correctFormat As Boolean
        Dim tolerance As Integer
        Dim pX As Double = 0
        Dim pY As Double = 0
        Dim iPaper As Integer
        Dim formatX, formatY As Integer
        Dim sLayoutsToBeChecked, sModelToBeChecked As String
        Dim commaPos As Integer
        Dim noOfErrors As Integer = 0
        Dim oLayout As TeighaX.IAcadLayout
        Dim sReportTemp As String = ""

        If iniFile.GetString("AutoCad.Format", "AutoCad.Format.F" & iList, "False") = "True" Then
            sReportTemp = "<tr><td class=""nmiddle""><b>Format (pappersstorlek)</b></td>"
            tolerance = CType(iniFile.GetString("AutoCad.Format.F" & iList, "Tolerance", "0"), Integer)
            sModelToBeChecked = iniFile.GetString("AutoCad.Format.F" & iList, "Model", "True")
            sLayoutsToBeChecked = iniFile.GetString("AutoCad.Format.F" & iList, "Layout", "True")
            ' An exception ends the loop over layouts. Errors found before it still count, later
            ' layouts go unchecked, and the row reports the check as not carried through.
            Try
                For Each oLayout In odaApp.ActiveDocument.Layouts
                    ' Model space appears in Layouts as a layout named Model, which the two flags
                    ' select separately from the paper layouts. The name test ignores case.
                    If ((sModelToBeChecked = "True" And UCase(oLayout.Name) = "MODEL") Or (sLayoutsToBeChecked = "True" And UCase(oLayout.Name) <> "MODEL")) Then
                        'Start of checking for this layout:
                        oLayout.GetPaperSize(pX, pY)
                        iPaper = 1
                        ' Allowed formats are keys 1, 2, 3 and so on, read until the first empty
                        ' value, so the numbering must be contiguous: with keys 1 and 3, format 3
                        ' is never read. With no formats configured every checked layout fails,
                        ' because correctFormat stays False.
                        sFormatToBeChecked = iniFile.GetString("AutoCad.Format.F" & iList, iPaper, "")
                        correctFormat = False
                        Do While (sFormatToBeChecked <> "")
                            'Do for all the allowed formats
                            commaPos = InStr(sFormatToBeChecked, ",", CompareMethod.Text)
                            ' An entry without a comma is skipped and the loop moves on to the
                            ' next number. Every entry is tried even after one has matched, which
                            ' does not change the result.
                            If commaPos > 0 Then
                                ' InStr is 1-based while Substring is 0-based. For "420,297"
                                ' commaPos is 4, which gives "420" and "297". X is compared with
                                ' the width and Y with the height, so orientation counts and a
                                ' rotated sheet needs its own entry. With tolerance 2, a 421.3 x
                                ' 296.0 sheet passes.
                                formatX = CType(sFormatToBeChecked.Substring(0, commaPos - 1), Integer)
                                formatY = CType(sFormatToBeChecked.Substring(commaPos), Integer)
                                If Math.Abs(formatX - pX) <= tolerance And Math.Abs(formatY - pY) <= tolerance Then
                                    correctFormat = True
                                End If
                            End If
                            iPaper = iPaper + 1
                            sFormatToBeChecked = iniFile.GetString("AutoCad.Format.F" & iList, iPaper, "")
                        Loop
                        ' A layout fails only when none of the allowed entries matched its size
                        ' within the tolerance.
                        If correctFormat = False Then
                            If noOfErrors = 0 Then
                                sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande layouter är i fel format: " & oLayout.Name
                                noOfErrors = noOfErrors + 1
                            Else
                                sReportTemp = sReportTemp & ", " & oLayout.Name
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                If noOfErrors = 0 Then
                    sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras"
                    noOfErrors = noOfErrors + 1
                Else
                    sReportTemp = sReportTemp & " (kontrollen avbröts)"
                End If
            End Try
            ' The closing text is added after the Try whether or not the loop ended early, so a
            ' red cell opened in the loop or in the catch gets closed here.
            If noOfErrors = 0 Then
                sReportTemp = sReportTemp & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga layouter i godkänt format.</font></td></tr>"
            Else
                sReportTemp = sReportTemp & ".</font></td></tr>"
            End If
            If Not (noOfErrors = 0 And ShowAll = False) Then
                ReportList(iPos) = ReportList(iPos) & sReportTemp
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
        End If
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub
    ''' <summary>
    ''' For blocks listed in section AutoCad.Blocktype.F{iList}, checks whether each is attached as
    ''' an xref or inserted, according to the key "{n}.Type" (XREF or INSERT, in any case). Listed
    ''' blocks missing from the drawing are not reported, and the row fails only when none of them
    ''' exists. A Type that is empty or another word marks the block as found but adds no message.
    ''' </summary>
    Private Sub CheckBlockType(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim sLookFor As String
        Dim TypeOfBlockFound As Boolean
        Dim sTypeOfBlock As String
        Dim iBlock As Integer
        Dim noOfErrors As Integer = 0
        Dim blknext As TeighaX.IAcadBlock
        Dim sReportTemp As String = ""

        If iniFile.GetString("AutoCad.Blocktype", "AutoCad.Blocktype.F" & iList, "False") = "True" Then
            TypeOfBlockFound = False
            iBlock = 1
            sLookFor = iniFile.GetString("AutoCad.Blocktype.F" & iList, iBlock, "")
            ' Block names are read as keys 1, 2, 3 and so on, until the first empty one. Each name
            ' is searched for case-insensitively in the whole Blocks collection.
            Do While sLookFor <> ""
                'Do for all the mandatory blocks
                For Each blknext In odaApp.ActiveDocument.Blocks
                    If (UCase(sLookFor) = UCase(blknext.Name)) Then
                        TypeOfBlockFound = True
                        sTypeOfBlock = iniFile.GetString("AutoCad.Blocktype.F" & iList, iBlock & ".Type", "")
                        If (sTypeOfBlock <> "") Then
                            If UCase(sTypeOfBlock) = "XREF" Then
                                ' Messages for several blocks share one cell and are separated by
                                ' <br>, which is added only when there is earlier text.
                                If sReportTemp <> "" Then
                                    sReportTemp = sReportTemp & "<br>"
                                End If
                                ' IsXRef False means an ordinary block definition, which the red
                                ' text calls Insert.
                                If blknext.IsXRef = False Then
                                    ' The count stays at one however many blocks are wrong, while
                                    ' each wrong block still gets its own line.
                                    If noOfErrors = 0 Then
                                        noOfErrors = noOfErrors + 1
                                    End If
                                    sReportTemp = sReportTemp & "<font color=red><img src=cancel.gif>Block " & sLookFor & " har infogningsteknik Insert.</font>"
                                Else
                                    If ShowAll = True Then
                                        sReportTemp = sReportTemp & "<font color=green><img src=ok.gif>Block " & sLookFor & " har infogningsteknik XRef.</font>"
                                    End If
                                End If
                            ElseIf UCase(sTypeOfBlock) = "INSERT" Then
                                If sReportTemp <> "" Then
                                    sReportTemp = sReportTemp & "<br>"
                                End If
                                If blknext.IsXRef = True Then
                                    If noOfErrors = 0 Then
                                        noOfErrors = noOfErrors + 1
                                    End If
                                    sReportTemp = sReportTemp & "<font color=red><img src=cancel.gif>Block " & sLookFor & " har infogningsteknik XRef.</font>"
                                Else
                                    If ShowAll = True Then
                                        sReportTemp = sReportTemp & "<font color=green><img src=ok.gif>Block " & sLookFor & " har infogningsteknik Insert.</font>"
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                iBlock = iBlock + 1
                sLookFor = iniFile.GetString("AutoCad.Blocktype.F" & iList, iBlock, "")
            Loop
            ' Either branch replaces sReportTemp with a full row that wraps the collected
            ' messages. If no listed block exists, noOfErrors is still zero here because errors
            ' are raised only for found blocks, so this row adds exactly one.
            If TypeOfBlockFound = False Then
                sReportTemp = "<tr><td class=""nmiddle""><b>Blocktyp (infogningsteknik)</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade inget block att kontrollera infogningsteknik på.</font></td></tr>"
                noOfErrors = noOfErrors + 1
            Else
                sReportTemp = "<tr><td class=""nmiddle""><b>Blocktyp (infogningsteknik)</b></td><td class=""wmiddle"">" & sReportTemp & "</td></tr>"
            End If
            If Not (noOfErrors = 0 And ShowAll = False) Then
                ReportList(iPos) = ReportList(iPos) & sReportTemp
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
        End If
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub
    ''' <summary>
    ''' Checks that blocks listed in section AutoCad.Attributes.F{iList} carry the attribute
    ''' definitions named by keys "{n}.Value.{m}". The outer loop runs over the drawing's Blocks
    ''' collection, so messages follow that order, not the ini numbering. Example: with 1=TITLE,
    ''' 1.Value.1=DRAWNO and 1.Value.2=DATE, a TITLE block defining only DRAWNO gets "Block TITLE
    ''' felaktigt".
    ''' </summary>
    Private Sub CheckAttributes(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim sValueInIni As String
        Dim FoundValue As Boolean
        Dim ThisBlockLookedFor As Boolean
        Dim sLookFor As String
        Dim iBlock As Integer
        Dim iValue As Integer
        Dim iItem As Integer
        Dim noOfErrors As Integer = 0
        Dim blknext As TeighaX.IAcadBlock
        Dim sReportTemp As String = ""

        If iniFile.GetString("AutoCad.Attributes", "AutoCad.Attributes.F" & iList, "False") = "True" Then
            ThisBlockLookedFor = False
            For Each blknext In odaApp.ActiveDocument.Blocks
                'First, go through list of blocks from ini and find this block
                iBlock = 1
                ' The ini block list is read again from key 1 for every block in the drawing,
                ' until the first empty key.
                sLookFor = iniFile.GetString("AutoCad.Attributes.F" & iList, iBlock, "")
                Do While sLookFor <> ""
                    'Do for all the blocks in the ini-file
                    If UCase(sLookFor) = UCase(blknext.Name) Then
                        ThisBlockLookedFor = True
                        If sReportTemp <> "" Then
                            sReportTemp = sReportTemp & "<br>"
                        End If
                        iValue = 1
                        sValueInIni = iniFile.GetString("AutoCad.Attributes.F" & iList, iBlock & ".Value." & iValue, "")
                        ' FoundValue starts True so that a block with no Value keys passes. Inside
                        ' the loop it is reset for each tag.
                        FoundValue = True
                        Do While sValueInIni <> ""
                            'Go through list of Attributes and Values from ini and look for them once
                            FoundValue = False
                            ' Only entities whose ObjectName is AcDbAttributeDefinition are
                            ' compared, by tag and ignoring case. The loop does not stop on a
                            ' match, which does not change the result.
                            For iItem = 0 To blknext.Count - 1
                                'Check each attribute if same as in ini
                                If (blknext.Item(iItem).ObjectName = "AcDbAttributeDefinition") Then
                                    ' Casting to Object makes TagString late-bound, which needs
                                    ' Option Strict Off.
                                    If (UCase(CType(blknext.Item(iItem), Object).TagString) = UCase(sValueInIni)) Then
                                        FoundValue = True
                                    End If
                                End If
                            Next
                            If (FoundValue = False) Then
                                'There was one (or more) thing wrong here
                                'First set error and then write error
                                If noOfErrors = 0 Then
                                    noOfErrors = noOfErrors + 1
                                End If
                                sReportTemp = sReportTemp & "<font color=red><img src=cancel.gif>Block " & sLookFor & " felaktigt.</font>"
                                ' The first missing tag ends the tag search for this block, so
                                ' each faulty block gets one red line however many tags are
                                ' missing.
                                Exit Do
                            Else
                                iValue = iValue + 1
                                sValueInIni = iniFile.GetString("AutoCad.Attributes.F" & iList, iBlock & ".Value." & iValue, "")
                            End If
                        Loop
                        If FoundValue = True Then
                            'If error not set and showall-flag set, report ok
                            If ShowAll = True Then
                                sReportTemp = sReportTemp & "<font color=green><img src=ok.gif>Block " & sLookFor & " ok.</font>"
                            End If
                        End If
                    End If
                    iBlock = iBlock + 1
                    sLookFor = iniFile.GetString("AutoCad.Attributes.F" & iList, iBlock, "")
                Loop
            Next
            ' If no listed block exists the row fails with one error. noOfErrors is still zero
            ' here because errors are raised only for blocks that were found.
            If (ThisBlockLookedFor = False) Then
                sReportTemp = "<tr><td class=""nmiddle""><b>Attribut i blocket</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade inget block att kontrollera attribut på.</font></td></tr>"
                noOfErrors = noOfErrors + 1
            Else
                sReportTemp = "<tr><td class=""nmiddle""><b>Attribut i blocket</b></td><td class=""wmiddle"">" & sReportTemp & "</td></tr>"
            End If
            If Not (noOfErrors = 0 And ShowAll = False) Then
                ReportList(iPos) = ReportList(iPos) & sReportTemp
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
        End If
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub

#End Region


End Class
