' Runs the configured content checks over three lists of drawing files and builds one HTML report
' fragment per file in ReportList1, ReportList2 and ReportList3. Each file gets a table header and
' is opened through odaApp. Every check routine whose AutoCad.* flag in iniFile is "True" is then
' called with that list's report and error arrays, the list number 1, 2 or 3, and the file index.
' The checks append rows and add to the per-file and global error counts. A file that cannot be
' opened gets one error and a red row, then jumps straight to closing its table. ProgressBar3
' advances after every file, and the shared firstEntry flag decides which table is written without
' a leading <br>.
Imports System.Threading

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "ODA-kontroll"

    ' Kontroll av innehåll
    Private Sub CheckAutoCad()
        'AutoCAD-kontroll
        Dim i As Integer
        ' firstEntry is shared by all three loops and is cleared at the first file of the first
        ' non-empty list. That file's table is therefore the only one written without a leading
        ' <br>. If list 1 is empty, the first file of list 2 gets it instead.
        Dim firstEntry As Boolean
        ' totSteps holds the bar value reached at the end of the previous list, so the thresholds
        ' for lists 2 and 3 start from that base rather than from zero.
        Dim totSteps As Integer = 0
        ' proc stays fractional so the per-file thresholds proc * i are exact, while the bar
        ' itself moves in whole Steps.
        Dim proc As Double

        ' proc is one file's share of 100 across all three lists. For example, 3 + 4 + 1 = 8 files
        ' gives 12.5, and the Step becomes Floor(12.5) = 12.
        If FileList1.Length + FileList2.Length + FileList3.Length > 0 Then
            proc = 100 / (FileList1.Length + FileList2.Length + FileList3.Length)
        Else
            ' With no files at all the division is skipped; the loops below do not run, so the
            ' value only sets the Step.
            proc = 100
        End If
        ' With more than 100 files proc drops below 1 and Floor would give a Step of 0.
        ' PerformStep would then leave Value at 0, and the While loop after the first file would
        ' never end, so the Step is forced to 1.
        If proc < 1 Then
            ProgressBar3.Step = 1
        Else
            ProgressBar3.Step = CInt(Math.Floor(proc))
        End If

        ' The layer lists are read once, before any file is opened, and only when the layer check
        ' is enabled. CheckLayers later receives LayerList1..3 and LayerListIni1..3 for comparison
        ' against each file.
        If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
            'Läs laglistan
            LoadLayersFromFile()
            'Läs laglistan i ini-filen
            LoadLayersFromIni()
        End If

        'Anger att ingen rapport har skrivits ännu
        firstEntry = True


        'Loopa genom alla ritningsfiler i lista 1
        For i = 0 To FileListAll1.Length - 1

            'Skriv den aktuella filen i meddelanderutan
            LabelControl.Text = "Kontrollerar filinnehåll i fil " & FileList1(i) & " "
            'Uppdatera texten i meddelanderutan
            Me.Refresh()

            'Om det är första posten i listan och rapporthuvud inte har skrivits
            If i = 0 And firstEntry = True Then
                'Markera att rapporthuvud har skrivits
                firstEntry = False
                'Skriv rapporthuvud
                ReportList1(i) = "<table><tr><td class=""nmiddle""><b>Fil" & _
                    "</td><td class=""wmiddle""><a name=""" & FileListAll1(i) & _
                    """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a>" & _
                    "<b>" & FileListAll1(i) & "</b></td></tr>"
            Else
                'Skriv rapporthuvud
                ReportList1(i) = "<br><table><tr><td class=""nmiddle""><b>Fil" & _
                    "</td><td class=""wmiddle""><a name=""" & FileListAll1(i) & _
                    """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a>" & _
                    "<b>" & FileListAll1(i) & "</b></td></tr>"
            End If

            'Öppna filen
            Try
                ' The open is guarded so that one unreadable file does not stop the run. The catch
                ' jumps to Next1, so the file's table is still closed and the progress bar still
                ' advances, while the checks and the Close call are skipped.
                odaApp.Documents.Open(FileListAll1(i))
            Catch ex As Exception
                ' The error count is set to 1 rather than incremented, since no check has run for
                ' this file yet.
                FileListErrors1(i) = 1
                ' noOfglobalErrors is the same counter the check routines add to, so a file that
                ' cannot be opened counts as exactly one error in the total.
                noOfglobalErrors = noOfglobalErrors + 1
                'lägg till felmedelande i rapport
                ReportList1(i) = ReportList1(i) & _
                    "<tr><td class=""nmiddle""><b>Allvarligt fel</b></td>" & _
                       "<td class=""wmiddle""><font color=red>" & _
                       "<img src=cancel.gif>Filen kunde inte öppnas.</font></td></tr>"
                GoTo Next1

            End Try

            'dokument öppnat
            LabelControl.Text = LabelControl.Text & "."
            ' Each dot appended before a check gives visible progress within one file. Refresh is
            ' needed because the loop does not yield to the message loop until DoEvents at the end
            ' of the file.
            Me.Refresh()
            'check drawing mode
            If iniFile.GetString("AutoCad", "AutoCad.Mode", "False") = "True" Then
                ' Each check gets the list's own report and error arrays, the list number 1 and
                ' the file index i. The list number picks the ini sections ending in F1, as
                ' CheckVersions shows. The checks must run between Open and Close because they
                ' inspect odaApp.ActiveDocument.
                CheckMode(ReportList1, FileListErrors1, 1, i)
            End If
            'check versions
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            ' The flag is read from iniFile again for every file, so each check is independently
            ' switched on or off by its own key in the AutoCad section.
            If iniFile.GetString("AutoCad", "AutoCad.Versions", "False") = "True" Then
                CheckVersions(ReportList1, FileListErrors1, 1, i)
            End If
            'check layers
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
                ' Layers is the only check that also receives layer arrays, namely the ones loaded
                ' before the loop.
                CheckLayers(ReportList1, FileListErrors1, LayerList1, LayerListIni1, 1, i)
            End If
            'check text
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Text", "False") = "True" Then
                CheckText(ReportList1, FileListErrors1, 1, i)
            End If
            'check scale
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Scale", "False") = "True" Then
                CheckScale(ReportList1, FileListErrors1, 1, i)
            End If
            'check units
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Units", "False") = "True" Then
                CheckUnits(ReportList1, FileListErrors1, 1, i)
            End If
            'check format
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Format", "False") = "True" Then
                CheckFormat(ReportList1, FileListErrors1, 1, i)
            End If
            'check blocktype
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Blocktype", "False") = "True" Then
                CheckBlockType(ReportList1, FileListErrors1, 1, i)
            End If
            'check attributes
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Attributes", "False") = "True" Then
                CheckAttributes(ReportList1, FileListErrors1, 1, i)
            End If
            'Check Xref
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.XRef", "False") = "True" Then
                CheckXRef(ReportList1, FileListErrors1, 1, i)
            End If
            'Check Layouts
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Layouts", "False") = "True" Then
                CheckLayouts(ReportList1, FileListErrors1, 1, i)
            End If
            'check attributevaluelayout
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.AttributeValueLayout", "False") = "True" Then
                CheckAttributeValueLayout(ReportList1, FileListErrors1, 1, i)
            End If
            'check frame
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Frame", "False") = "True" Then
                CheckFrame(ReportList1, FileListErrors1, 1, i)
            End If
            'check stamp
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Stamp", "False") = "True" Then
                CheckStamp(ReportList1, FileListErrors1, 1, i)
            End If
            'check attributevalues
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.AttributeValues", "False") = "True" Then
                CheckAttributeValues(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            ' This final dot marks the end of the checks for the file, just before it is closed.
            Me.Refresh()

            ' Closing here, after all enabled checks, means ActiveDocument in the next iteration
            ' refers to the next file opened.
            odaApp.ActiveDocument.Close()

' Both the normal path and the GoTo from a failed open arrive here, so every file's report ends
' with a closing </table>.
Next1:
            'skriv en avslutande rad i den aktuella filens rapport
            ReportList1(i) = ReportList1(i) & "</table>"

            'Justera progressbar efter antalet ritningsfiler
            While ProgressBar3.Value <= proc * i And ProgressBar3.Value < 100
                ' The bar is stepped until it passes proc * i and is capped at 100. With proc 12.5
                ' and Step 12: at i = 0 the bar goes 0 to 12, at i = 1 it goes 12 to 24, and at i
                ' = 2 it goes 24 to 36. Each step therefore lands slightly ahead of the exact
                ' share.
                ProgressBar3.PerformStep()
                'Handling to make the progressbar react on changes (xp bug)
                ProgressBar3.Value = ProgressBar3.Value - 1
                ProgressBar3.Value = ProgressBar3.Value + 1
            End While
            ' The 100 ms pause runs on the UI thread for every file, adding a tenth of a second
            ' per drawing to the run.
            Thread.Sleep(100)
            'Uppdatera förloppsindikatorn
            ProgressBar3.Refresh()
            'Uppdatera programmet så att annan programkod kan köras
            Application.DoEvents()

        Next i
        'sätt progressbar till det virklig tal som är på väg att uppnås
        totSteps = ProgressBar3.Value

        'Loopa genom alla ritningsfiler i lista 2
        For i = 0 To FileListAll2.Length - 1


            'Skriv den aktuella filen i meddelanderutan
            LabelControl.Text = "Kontrollerar filinnehåll i fil " & FileList2(i) & " "
            'Uppdatera texten i meddelanderutan
            Me.Refresh()

            'Om det är första posten i listan och rapporthuvud inte har skrivits
            If i = 0 And firstEntry = True Then
                'Markera att rapporthuvud har skrivits
                firstEntry = False
                'Skriv rapporthuvud
                ReportList2(i) = "<table><tr><td class=""nmiddle""><b>Fil" & _
                    "</td><td class=""wmiddle""><a name=""" & FileListAll2(i) & _
                    """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a>" & _
                    "<b><b>" & FileListAll2(i) & "</b></td></tr>"
            Else
                'Skriv rapporthuvud
                ReportList2(i) = "<br><table><tr><td class=""nmiddle""><b>Fil" & _
                    "</td><td class=""wmiddle""><a name=""" & FileListAll2(i) & _
                    """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a>" & _
                    "<b>" & FileListAll2(i) & "</b></td></tr>"
            End If

            'Öppna filen
            Try
                ' Same open handling as list 1, using the list-2 arrays and label Next2.
                odaApp.Documents.Open(FileListAll2(i))
            Catch ex As Exception
                FileListErrors2(i) = 1
                noOfglobalErrors = noOfglobalErrors + 1
                'lägg till felmedelande i rapport
                ReportList2(i) = ReportList2(i) & _
                    "<tr><td class=""nmiddle""><b>Allvarligt fel</b></td>" & _
                       "<td class=""wmiddle""><font color=red>" & _
                       "<img src=cancel.gif>Filen kunde inte öppnas.</font></td></tr>"
                GoTo Next2

            End Try
            'dokument öppnat
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            'check drawing mode
            If iniFile.GetString("AutoCad", "AutoCad.Mode", "False") = "True" Then
                ' The list number 2 makes each check read its F2 ini sections, so the three lists
                ' can have different rules.
                CheckMode(ReportList2, FileListErrors2, 2, i)
            End If
            'check versions
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Versions", "False") = "True" Then
                CheckVersions(ReportList2, FileListErrors2, 2, i)
            End If
            'check layers
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
                ' The list-2 layer arrays are passed so these files are compared against their own
                ' layer definitions.
                CheckLayers(ReportList2, FileListErrors2, LayerList2, LayerListIni2, 2, i)
            End If
            'check text
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Text", "False") = "True" Then
                CheckText(ReportList2, FileListErrors2, 2, i)
            End If
            'check scale
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Scale", "False") = "True" Then
                CheckScale(ReportList2, FileListErrors2, 2, i)
            End If
            'check units
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Units", "False") = "True" Then
                CheckUnits(ReportList2, FileListErrors2, 2, i)
            End If
            'check format
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Format", "False") = "True" Then
                CheckFormat(ReportList2, FileListErrors2, 2, i)
            End If
            'check blocktype
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Blocktype", "False") = "True" Then
                CheckBlockType(ReportList2, FileListErrors2, 2, i)
            End If
            'check attributes
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Attributes", "False") = "True" Then
                CheckAttributes(ReportList2, FileListErrors2, 2, i)
            End If
            'Check Xref
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.XRef", "False") = "True" Then
                CheckXRef(ReportList2, FileListErrors2, 2, i)
            End If
            'Check Layouts
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Layouts", "False") = "True" Then
                CheckLayouts(ReportList2, FileListErrors2, 2, i)
            End If
            'check attributevaluelayout
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.AttributeValueLayout", "False") = "True" Then
                CheckAttributeValueLayout(ReportList2, FileListErrors2, 2, i)
            End If
            'check frame
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Frame", "False") = "True" Then
                CheckFrame(ReportList2, FileListErrors2, 2, i)
            End If
            'check stamp
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Stamp", "False") = "True" Then
                CheckStamp(ReportList2, FileListErrors2, 2, i)
            End If
            'check attributevalues
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.AttributeValues", "False") = "True" Then
                CheckAttributeValues(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            ' This closes the document opened at the top of this iteration, before the next list-2
            ' file is opened.
            odaApp.ActiveDocument.Close()

' Reached after the checks or by GoTo from a failed open; the table is closed in both cases.
Next2:
            'skriv en avslutande rad i den aktuella filens rapport
            ReportList2(i) = ReportList2(i) & "</table>"

            'Justera progressbar efter antalet ritningsfiler
            While ProgressBar3.Value <= totSteps + proc * i And ProgressBar3.Value < 100
                ' The threshold is offset by totSteps. If list 1 left the bar at 36, the first
                ' list-2 file moves it from 36 to 48, and the next stops once the bar exceeds 36 +
                ' proc.
                ProgressBar3.PerformStep()
                'Handling to make the progressbar react on changes (xp bug)
                ProgressBar3.Value = ProgressBar3.Value - 1
                ProgressBar3.Value = ProgressBar3.Value + 1
            End While
            ' The same per-file pause as in list 1, so the bar animation has time to show.
            Thread.Sleep(100)
            'Uppdatera förloppsindikatorn
            ProgressBar3.Refresh()
            'Uppdatera programmet så att annan programkod kan köras
            Application.DoEvents()

        Next i
        'sätt progressbar till det virklig tal som är på väg att uppnås
        totSteps = ProgressBar3.Value

        'Loopa genom alla ritningsfiler i lista 3
        For i = 0 To FileListAll3.Length - 1


            'Skriv den aktuella filen i meddelanderutan
            LabelControl.Text = "Kontrollerar filinnehåll i fil " & FileList3(i) & " "
            'Uppdatera texten i meddelanderutan
            Me.Refresh()

            'Om det är första posten i listan och rapporthuvud inte har skrivits
            If i = 0 And firstEntry = True Then
                'Markera att rapporthuvud har skrivits
                firstEntry = False
                'Skriv rapporthuvud
                ReportList3(i) = "<table><tr><td class=""nmiddle""><b>Fil" & _
                    "</td><td class=""wmiddle""><a name=""" & FileListAll3(i) & _
                    """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a>" & _
                    "<b><b>" & FileListAll3(i) & "</b></td></tr>"
            Else
                'Skriv rapporthuvud
                ReportList3(i) = "<br><table><tr><td class=""nmiddle""><b>Fil" & _
                    "</td><td class=""wmiddle""><a name=""" & FileListAll3(i) & _
                    """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a>" & _
                    "<b>" & FileListAll3(i) & "</b></td></tr>"
            End If

            'Öppna filen
            Try
                ' Same open handling as the earlier lists, with the list-3 arrays and label Next3.
                odaApp.Documents.Open(FileListAll3(i))
            Catch ex As Exception
                FileListErrors3(i) = 1
                noOfglobalErrors = noOfglobalErrors + 1
                'lägg till felmedelande i rapport
                ReportList3(i) = ReportList3(i) & _
                    "<tr><td class=""nmiddle""><b>Allvarligt fel</b></td>" & _
                       "<td class=""wmiddle""><font color=red>" & _
                       "<img src=cancel.gif>Filen kunde inte öppnas.</font></td></tr>"
                GoTo Next3

            End Try
            'dokument öppnat
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            'check drawing mode
            If iniFile.GetString("AutoCad", "AutoCad.Mode", "False") = "True" Then
                ' The list number 3 selects the F3 ini sections in every check called below.
                CheckMode(ReportList3, FileListErrors3, 3, i)
            End If
            'check versions
            If iniFile.GetString("AutoCad", "AutoCad.Versions", "False") = "True" Then
                CheckVersions(ReportList3, FileListErrors3, 3, i)
            End If
            'check layers
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
                ' The list-3 layer arrays are passed so these files are compared against their own
                ' layer definitions.
                CheckLayers(ReportList3, FileListErrors3, LayerList3, LayerListIni3, 3, i)
            End If
            'check text
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Text", "False") = "True" Then
                CheckText(ReportList3, FileListErrors3, 3, i)
            End If
            'check scale
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Scale", "False") = "True" Then
                CheckScale(ReportList3, FileListErrors3, 3, i)
            End If
            'check units
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Units", "False") = "True" Then
                CheckUnits(ReportList3, FileListErrors3, 3, i)
            End If
            'check format
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Format", "False") = "True" Then
                CheckFormat(ReportList3, FileListErrors3, 3, i)
            End If
            'check blocktype
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Blocktype", "False") = "True" Then
                CheckBlockType(ReportList3, FileListErrors3, 3, i)
            End If
            'check attributes
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Attributes", "False") = "True" Then
                CheckAttributes(ReportList3, FileListErrors3, 3, i)
            End If
            'Check Xref
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.XRef", "False") = "True" Then
                CheckXRef(ReportList3, FileListErrors3, 3, i)
            End If
            'Check Layouts
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Layouts", "False") = "True" Then
                CheckLayouts(ReportList3, FileListErrors3, 3, i)
            End If
            'check attributevaluelayout
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.AttributeValueLayout", "False") = "True" Then
                CheckAttributeValueLayout(ReportList3, FileListErrors3, 3, i)
            End If
            'check frame
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Frame", "False") = "True" Then
                CheckFrame(ReportList3, FileListErrors3, 3, i)
            End If
            'check stamp
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.Stamp", "False") = "True" Then
                CheckStamp(ReportList3, FileListErrors3, 3, i)
            End If
            'check attributevalues
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()
            If iniFile.GetString("AutoCad", "AutoCad.AttributeValues", "False") = "True" Then
                CheckAttributeValues(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            ' This closes the list-3 document opened above, leaving no document from this
            ' iteration open for the next one.
            odaApp.ActiveDocument.Close()

' Reached after the checks or by GoTo from a failed open; the table is closed in both cases.
Next3:
            'skriv en avslutande rad i den aktuella filens rapport
            ReportList3(i) = ReportList3(i) & "</table>"

            'Justera progressbar efter antalet ritningsfiler
            While ProgressBar3.Value <= totSteps + proc * i And ProgressBar3.Value < 100
                ' As in list 2, the threshold is offset by the bar value reached at the end of the
                ' previous list.
                ProgressBar3.PerformStep()
                'Handling to make the progressbar react on changes (xp bug)
                ProgressBar3.Value = ProgressBar3.Value - 1
                ProgressBar3.Value = ProgressBar3.Value + 1
            End While
            Thread.Sleep(100)
            'Uppdatera förloppsindikatorn
            ProgressBar3.Refresh()
            'Uppdatera programmet så att annan programkod kan köras
            Application.DoEvents()

        Next i
    End Sub


#Region "ritningsspecifika kontroller"

    ''' <summary>
    ''' Runs two independent version checks on the active document: a minimum version and a list of
    ''' allowed versions. Each is enabled by its own key in section AutoCad.Versions, suffixed F
    ''' plus iList. Each builds one report row in eString and appends it only on error or when
    ''' ShowAll is set. Its error count is added to FileListErrors(iPos) and noOfglobalErrors. The
    ''' arrays are passed ByVal, but arrays are reference types, so element writes reach the
    ''' caller's arrays.
    ''' </summary>
    Private Sub CheckVersions(ByVal ReportList() As String, _
    ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        Dim description As String
        Dim good As Boolean
        Dim i As Integer

        Dim noOfErrors As Integer = 0
        Dim eString As String = ""
        'min version
        Dim cMinVersion As String
        ' cVersion is handed to odaHost.OriginalFileType and afterwards compared as the file's
        ' version number through CInt in both sub-checks.
        Dim cVersion As Object = ""

        'kontroll minversion

        If iniFile.GetString("AutoCad.Versions", "AutoCad.Versions.Minversion.F" & iList, "False") = "True" Then
            cMinVersion = iniFile.GetString("AutoCad.Versions.Minversion.F" & iList, "Version", "")
            ' An empty Version value skips the check entirely: eString stays empty, so nothing is
            ' reported or counted.
            If cMinVersion <> "" Then
                Try
                    odaHost.OriginalFileType(odaApp.ActiveDocument, cVersion)
                    ' The header cell is placed in eString before the comparison, so a later
                    ' exception must replace the whole row, which the catch does.
                    eString = "<tr><td class=""nmiddle""><b>Minimiversion, AutoCad</b></td>"
                    ' Both values must convert with CInt. Any exception in the lookup or the
                    ' conversion is reported as a failed check and counts one error.
                    If CInt(cMinVersion) > CInt(cVersion) Then
                        ' The optional Description is only used to enrich the red message; without
                        ' it a generic text is written.
                        description = iniFile.GetString("AutoCad.Versions.Minversion.F" & iList, "Description", "")
                        If description <> "" Then
                            eString = eString & "<td class=""wmiddle""><font color=red>" & _
                                "<img src=cancel.gif>Filen är sparad i en för gammal version (" & _
                                description & ").</font></td></tr>"

                        Else
                            eString = eString & "<td class=""wmiddle""><font color=red>" & _
                                "<img src=cancel.gif>Filen är sparad i en för gammal version.</font></td></tr>"

                        End If

                        noOfErrors = noOfErrors + 1

                    Else

                        eString = eString & "<td class=""wmiddle""><font color=green>" & _
                            "<img src=ok.gif>Filen är sparad i en tillräckligt ny version.</font></td></tr>"

                    End If
                Catch ex As Exception
                    ' The row is rebuilt from scratch here because eString may already hold the
                    ' header cell from the Try block.
                    eString = "<tr><td class=""nmiddle""><b>Minimiversion, AutoCad</b></td><td class=""wmiddle""><font color=red>" & _
                        "<img src=cancel.gif>Kontrollen kunde inte genomföras.</font></td></tr>"
                    noOfErrors = noOfErrors + 1
                End Try
            End If
        End If
        ' A passing row is shown only when ShowAll is set, while the count is added whenever a row
        ' was built. For example, a file with a new enough version and ShowAll False gets no row
        ' and no added errors.
        If eString <> "" Then
            If noOfErrors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & eString
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
        End If
        ' Adding when noOfErrors is 0 changes nothing, so this can stay outside the If.
        noOfglobalErrors = noOfglobalErrors + noOfErrors

        'kontroll allowedVersion
        noOfErrors = 0
        ' Both values are reset so the allowed-versions row and count are not mixed with the
        ' minimum-version result.
        eString = ""

        ' This sub-check is independent of the first: a file can pass the minimum and still fail
        ' here, which adds a second error.
        If iniFile.GetString("AutoCad.Versions", "AutoCad.Versions.AllowedVersions.F" & iList, "False") = "True" Then
            good = False
            Try
                odaHost.OriginalFileType(odaApp.ActiveDocument, cVersion)
                eString = eString & "<tr><td class=""nmiddle""><b>Tillåtna versioner, AutoCad</b></td>"

                i = 1
                Dim allowedVersion As String
                good = False
                ' Allowed versions are read from keys 1, 2, 3 and so on in the per-list section,
                ' and the scan stops at the first empty key. With keys 1 and 2 set and key 3
                ' missing, a value under key 4 is never read.
                allowedVersion = iniFile.GetString("AutoCad.Versions.AllowedVersions.F" & iList, i, "")
                Do While allowedVersion <> "" And Not good
                    ' A value that CInt cannot convert, either the ini entry or the file version,
                    ' throws and is reported by the catch as a failed check with one error.
                    If CInt(allowedVersion) = CInt(cVersion) Then
                        good = True
                        Exit Do
                    End If
                    i = i + 1
                    allowedVersion = iniFile.GetString("AutoCad.Versions.AllowedVersions.F" & iList, i, "")
                Loop
                ' If the section has no key 1, the loop never runs and good stays False, so every
                ' file is reported as saved in a version that is not allowed.
                If Not good Then
                    description = iniFile.GetString("AutoCad.Versions.AllowedVersions.F" & iList, "Description", "")
                    If description <> "" Then
                        eString = eString & "<td class=""wmiddle""><font color=red>" & _
                            "<img src=cancel.gif>Filen är sparad i en ej tillåten version (" & _
                            description & ").</font></td></tr>"
                    Else
                        eString = eString & "<td class=""wmiddle""><font color=red>" & _
                            "<img src=cancel.gif>Filen är sparad i en ej tillåten version.</font></td></tr>"

                    End If

                    noOfErrors = noOfErrors + 1
                Else

                    eString = eString & "<td class=""wmiddle""><font color=green>" & _
                        "<img src=ok.gif>Filen är sparad i en tillåten version.</font></td></tr>"

                End If

            Catch ex As Exception
                ' As in the minimum check, the catch writes a complete row because eString may
                ' already contain the header cell.
                eString = "<tr><td class=""nmiddle""><b>Tillåtna versioner, AutoCad</b></td><td class=""wmiddle""><font color=red>" & _
                    "<img src=cancel.gif>Kontrollen kunde inte genomföras.</font></td></tr>"
                noOfErrors = noOfErrors + 1
            End Try

        End If
        ' The same reporting rule as the first sub-check: the row is shown on error or ShowAll,
        ' and the count is added to the file whenever a row was built.
        If eString <> "" Then
            If noOfErrors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & eString
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
        End If
        noOfglobalErrors = noOfglobalErrors + noOfErrors
    End Sub
    ''' <summary>
    ''' Dispatches the layer checks for one file. Name checks against LayerList and LayerListIni run
    ''' only when the respective list is non-empty, while CheckLayerActive runs every time. All of
    ''' them receive the same report and error arrays, list number and file index.
    ''' </summary>
    Private Sub CheckLayers(ByVal ReportList() As String, _
        ByVal FileListErrors() As Integer, ByVal LayerList() As String, _
        ByVal LayerListIni() As String, ByVal iList As Integer, ByVal iPos As Integer)

        ' An empty layer list skips only this comparison, so a file is not penalised when no layer
        ' names were loaded for its list.
        If LayerList.Length > 0 Then
            'kontroll layernamn
            CheckLayernames(ReportList, FileListErrors, LayerList, iList, iPos)
        End If

        ' The ini-based definitions are checked separately from the file-based list; either, both
        ' or neither may be non-empty.
        If LayerListIni.Length > 0 Then
            'kontroll layernamndefinitionerna i ini-filen
            CheckLayernamesIni(ReportList, FileListErrors, LayerListIni, iList, iPos)
        End If

        'Kontroll Layer aktivt
        CheckLayerActive(ReportList, FileListErrors, iList, iPos)
    End Sub

#End Region

#End Region

End Class
