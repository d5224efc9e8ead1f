' Runs configurable checks of xrefs, drawing units, linetype scale and per-layout name stamps on
' the drawing open in odaApp.ActiveDocument, plus two helpers for text-style use and
' attribute-to-layout name matching. Each check reads a switch and its rules from iniFile sections
' built from the group number iList. It writes one HTML table row into ReportList(iPos). It adds
' its error count to FileListErrors(iPos) and to the shared noOfglobalErrors. The arrays are
' reference types, so element changes reach the caller even though they are passed ByVal. ShowAll
' decides whether passing results are written as well.
Imports TeighaX

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form


#Region "Check document"


#Region "XRef"
    ''' <summary>
    '''  Kontrollerar externreferenser
    ''' </summary>
    ''' <param name="ReportList">Array med alla filrapporter</param>
    ''' <param name="FileListErrors">Array med antal fel i alla filer</param>
    ''' <param name="iList">Om flera grupper finns, vilken grupp som används avseende kontroll XRef</param>
    ''' <param name="iPos">Arrayposition i ReportList och FileListErrors</param>
    ''' <remarks></remarks>
    Private Sub CheckXRef(ByVal ReportList As String(), ByVal FileListErrors As Integer(), ByVal iList As Integer, ByVal iPos As Integer)


        ' Error count for the whole XRef check; it is added to the per-file and global totals
        ' once, at the end.
        Dim nSubErrorsTemp As Integer = 0

        ' Collects the rows of every xref block, separated by <br>, so they end up in a single
        ' table cell.
        Dim CheckReport As String = ""
        Dim CheckReportCurrentRow As String

        ' Master switch: the key "AutoCad.XRef.F" & iList in section AutoCad.XRef must equal the
        ' exact text "True". The individual rules are then read from section "AutoCad.XRef.F" &
        ' iList; for example, iList 2 uses section AutoCad.XRef.F2.
        If iniFile.GetString("AutoCad.XRef", "AutoCad.XRef.F" & iList, "False") = "True" Then
            'Leta igenom alla blocken i ritningen
            For Each oBlHelp As IAcadBlock In odaApp.ActiveDocument.Blocks

                ' Reset for each block. The first message for a block puts the underlined block
                ' name in front, so each xref appears once with its messages listed below it.
                CheckReportCurrentRow = ""
                Dim oodaBl As IOdaBlock

                'Kontrollera om detta block är en externreferens
                If oBlHelp.IsXRef = True Then


                    ' The IOdaBlock view gives access to Path, isFromOverlayReference and
                    ' isUnloaded, which every rule below reads.
                    oodaBl = CType(oBlHelp, IOdaBlock)

                    'Enbart om den som kontrolleras skall existera
                    If iniFile.GetString("AutoCad.XRef.F" & iList, "MustExist", "False") = "True" Then

                        ' Folder of the active drawing; relative xref paths are resolved against
                        ' it.
                        Dim strDocPath As String = odaApp.ActiveDocument.Path
                        Dim xrefPath As String

                        'Börjar i aktuell katalog
                        If (InStr(oodaBl.Path, "..\") > 0) Then

                            ' Each pass drops three characters from the front of the path and the
                            ' last folder from strDocPath. Example: document folder C:\proj\dwg
                            ' and path ..\..\ref\a.dwg give C:\proj, then C:, so the result is
                            ' C:\ref\a.dwg.
                            Dim restPath As String = oodaBl.Path
                            While (InStr(restPath, "..\") > 0)
                                restPath = restPath.Substring(3)
                                ' When no separator is left, strDocPath is kept as it is, so extra
                                ' "..\" steps stop at the top folder.
                                If (InStr(strDocPath, System.IO.Path.DirectorySeparatorChar) > 0) Then
                                    strDocPath = strDocPath.Substring(0, strDocPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar))
                                End If
                            End While
                            xrefPath = strDocPath & "\" & restPath
                        ElseIf (InStr(oodaBl.Path, ".\") > 0) Then
                            Dim restPath As String = oodaBl.Path
                            restPath = restPath.Substring(2)

                            xrefPath = strDocPath & "\" & restPath
                        Else
                            ' Any other path is tested exactly as stored, whether absolute or a
                            ' bare file name.
                            xrefPath = oodaBl.Path
                        End If
                        Try
                            ' Dir returns an empty string when no file matches. An exception from
                            ' Dir is handled below with the same "existerar ej" message and error
                            ' count, so the two cases look identical in the report.
                            Dim foundFile As String = Dir(xrefPath, FileAttribute.Normal)
                            If (foundFile = "") Then

                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & xrefPath & " existerar ej.</font>"
                                ' The count for the whole XRef check rises to 1 at most, however
                                ' many xrefs or rules fail.
                                If nSubErrorsTemp = 0 Then
                                    nSubErrorsTemp = nSubErrorsTemp + 1
                                End If
                            Else
                                ' Passing results are only written when ShowAll is set; otherwise
                                ' a passing rule leaves no trace in the report.
                                If ShowAll Then
                                    If CheckReportCurrentRow = "" Then
                                        CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                    End If
                                    CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & xrefPath & " existerar.</font>"
                                End If
                            End If
                        Catch ex As Exception
                            If CheckReportCurrentRow = "" Then
                                CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                            End If
                            CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & xrefPath & " existerar ej.</font>"
                            If nSubErrorsTemp = 0 Then
                                nSubErrorsTemp = nSubErrorsTemp + 1
                            End If
                        End Try
                    End If
                    ' The Path rule is compared case-insensitively. Values other than RELATIVE and
                    ' ABSOLUTE are ignored. Whether a path is relative is judged only by whether
                    ' "..\" or ".\" appears anywhere in the stored path.
                    Dim tmpstr As String = ""
                    'Kontrollera om den verkligen skall vara relativ 
                    tmpstr = iniFile.GetString("AutoCad.XRef.F" & iList, "Path", "")

                    If Not tmpstr = "" Then
                        If UCase(tmpstr) = "RELATIVE" Then

                            If InStr(oodaBl.Path, "..\") = 0 And InStr(oodaBl.Path, ".\") = 0 Then
                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & "Ej relativ sökväg." & "</font>"
                                If nSubErrorsTemp = 0 Then
                                    nSubErrorsTemp = nSubErrorsTemp + 1
                                End If
                            Else
                                If ShowAll Then
                                    If CheckReportCurrentRow = "" Then
                                        CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                    End If
                                    CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & "Relativ sökväg." & "</font>"
                                End If
                            End If
                        ElseIf UCase(tmpstr) = "ABSOLUTE" Then
                            If InStr(oodaBl.Path, "..\") > 0 Or InStr(oodaBl.Path, ".\") > 0 Then
                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & "Ej absolut sökväg." & "</font>"
                                If nSubErrorsTemp = 0 Then
                                    nSubErrorsTemp = nSubErrorsTemp + 1
                                End If
                            Else
                                If ShowAll Then
                                    If CheckReportCurrentRow = "" Then
                                        CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                    End If
                                    CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & "Absolut sökväg." & "</font>"
                                End If
                            End If

                        End If
                    End If

                    ' The level count strips three characters for each "..\" found. Example:
                    ' ..\..\ref\a.dwg counts 2, so MaxLevelsBack 1 fails with "För många
                    ' katalognivåer (2)", while MaxLevelsBack 2 passes.
                    Dim MaxLevelsBack As Integer
                    tmpstr = iniFile.GetString("AutoCad.XRef.F" & iList, "MaxLevelsBack", "")
                    If Not tmpstr = "" Then
                        MaxLevelsBack = CInt(tmpstr)
                        Dim restPath As String = oodaBl.Path
                        Dim levels As Integer = 0
                        While (InStr(restPath, "..\") > 0)
                            restPath = restPath.Substring(3)
                            levels += 1
                        End While

                        If levels > MaxLevelsBack Then
                            If CheckReportCurrentRow = "" Then
                                CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                            End If
                            CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & "För många katalognivåer (" & levels & ")." & "</font>"
                            If nSubErrorsTemp = 0 Then
                                nSubErrorsTemp = nSubErrorsTemp + 1
                            End If
                        Else
                            If ShowAll Then
                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & "Godkänt maxantal katalognivåer." & "</font>"
                            End If
                        End If
                    End If

                    ' Counts levels the same way as the maximum rule. A path without "..\" counts
                    ' 0, so any MinLevelsBack of 1 or more fails for absolute and ".\" paths.
                    Dim MinLevelsBack As Integer
                    tmpstr = iniFile.GetString("AutoCad.XRef.F" & iList, "MinLevelsBack", "")
                    If Not tmpstr = "" Then
                        MinLevelsBack = CInt(tmpstr)
                        Dim restPath As String = oodaBl.Path
                        Dim levels As Integer = 0
                        While (InStr(restPath, "..\") > 0)
                            restPath = restPath.Substring(3)
                            levels += 1
                        End While

                        If (levels < MinLevelsBack) Then
                            If CheckReportCurrentRow = "" Then
                                CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                            End If
                            CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & "För få katalognivåer (" & levels & ")." & "</font>"
                            If nSubErrorsTemp = 0 Then
                                nSubErrorsTemp = nSubErrorsTemp + 1
                            End If
                        Else
                            If ShowAll Then
                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & "Godkänt minantal katalognivåer." & "</font>"
                            End If
                        End If

                    End If

                    ' OVERLAY requires isFromOverlayReference to be true and ATTACHMENT requires
                    ' it to be false; the comparison is case-insensitive and any other value is
                    ' ignored.
                    tmpstr = iniFile.GetString("AutoCad.XRef.F" & iList, "Type", "")
                    If Not tmpstr = "" Then

                        If UCase(tmpstr) = "OVERLAY" Then

                            If Not oodaBl.isFromOverlayReference Then
                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & "Ej av typ overlay." & "</font>"
                                If nSubErrorsTemp = 0 Then
                                    nSubErrorsTemp = nSubErrorsTemp + 1
                                End If
                            Else
                                If ShowAll Then
                                    If CheckReportCurrentRow = "" Then
                                        CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                    End If
                                    CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & "Av typ overlay." & "</font>"
                                End If
                            End If
                        ElseIf UCase(tmpstr) = "ATTACHMENT" Then

                            If oodaBl.isFromOverlayReference Then
                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & "Ej av typ attachment." & "</font>"
                                If nSubErrorsTemp = 0 Then
                                    nSubErrorsTemp = nSubErrorsTemp + 1
                                End If
                            Else
                                If ShowAll Then
                                    If CheckReportCurrentRow = "" Then
                                        CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                    End If
                                    CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & "Av typ attachment." & "</font>"
                                End If
                            End If
                        End If
                    End If

                    ' The default is "True", so unloaded xrefs are only reported when the setting
                    ' is explicitly "False".
                    If iniFile.GetString("AutoCad.XRef.F" & iList, "AcceptUnloaded", "True") = "False" Then

                        If oodaBl.isUnloaded Then
                            If CheckReportCurrentRow = "" Then
                                CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                            End If
                            CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=red><img src=cancel.gif>" & "Ej laddad (unloaded) i ritningen." & "</font>"
                            If nSubErrorsTemp = 0 Then
                                nSubErrorsTemp = nSubErrorsTemp + 1
                            End If
                        Else
                            If ShowAll Then
                                If CheckReportCurrentRow = "" Then
                                    CheckReportCurrentRow = "<u>" & oBlHelp.Name & ":</u>"
                                End If
                                CheckReportCurrentRow = CheckReportCurrentRow & "<br><font color=green><img src=ok.gif>" & "Laddad (loaded) i ritningen." & "</font>"
                            End If
                        End If
                    End If

                End If

                ' Blocks that are not xrefs, or that produced no message, add nothing; otherwise
                ' the block's text is joined to the earlier ones with <br>.
                If CheckReportCurrentRow <> "" Then
                    If CheckReport <> "" Then
                        CheckReport = CheckReport & "<br>"
                    End If
                    CheckReport = CheckReport & CheckReportCurrentRow
                End If

            Next
            ' Wraps all block texts in one row labelled XRef. Passing messages only exist when
            ' ShowAll is set, so a non-empty report with no errors is only appended in that case.
            If CheckReport <> "" Then
                CheckReport = "<tr><td class=""nmiddle""><b>XRef</b></td><td class=""wmiddle"">" & CheckReport & "</td></tr>"
                If nSubErrorsTemp <> 0 Or ShowAll = True Then
                    ReportList(iPos) = ReportList(iPos) + CheckReport
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + nSubErrorsTemp
            End If
        End If
        ' Runs even when the check is switched off; it then adds 0.
        noOfglobalErrors = noOfglobalErrors + nSubErrorsTemp

    End Sub
#End Region


#Region "Units"
    ''' <summary>
    ''' Kontrollerar om den enhet som är vald i ritningen matchar mot kravet enligt inställningsfilen.
    ''' </summary>
    ''' <param name="ReportList">Array med alla filrapporter</param>
    ''' <param name="FileListErrors">Array med antal fel i alla filer</param>
    ''' <param name="iList">Om flera grupper finns, vilken grupp som används avseende Enhet</param>
    ''' <param name="iPos">Arrayposition i ReportList och FileListErrors</param>
    ''' <remarks></remarks>
    Private Sub CheckUnits(ByVal ReportList As String(), ByVal FileListErrors As Integer(), ByVal iList As Integer, ByVal iPos As Integer)
        ' Stays 0 or becomes 1: either the unit comparison fails or the exception handler runs,
        ' never both.
        Dim nSubErrorsTemp As Integer = 0

        Dim CheckReport As String = ""
        ' Same switch pattern as the XRef check: section AutoCad.Units, key "AutoCad.Units.F" &
        ' iList, exact text "True".
        If iniFile.GetString("AutoCad.Units", "AutoCad.Units.F" & iList, "False") = "True" Then
            CheckReport = "<tr><td class=""nmiddle""><b>Enhet (units)</b></td>"
            Try
                Dim DrwUnits As Object
                Dim tmpstr As String
                Dim Description As String
                ' INSUNITS is read as Object and compared with CInt against the integer in the
                ' group's Insunits key. For example, a setting of 4 and a drawing value of 4 give
                ' "Godkänd enhet".
                DrwUnits = odaApp.ActiveDocument.GetVariable("INSUNITS")

                tmpstr = iniFile.GetString("AutoCad.Units.F" & iList, "Insunits", "")

                ' With no Insunits value no comparison is made and no error is counted; the row
                ' then holds only the label cell.
                If Not tmpstr = "" Then
                    If CInt(tmpstr) <> CInt(DrwUnits) Then
                        ' Description is optional free text. It is shown in parentheses in the
                        ' failure message so the report can name the expected unit.
                        Description = iniFile.GetString("AutoCad.Units.F" & iList, "Description", "")
                        If Not Description = "" Then
                            CheckReport = CheckReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Felaktig enhet (" & Description & ").</font></td></tr>"
                        Else
                            CheckReport = CheckReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Felaktig enhet.</font></td></tr>"
                        End If
                        nSubErrorsTemp = nSubErrorsTemp + 1
                    Else
                        CheckReport = CheckReport & "<td class=""wmiddle""><font color=green><img src=ok.gif>Godkänd enhet.</font></td></tr>"
                    End If
                End If
            Catch ex As Exception
                CheckReport = CheckReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras.</font></td></tr>"
                nSubErrorsTemp = nSubErrorsTemp + 1
            End Try

            ' Any exception while reading INSUNITS or parsing the setting counts one error.
            If Not nSubErrorsTemp = 0 Or ShowAll = True Then
                ' A failed row is always appended; a passing row only when ShowAll is set.
                ReportList(iPos) = ReportList(iPos) + CheckReport
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + nSubErrorsTemp

        End If

        noOfglobalErrors = noOfglobalErrors + nSubErrorsTemp
    End Sub
#End Region


#Region "Skalfaktor (linjetyp)"
    ''' <summary>
    ''' Kontrollerar om den linjeskala som är vald i ritningen matchar mot kravet enligt inställningsfilen.
    ''' </summary>
    ''' <param name="ReportList">Array med alla filrapporter</param>
    ''' <param name="FileListErrors">Array med antal fel i alla filer</param>
    ''' <param name="iList">Om flera grupper finns, vilken grupp som används avseende kontroll Linjeskala</param>
    ''' <param name="iPos">Arrayposition i ReportList och FileListErrors</param>
    ''' <remarks></remarks>
    Private Sub CheckScale(ByVal ReportList As String(), ByVal FileListErrors As Integer(), ByVal iList As Integer, ByVal iPos As Integer)
        Dim nSubErrorsTemp As Integer = 0
        ' Set only when LTSCALE matches one of the listed scales.
        Dim isOK As Boolean = False

        Dim CheckReport As String = ""
        If iniFile.GetString("AutoCad.Scale", "AutoCad.Scale.F" & iList, "False") = "True" Then
            CheckReport = "<tr><td class=""nmiddle""><b>Linjeskala</b></td>"
            Try
                Dim dwgScale As Object
                ' LTSCALE is read as Object and converted with CDbl for each comparison below.
                dwgScale = odaApp.ActiveDocument.GetVariable("LTSCALE")

                isOK = False
                Dim i As Integer = 1
                ' Allowed scales are listed under the numeric keys 1, 2, 3 and so on in the
                ' group's section. Scanning stops at the first empty or missing key, so a gap ends
                ' the list. With no entries isOK stays False and the check fails.
                Dim tmpstr As String = iniFile.GetString("AutoCad.Scale.F" & iList, i, "")
                Do While Not tmpstr = ""
                    ' A colon marks a ratio. For "1:50", InStr gives 2, the left part "1" and the
                    ' right part "50" are each converted with CInt, and "/" yields the Double
                    ' 0.02.
                    Dim divident As Integer = InStr(tmpstr, ":", CompareMethod.Text)
                    Dim ScaleOK As Double
                    If divident > 0 Then
                        ScaleOK = CInt(tmpstr.Substring(0, divident - 1)) / CInt(tmpstr.Substring(divident))
                    Else
                        ' A plain number is parsed with CDbl, which uses the current culture's
                        ' decimal separator.
                        ScaleOK = CDbl(tmpstr)
                    End If
                    ' The 1e-8 tolerance absorbs floating-point error, so a ratio such as "1:3"
                    ' still matches a stored LTSCALE of 0.333333333.
                    If Math.Abs(CDbl(dwgScale) - ScaleOK) < 0.00000001 Then
                        isOK = True
                        Exit Do
                    End If
                    i = i + 1
                    tmpstr = iniFile.GetString("AutoCad.Scale.F" & iList, i, "")
                Loop

                If isOK = False Then
                    ' The failure text shows the drawing's actual LTSCALE so the user sees which
                    ' value was rejected.
                    CheckReport = CheckReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Felaktig linjeskala (" & CStr(dwgScale) & ").</font></td></tr>"
                    nSubErrorsTemp = nSubErrorsTemp + 1
                Else
                    CheckReport = CheckReport & "<td class=""wmiddle""><font color=green><img src=ok.gif>Godkänd linjeskala.</font></td></tr>"
                End If
            Catch ex As Exception
                ' An entry that CInt or CDbl cannot parse, or a failed variable read, ends up here
                ' and counts as one error.
                CheckReport = CheckReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras.</font></td></tr>"
                nSubErrorsTemp = nSubErrorsTemp + 1
            End Try

            If Not nSubErrorsTemp = 0 Or ShowAll = True Then
                ReportList(iPos) = ReportList(iPos) + CheckReport
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + nSubErrorsTemp

        End If

        noOfglobalErrors = noOfglobalErrors + nSubErrorsTemp
    End Sub
#End Region


#End Region


#Region "Kontrollsätt"


    ''' <summary>
    ''' Check namestamp. O.K. or Error.
    ''' </summary>
    ''' <param name="ReportList">Array with all File Reports</param>
    ''' <param name="FileListErrors">Array with no.of errors in all files</param>
    ''' <param name="iList">Which name stamp to use</param>
    ''' <param name="iPos">Current pos in File-list</param>
    ''' <remarks></remarks>
    Private Sub CheckStamp(ByVal ReportList As String(), ByVal FileListErrors As Integer(), ByVal iList As Integer, ByVal iPos As Integer)
        ' Capped at 1 for the whole stamp check, whether no stamp exists at all or several layouts
        ' lack one.
        Dim nSubErrorsTemp As Integer = 0

        Dim StampKeys() As String
        ' An empty array of length 0, so the Length test and the ReDim Preserve growth below work
        ' from the first match.
        ReDim StampKeys(-1)
        Dim index As Integer
        Dim tmpstr As String
        Dim iKey As Integer
        Dim forModel As String


        Dim Blockreference As IAcadBlockReference
        Dim Blockobject As IAcadBlock
        Dim layout As IAcadLayout
        Dim CheckReportCurrentRow As String = ""


        ' Same switch pattern: section AutoCad.Stamp, key "AutoCad.Stamp.F" & iList, exact text
        ' "True".
        If iniFile.GetString("AutoCad.Stamp", "AutoCad.Stamp.F" & iList, "False") = "True" Then

            'Create a list of names that is OK
            For Each Blockobject In odaApp.ActiveDocument.Blocks
                ' For each block definition, every configured name (keys 1, 2, 3 and so on until
                ' an empty value) is compared case-insensitively. The number of each matching key,
                ' not the name, is stored. Duplicate names in the settings each add their own key.
                index = 1
                tmpstr = iniFile.GetString("AutoCad.Stamp.F" & iList, index, "")
                Do While tmpstr <> ""
                    If UCase(tmpstr) = UCase(Blockobject.Name) Then
                        ' Grows the array by one, keeping earlier keys, and writes the key number
                        ' into the new last slot.
                        ReDim Preserve StampKeys(StampKeys.Length)
                        StampKeys(StampKeys.Length - 1) = index
                    End If
                    index = index + 1
                    tmpstr = iniFile.GetString("AutoCad.Stamp.F" & iList, index, "")
                Loop
            Next

            'Resultat
            If StampKeys.Length = 0 Then
                'Filen innehåller inget godkänt namn
                nSubErrorsTemp = nSubErrorsTemp + 1
                ' This row is appended whether or not ShowAll is set, because it always reports an
                ' error.
                CheckReportCurrentRow = "<tr><td class=""nmiddle""><b>Namnruta per layout</b></td>"
                CheckReportCurrentRow = CheckReportCurrentRow & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen godkänd namnruta.</font></td></tr>"

                ReportList(iPos) = ReportList(iPos) + CheckReportCurrentRow
                FileListErrors(iPos) = FileListErrors(iPos) + nSubErrorsTemp
            Else
                'Look after names in each layout
                CheckReportCurrentRow = ""
                ' Every layout is visited, including the one named Model; the rules decide below
                ' whether a key applies to it.
                For Each layout In odaApp.ActiveDocument.Layouts
                    Dim foundGoodStamp As Boolean = False
                    Dim doCheck As Boolean = False
                    For iKey = 0 To StampKeys.Length - 1
                        ' Each stored key has ".Model" and ".Layout" flags. The name stamp is
                        ' required in the model layout when ".Model" is "True", and in paper
                        ' layouts when ".Layout" is "True"; both default to "False".
                        forModel = iniFile.GetString("AutoCad.Stamp.F" & iList, StampKeys(iKey) & ".Model", "False") ' this is the definition in template-file
                        tmpstr = iniFile.GetString("AutoCad.Stamp.F" & iList, StampKeys(iKey) & ".Layout", "False") ' this is the definition in template-file
                        ' And binds tighter than Or, so this reads as (Model flag and model
                        ' layout) or (Layout flag and any other layout). The layout name is
                        ' compared case-insensitively with MODEL.
                        If forModel = "True" And UCase(layout.Name) = "MODEL" Or tmpstr = "True" And UCase(layout.Name) <> "MODEL" Then
                            ' do check according to tmpstr
                            doCheck = True
                            ' Only entities whose ObjectName is AcDbBlockReference are examined.
                            ' The reference name is compared case-insensitively with the
                            ' configured name of the current key, and the first match ends the
                            ' scan.
                            For Each element As Object In layout.Block
                                If element.ObjectName = "AcDbBlockReference" Then
                                    Blockreference = element
                                    ' then check block name
                                    If UCase(Blockreference.Name) = UCase(iniFile.GetString("AutoCad.Stamp.F" & iList, StampKeys(iKey), "")) Then
                                        ' The blockname from the settings file exists in the layout
                                        If CheckReportCurrentRow <> "" Then
                                            CheckReportCurrentRow = CheckReportCurrentRow & "<br>"
                                        End If
                                        ' The success text is only written with ShowAll, but
                                        ' foundGoodStamp is set either way, so the layout counts
                                        ' as passing.
                                        If ShowAll Then CheckReportCurrentRow = CheckReportCurrentRow & "<font color=green><img src=ok.gif>" & layout.Name & ": " & Blockreference.Name
                                        foundGoodStamp = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        ' One satisfied key is enough for a layout; the remaining keys are not
                        ' tried.
                        If foundGoodStamp Then Exit For
                    Next

                    'Inget namn funnet
                    If doCheck AndAlso Not foundGoodStamp Then
                        ' A layout counts as failing only if at least one key applied to it
                        ' (doCheck) and no matching reference was found. Layouts that no key
                        ' applies to are skipped silently.
                        If nSubErrorsTemp = 0 Then nSubErrorsTemp = nSubErrorsTemp + 1
                        If CheckReportCurrentRow <> "" Then
                            CheckReportCurrentRow = CheckReportCurrentRow & "<br>"
                        End If

                        CheckReportCurrentRow = CheckReportCurrentRow & "<font color=red><img src=cancel.gif>" & layout.Name & ": Layouten saknar godkänd namnruta." & "</font>"

                    End If
                Next
                ' Wraps all layout lines in one row; it is appended when there is an error or when
                ' ShowAll is set.
                If CheckReportCurrentRow <> "" Then
                    CheckReportCurrentRow = "<tr><td class=""nmiddle""><b>Namnruta per layout</b><td class=""wmiddle"">" & CheckReportCurrentRow & "</td></tr>"
                    If nSubErrorsTemp <> 0 Or ShowAll Then
                        ReportList(iPos) = ReportList(iPos) + CheckReportCurrentRow
                    End If
                    FileListErrors(iPos) = FileListErrors(iPos) + nSubErrorsTemp
                End If
            End If
        End If

        noOfglobalErrors = noOfglobalErrors + nSubErrorsTemp
    End Sub
#End Region


#Region "Textstil"
    ''' <summary>
    ''' Returns True as soon as a model space Text or MText entity uses the style, comparing names
    ''' case-insensitively. Entities in paper space layouts and other entity types are not examined,
    ''' so a style used only there returns False.
    ''' </summary>
    Private Function IsTextStyleInUse(ByVal odaDoc As AcadDocument, ByRef oTextStyle As IAcadTextStyle) As Boolean
        IsTextStyleInUse = False
        For Each adObject As IAcadEntity In odaDoc.ModelSpace
            If adObject.ObjectName = "AcDbText" Then
                ' TextObject found
                Dim myTxtObj As IAcadText = adObject
                If UCase(myTxtObj.StyleName) = UCase(oTextStyle.Name) Then
                    IsTextStyleInUse = True
                    Exit For
                End If
            ElseIf adObject.ObjectName = "AcDbMText" Then
                ' MTextObject found
                Dim myTxtObj As IAcadMText = adObject
                If UCase(myTxtObj.StyleName) = UCase(oTextStyle.Name) Then
                    IsTextStyleInUse = True
                    Exit For
                End If
            End If
        Next
    End Function
#End Region


#Region "Match"
    ''' <summary>
    ''' Compares case-insensitively, first directly and then after rewriting the attribute text in
    ''' five passes. Each pass replaces all thirteen characters &lt; &gt; / \ " : ; ? * | , = ` with
    ''' one and the same substitute: -, _, space, ., or nothing. For example, attribute "a1/b2"
    ''' matches layout "A1-B2". Mixed substitutes, as in layout "A1-B2_C" for attribute "a1/b2:c",
    ''' never match, and the function returns False when no pass matches.
    ''' </summary>
    Private Function MatchAttributeToLayout(ByVal layoutstr As String, ByVal attrstr As String) As Boolean
        layoutstr = UCase(layoutstr)
        attrstr = UCase(attrstr)
        MatchAttributeToLayout = False
        If layoutstr = attrstr Then
            MatchAttributeToLayout = True
            Exit Function
        End If
        Dim tmpstr As String
        ' Each pass starts again from attrstr, so the substitutes of different passes never mix.
        tmpstr = attrstr.Replace("<", "-")
        tmpstr = tmpstr.Replace(">", "-")
        tmpstr = tmpstr.Replace("/", "-")
        tmpstr = tmpstr.Replace("\", "-")
        tmpstr = tmpstr.Replace("""", "-")
        tmpstr = tmpstr.Replace(":", "-")
        tmpstr = tmpstr.Replace(";", "-")
        tmpstr = tmpstr.Replace("?", "-")
        tmpstr = tmpstr.Replace("*", "-")
        tmpstr = tmpstr.Replace("|", "-")
        tmpstr = tmpstr.Replace(",", "-")
        tmpstr = tmpstr.Replace("=", "-")
        tmpstr = tmpstr.Replace("`", "-")
        If layoutstr = tmpstr Then
            MatchAttributeToLayout = True
            Exit Function
        End If

        tmpstr = attrstr.Replace("<", "_")
        tmpstr = tmpstr.Replace(">", "_")
        tmpstr = tmpstr.Replace("/", "_")
        tmpstr = tmpstr.Replace("\", "_")
        tmpstr = tmpstr.Replace("""", "_")
        tmpstr = tmpstr.Replace(":", "_")
        tmpstr = tmpstr.Replace(";", "_")
        tmpstr = tmpstr.Replace("?", "_")
        tmpstr = tmpstr.Replace("*", "_")
        tmpstr = tmpstr.Replace("|", "_")
        tmpstr = tmpstr.Replace(",", "_")
        tmpstr = tmpstr.Replace("=", "_")
        tmpstr = tmpstr.Replace("`", "_")
        If layoutstr = tmpstr Then
            MatchAttributeToLayout = True
            Exit Function
        End If

        tmpstr = attrstr.Replace("<", " ")
        tmpstr = tmpstr.Replace(">", " ")
        tmpstr = tmpstr.Replace("/", " ")
        tmpstr = tmpstr.Replace("\", " ")
        tmpstr = tmpstr.Replace("""", " ")
        tmpstr = tmpstr.Replace(":", " ")
        tmpstr = tmpstr.Replace(";", " ")
        tmpstr = tmpstr.Replace("?", " ")
        tmpstr = tmpstr.Replace("*", " ")
        tmpstr = tmpstr.Replace("|", " ")
        tmpstr = tmpstr.Replace(",", " ")
        tmpstr = tmpstr.Replace("=", " ")
        tmpstr = tmpstr.Replace("`", " ")
        If layoutstr = tmpstr Then
            MatchAttributeToLayout = True
            Exit Function
        End If

        tmpstr = attrstr.Replace("<", ".")
        tmpstr = tmpstr.Replace(">", ".")
        tmpstr = tmpstr.Replace("/", ".")
        tmpstr = tmpstr.Replace("\", ".")
        tmpstr = tmpstr.Replace("""", ".")
        tmpstr = tmpstr.Replace(":", ".")
        tmpstr = tmpstr.Replace(";", ".")
        tmpstr = tmpstr.Replace("?", ".")
        tmpstr = tmpstr.Replace("*", ".")
        tmpstr = tmpstr.Replace("|", ".")
        tmpstr = tmpstr.Replace(",", ".")
        tmpstr = tmpstr.Replace("=", ".")
        tmpstr = tmpstr.Replace("`", ".")
        If layoutstr = tmpstr Then
            MatchAttributeToLayout = True
            Exit Function
        End If

        ' The last pass removes the characters altogether, so attribute "a:b" matches layout "AB".
        tmpstr = attrstr.Replace("<", "")
        tmpstr = tmpstr.Replace(">", "")
        tmpstr = tmpstr.Replace("/", "")
        tmpstr = tmpstr.Replace("\", "")
        tmpstr = tmpstr.Replace("""", "")
        tmpstr = tmpstr.Replace(":", "")
        tmpstr = tmpstr.Replace(";", "")
        tmpstr = tmpstr.Replace("?", "")
        tmpstr = tmpstr.Replace("*", "")
        tmpstr = tmpstr.Replace("|", "")
        tmpstr = tmpstr.Replace(",", "")
        tmpstr = tmpstr.Replace("=", "")
        tmpstr = tmpstr.Replace("`", "")
        If layoutstr = tmpstr Then
            MatchAttributeToLayout = True
            Exit Function
        End If


    End Function
#End Region

End Class
