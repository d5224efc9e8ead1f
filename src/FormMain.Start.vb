' Runs one complete check when the start button is clicked: it clears the shared result arrays,
' checks that the requirement specification and every list file it names exist, and validates the
' specification's license entry. It then loads the folder and file lists and runs the folder,
' file-name and drawing-content checks that the specification turns on. Each check appends HTML to
' the shared htmlString and adds to noOfglobalErrors. The lists must be loaded before any count or
' check, and the drawing host must exist before CheckAutoCad runs. It ends with a summary message,
' writes the report to a file the user picks or to a default folder, and opens it; any failed
' precondition shows a message and leaves the handler early.
Option Strict On

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Events"

    Private Sub ButtonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStart.Click

        ' Every list is reset to an empty array on each click, so results from an earlier run
        ' never reach this report. The numbered sets 1, 2 and 3 are reported in that order further
        ' down.
        DirList1 = New String() {}
        DirList2 = New String() {}
        DirList3 = New String() {}
        FileList1 = New String() {}
        FileList2 = New String() {}
        FileList3 = New String() {}
        FileListAll1 = New String() {}
        FileListAll2 = New String() {}
        FileListAll3 = New String() {}
        ReportList1 = New String() {}
        ReportList2 = New String() {}
        ReportList3 = New String() {}
        FileListErrors1 = New Integer() {}
        FileListErrors2 = New Integer() {}
        FileListErrors3 = New Integer() {}
        DirListFromFilesystem = New String() {}
        FileListFromFilesystem = New String() {}

        LayerList1 = New String() {}
        LayerList2 = New String() {}
        LayerList3 = New String() {}
        LayerListIni1 = New String() {}
        LayerListIni2 = New String() {}
        LayerListIni3 = New String() {}

        ShowAll = CheckBoxOnlyErrors.Visible And (Not CheckBoxOnlyErrors.Checked)

        isNotCrypt = CheckBoxCrypt.Visible And (Not CheckBoxCrypt.Checked)

        ' The checks add to this counter, and the closing summary branches on whether it is still
        ' zero.
        noOfglobalErrors = 0

        ProgressBar1.Value = 0
        ProgressBar2.Value = 0
        ProgressBar3.Value = 0

        LabelControl.Text = ""

        ' Dir returns an empty string when nothing matches the path, which is how every existence
        ' test in this handler works.
        If Dir(TextBoxIni.Text) = "" Then
            MsgBox("Hittar inte kravspecifikationen " & TextBoxIni.Text & ". Kontrollen avbryts.")
            Exit Sub
        End If

        iniFile = New IniFile(TextBoxIni.Text, Not isNotCrypt)

        If Dir(TextBoxFolder.Text, FileAttribute.Directory) = "" Then
            MsgBox("Hittar inte katalog " & TextBoxFolder.Text & " i filsystemet. Kontrollen avbryts.")
            Exit Sub
        End If

        Dim path As String

        ' List files F1 to F3 are checked only when the folder radio button is unchecked. Each
        ' entry is read relative to the folder that holds the specification, and the run stops at
        ' the first one that is missing.
        If RadioButtonFolder.Checked = False Then
            For n As Integer = 1 To 3
                path = GetDirFromPath(TextBoxIni.Text) & iniFile.GetString("Folders", "F" & n, "")
                If path <> "" Then
                    If Dir(path, FileAttribute.Normal) = "" Then
                        MsgBox("Hittar inte kataloglista " & path & " i kravspecifikationen. Kontrollen avbryts.")
                        Exit Sub
                    End If
                End If
            Next
        End If

        ' A layer list file is checked only when the AutoCad check, the AutoCad.Layers option and
        ' that slot's Allowed flag are all the exact text "True". Its path is also relative to the
        ' specification's folder.
        If iniFile.GetString("Checks", "AutoCad", "False") = "True" Then
            If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
                For n As Integer = 1 To 3
                    If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Allowed.F" & n, "False") = "True" Then
                        path = GetDirFromPath(TextBoxIni.Text) & iniFile.GetString("AutoCad.Layers.Allowed.F" & n, "File", "")
                        If path <> "" Then
                            If Dir(path, FileAttribute.Normal) = "" Then
                                MsgBox("Hittar inte lagerlista " & path & " i kravspecifikationen. Kontrollen avbryts.")
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' Per-user settings live under the ApplicationData folder. Only MaxFilesWarning and
        ' ReportFolder are read from them below.
        Dim settingsfile As New IniFile(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\DWG-kontrollanten\Settings.ini", False)

        ' The License value must decode through SimpleCrypt to an 8-character leading marker, then
        ' checksum digits, "**", length digits, "@@", the header text and a 6-character trailing
        ' marker. Any deviation from that layout aborts the run with the same message.
        Dim companyHeader As String = iniFile.GetString("Report", "License", "")
        If companyHeader = "" Then
            MsgBox("Kravspecifikationen saknar företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
            Exit Sub
        Else
            companyHeader = SimpleCrypt(companyHeader)
            ' InStr is 1-based and finds the first occurrence. The trailing marker therefore
            ' passes only if it first appears at Length-5, which is exactly the last six
            ' characters.
            If InStr(companyHeader, "qp34ng$$") = 1 And InStr(companyHeader, "dsftge") = companyHeader.Length - 5 Then
                companyHeader = companyHeader.Substring(8)

                If InStr(companyHeader, "**") > 0 Then
                    ' Example: after the marker is dropped, the text is "512**5@@Hello" plus the
                    ' trailing marker. InStr of "**" gives 4, so checkstr is "512", and
                    ' Substring(5) drops the five characters "512**".
                    Dim checkstr As String = companyHeader.Substring(0, InStr(companyHeader, "**") - 1)
                    companyHeader = companyHeader.Substring(InStr(companyHeader, "**") + 1)
                    If IsNumeric(checkstr) Then
                        Dim licenseChecksum As Integer = CInt(checkstr)
                        If InStr(companyHeader, "@@") > 0 Then
                            ' Continuing the example, InStr of "@@" gives 2, so lengthstr is "5"
                            ' and Substring(3) leaves "Hello" plus the marker. Cutting the last
                            ' six characters then leaves "Hello".
                            Dim lengthstr As String = companyHeader.Substring(0, InStr(companyHeader, "@@") - 1)
                            companyHeader = companyHeader.Substring(InStr(companyHeader, "@@") + 1)
                            If IsNumeric(lengthstr) Then
                                Dim checklength As Integer = CInt(lengthstr)
                                companyHeader = companyHeader.Substring(0, companyHeader.Length - 6)

                                ' The header is accepted only if it is non-empty, its length
                                ' equals the stated length (5 for "Hello") and Checksum returns
                                ' the stated number (512). The empty Then branch lets a valid
                                ' header fall through.
                                If checklength = companyHeader.Length And licenseChecksum = Checksum(companyHeader) And companyHeader <> "" Then
                                Else
                                    MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                                    Exit Sub
                                End If
                            Else
                                MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                                Exit Sub
                            End If
                        Else
                            MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                            Exit Sub
                        End If
                    Else
                        MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                        Exit Sub
                    End If
                Else
                    MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                    Exit Sub
                End If
            Else
                MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                Exit Sub
            End If
        End If

        ' The report is built as one string. Text that comes from the specification, the form or
        ' file names is HTML-encoded before it goes in, while the ReportList fragments added later
        ' go in as they are.
        htmlString = "<HTML><HEAD>"
        htmlString &= "<STYLE TYPE=""text/css""><!--body{font-family: Century Gothic; font-size: 10pt;}---></STYLE>"
        htmlString &= "<STYLE TYPE=""text/css""><!--table{border-style: solid; border-width: 1px; border-color: gray; border-collapse: collapse}---></STYLE>"
        htmlString &= "<STYLE TYPE=""text/css""><!--table.inv{border-style: solid; border-width: 0px; border-color: gray; border-collapse: collapse}---></STYLE>"
        htmlString &= "<STYLE TYPE=""text/css""><!--td.wide{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 558px}---></STYLE>"
        htmlString &= "<STYLE TYPE=""text/css""><!--td.wmiddle{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 500px; vertical-align: top}---></STYLE>"
        htmlString &= "<STYLE TYPE=""text/css""><!--td.nmiddle{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 200px; vertical-align: top}---></STYLE>"
        htmlString &= "<STYLE TYPE=""text/css""><!--td.narrow{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 100px}---></STYLE>"
        htmlString &= "<STYLE TYPE=""text/css""><!--td.mini{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 40px}---></STYLE>"
        htmlString &= "<TITLE>Rapport från DWG-kontrollanten " & Format(Now, "yyyy-MM-dd") & " (version " & My.Application.Info.Version.ToString & ")</TITLE></HEAD>"
        htmlString &= "<BODY>"
        htmlString &= "<H2>Rapport från DWG-kontrollanten (version " & My.Application.Info.Version.ToString & ", för DWG-filer upp till och med filversion 2013)</H2>"
        htmlString &= "<H3><i><font color=blue>" & System.Net.WebUtility.HtmlEncode(companyHeader) & "</font></i></H3>"
        htmlString &= "<table class=""inv"">"
        htmlString &= "<tr><td><H3>Beställare:<br>Projekt:<br>Toppkatalog:&nbsp;&nbsp;<br>Datum:</H3></td>"
        htmlString &= "<td><H3>"
        htmlString &= System.Net.WebUtility.HtmlEncode(iniFile.GetString("Report", "Label", "")) & "<br>"
        ' With no project name, the last path segment of the folder is used, so "C:\Proj\Hus1"
        ' gives "Hus1". A trailing separator gives an empty name.
        If TextBoxProject.Text.Trim() <> "" Then
            htmlString &= System.Net.WebUtility.HtmlEncode(TextBoxProject.Text) & "<br>"
        Else
            htmlString &= System.Net.WebUtility.HtmlEncode(TextBoxFolder.Text.Substring(TextBoxFolder.Text.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)) & "<br>"
        End If
        htmlString &= System.Net.WebUtility.HtmlEncode(TextBoxFolder.Text) & "<br>"
        htmlString &= Format(Now, "yyyy-MM-dd HH:mm:ss")
        htmlString &= "</H3></td></tr></table>"

        ' In whole-tree mode selectedcheck stays 0. In single-folder mode it is the first
        ' character of the selected combo item read as a number, so an item starting with "2"
        ' gives 2.
        Dim selectedcheck As Integer = 0
        Dim selectedtext As String

        If RadioButtonFolder.Checked Then
            If ComboBoxCheck.SelectedIndex < 0 Then
                MsgBox("Du måste välja en kontroll i listan. Kontrollen avbryts.")
                Exit Sub
            End If
            selectedtext = CStr(ComboBoxCheck.Items(ComboBoxCheck.SelectedIndex))
            selectedcheck = CInt(selectedtext.Substring(0, 1))
        End If

        ' This fills the FileListAll, FileList and directory arrays that the file-count warning
        ' and every check below rely on.
        LoadFoldersAndFiles(TextBoxFolder.Text, RadioButtonFolder.Checked, selectedcheck)

        ' The setting defaults to 100. With 60, 30 and 20 files in the three lists the total is
        ' 110, so the user must confirm with OK or the run stops.
        Dim maxFilesWarning As Integer = CInt(settingsfile.GetString("Settings", "MaxFilesWarning", "100"))

        If FileListAll1.Length + FileListAll2.Length + FileListAll3.Length > maxFilesWarning Then
            If MsgBox("Antal filer som kommer att kontrolleras är " & (FileListAll1.Length + FileListAll2.Length + FileListAll3.Length) & ". Det ta kan ta lång tid och belasta datorn. Vill du fortsätta?", MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
                ProgressBar1.Value = 0
                Exit Sub
            End If
        End If

        ' The folder check runs only in whole-tree mode. Each PerformStep followed by minus one
        ' and plus one leaves the bar at the value of a single step.
        If iniFile.GetString("Checks", "Folders", "False") = "True" And RadioButtonFolder.Checked = False Then
            ProgressBar1.PerformStep()
            ProgressBar1.Value -= 1
            ProgressBar1.Value += 1
            ProgressBar1.PerformStep()
            ProgressBar1.Value -= 1
            ProgressBar1.Value += 1

            htmlString &= "<H3><u>Kontroll av katalogstruktur:</u></H3>"
            Dim found As Boolean = False
            ' If found is still False after CheckFolders, no matching folder was seen, and the run
            ' is abandoned before any file checks.
            CheckFolders(TextBoxFolder.Text, found)
            If found = False Then
                MsgBox("Ingen katalog som matchar kravspecifikationen och toppkatalogen kunde hittas. Kontrollera att du har valt rätt toppkatalog/kravspecifikation. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                Exit Sub
            End If

            ProgressBar1.PerformStep()
            ProgressBar1.Value -= 1
            ProgressBar1.Value += 1

            ' The one-second pause blocks the UI thread. Refresh and DoEvents then repaint the bar
            ' before the next check starts.
            System.Threading.Thread.Sleep(1000)
            ProgressBar1.Refresh()
            Application.DoEvents()

        ElseIf RadioButtonFolder.Checked AndAlso (iniFile.GetString("Checks", "Files", "False") = "False" And iniFile.GetString("Checks", "AutoCad", "False") = "False") Then
            ' This is reached only in single-folder mode, where the folder check never runs.
            ' Without file-name or content checks, nothing would be left to do.
            MsgBox("Enligt kravspecifikationen ska inte kontroll på filnamn eller filinnehåll utföras. Kontrollen avbryts.")
            Exit Sub
        End If

        If iniFile.GetString("Checks", "Files", "False") = "True" Then
            ProgressBar2.PerformStep()
            ProgressBar2.Value -= 1
            ProgressBar2.Value += 1

            ' An empty set of lists stops the run here instead of producing a file-name section
            ' with nothing in it.
            If FileListAll1.Length + FileListAll2.Length + FileListAll3.Length = 0 Then
                MsgBox("Hittade ingen fil att kontrollera namn på. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                ProgressBar2.Value = 0
                Exit Sub
            End If

            htmlString &= "<H3><u>Kontroll av filnamn:</u></H3>"

            CheckFiles(TextBoxFolder.Text, RadioButtonFolder.Checked, selectedcheck)

            ProgressBar2.PerformStep()
            ProgressBar2.Value -= 1
            ProgressBar2.Value += 1

            System.Threading.Thread.Sleep(1000)
            ProgressBar2.Refresh()
            Application.DoEvents()
        End If

        Dim i As Integer = 0
        Dim j As Integer
        If iniFile.GetString("Checks", "AutoCad", "False") = "True" Then
            If FileListAll1.Length + FileListAll2.Length + FileListAll3.Length = 0 Then
                MsgBox("Hittade ingen fil att kontrollera innehåll på. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                ProgressBar2.Value = 0
                Exit Sub
            End If

            htmlString &= "<a name=""Kontroll""></a><H3><u>Kontroll av filinnehåll:</u></H3>"

            ' odaHost and odaApp are shared fields that CheckAutoCad uses. If the COM object
            ' cannot be created, the run stops before the content check.
            Try
                odaHost = New TeighaX.OdaHostAppClass
                odaApp = odaHost.Application
            Catch ex As Exception
                MsgBox("Kunde inte skapa objekt för kontroll av filinnehåll. Det kan krävas en ominstallation för att DWG-kontrollanten ska fungera. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                ProgressBar2.Value = 0
                Exit Sub
            End Try

            CheckAutoCad()

            ' The drawing application is shut down once CheckAutoCad returns.
            odaApp.Quit()

            ' Rows are numbered straight across the three lists. With three files in list 1 and
            ' two in list 2, the rows are 1 to 3 and then 4 and 5. Each FileListErrors array is
            ' indexed in step with its FileListAll array, and each name links to "#" plus the
            ' encoded file name.
            htmlString &= "<table><th>Nr</th><th>Fil</th><th>Antal fel</th>"
            j = 0
            For i = 0 To FileListAll1.Length - 1
                htmlString &= "<tr><td class=""mini"" align=middle>" & (i + 1) & "<td class=""wide""><a href=""#" & System.Net.WebUtility.HtmlEncode(FileListAll1(i)) & """>" & System.Net.WebUtility.HtmlEncode(FileListAll1(i)) & "</a></td><td class=""narrow"" align=middle>" & FileListErrors1(i) & "</td></tr>"
                j = i + 1
            Next
            For i = 0 To FileListAll2.Length - 1
                j += 1
                htmlString &= "<tr><td class=""mini"" align=middle>" & j & "<td class=""wide""><a href=""#" & System.Net.WebUtility.HtmlEncode(FileListAll2(i)) & """>" & System.Net.WebUtility.HtmlEncode(FileListAll2(i)) & "</a></td><td class=""narrow"" align=middle>" & FileListErrors2(i) & "</td></tr>"
            Next
            For i = 0 To FileListAll3.Length - 1
                j += 1
                htmlString &= "<tr><td class=""mini"" align=middle>" & j & "<td class=""wide""><a href=""#" & System.Net.WebUtility.HtmlEncode(FileListAll3(i)) & """>" & System.Net.WebUtility.HtmlEncode(FileListAll3(i)) & "</a></td><td class=""narrow"" align=middle>" & FileListErrors3(i) & "</td></tr>"
            Next
            htmlString &= "</table><br>"

            ' The per-file fragments are appended in list order 1, 2, 3, after the summary table.
            For i = 0 To ReportList1.Length - 1
                htmlString &= ReportList1(i)
            Next
            For i = 0 To ReportList2.Length - 1
                htmlString &= ReportList2(i)
            Next
            For i = 0 To ReportList3.Length - 1
                htmlString &= ReportList3(i)
            Next

            ProgressBar3.Value = 100
        End If

        htmlString &= "</BODY></HTML>"

        Dim outstring As String

        ' The wording depends on which checks the specification enables. File counts come from the
        ' FileList arrays, while the FileListAll arrays are used only for the summary table.
        ' Directories are counted only in whole-tree mode with the folder check on. If no check is
        ' enabled, the run ends here and no report is written.
        If noOfglobalErrors = 0 Then

            If iniFile.GetString("Checks", "Folders", "False") = "True" And (iniFile.GetString("Checks", "Files", "False") = "True" Or iniFile.GetString("Checks", "AutoCad", "False") = "True") Then
                If RadioButtonFolder.Checked Then
                    outstring = "Inga fel kunde hittas på totalt " & (FileList1.Length + FileList2.Length + FileList3.Length) & " fil(er)."
                Else
                    outstring = "Inga fel kunde hittas på totalt " & (FileList1.Length + FileList2.Length + FileList3.Length) & " fil(er) och " & (DirListFromFilesystem.Length) & " katalog(er)."
                End If
            ElseIf iniFile.GetString("Checks", "Folders", "False") <> "True" And (iniFile.GetString("Checks", "Files", "False") = "True" Or iniFile.GetString("Checks", "AutoCad", "False") = "True") Then
                outstring = "Inga fel kunde hittas på totalt " & (FileList1.Length + FileList2.Length + FileList3.Length) & " fil(er)."
            ElseIf iniFile.GetString("Checks", "Folders", "False") = "True" And iniFile.GetString("Checks", "Files", "False") <> "True" And iniFile.GetString("Checks", "AutoCad", "False") <> "True" Then
                outstring = "Inga fel kunde hittas på totalt " & DirListFromFilesystem.Length & " katalog(er)."
            Else
                MsgBox("Enligt kravspecifikationen ska ingen kontroll utföras. Kontrollen avbryts.")
                Exit Sub
            End If

        Else

            ' These branches mirror the error-free ones above, with the error count put in front
            ' of the message.
            If iniFile.GetString("Checks", "Folders", "False") = "True" And (iniFile.GetString("Checks", "Files", "False") = "True" Or iniFile.GetString("Checks", "AutoCad", "False") = "True") Then
                If RadioButtonFolder.Checked Then
                    outstring = noOfglobalErrors & " fel kunde hittas på totalt " & (FileList1.Length + FileList2.Length + FileList3.Length) & " fil(er)."
                Else
                    outstring = noOfglobalErrors & " fel kunde hittas på totalt " & (FileList1.Length + FileList2.Length + FileList3.Length) & " fil(er) och " & DirListFromFilesystem.Length & " katalog(er)."
                End If
            ElseIf iniFile.GetString("Checks", "Folders", "False") <> "True" And (iniFile.GetString("Checks", "Files", "False") = "True" Or iniFile.GetString("Checks", "AutoCad", "False") = "True") Then
                outstring = noOfglobalErrors & " fel kunde hittas på totalt " & (FileList1.Length + FileList2.Length + FileList3.Length) & " fil(er)."
            ElseIf iniFile.GetString("Checks", "Folders", "False") = "True" And iniFile.GetString("Checks", "Files", "False") <> "True" And iniFile.GetString("Checks", "AutoCad", "False") <> "True" Then
                outstring = noOfglobalErrors & " fel kunde hittas på totalt " & DirListFromFilesystem.Length & " katalog(er)."
            Else
                MsgBox("Enligt kravspecifikationen ska ingen kontroll utföras. Kontrollen avbryts.")
                Exit Sub
            End If

        End If

        MsgBox(outstring)
        FormReport.ShowDialog()
        ' Cancel ends the run without saving. OK saves under an automatic name, and any other
        ' result goes to the save dialog.
        If FormReport.DialogResult = DialogResult.Cancel Then Exit Sub

        Dim report As String
        Dim folder As String
        Dim fileNow As Date = Now
        If FormReport.DialogResult = DialogResult.OK Then
            folder = settingsfile.GetString("Settings", "ReportFolder", "")
            ' An empty ReportFolder setting falls back to c:\temp.
            If folder = "" Then
                folder = "c:\temp"
            End If
            ' "HH" is the 24-hour clock, so 14:05:09 gives "-140509". FileMode.Create below
            ' replaces an existing file of that name.
            report = System.IO.Path.Combine(folder, Format(fileNow, "yyMMdd-HHmmss") & ".html")
        Else
            If SaveFileDialog2.ShowDialog() <> DialogResult.OK Then Exit Sub
            folder = GetDirFromPath(SaveFileDialog2.FileName)
            report = SaveFileDialog2.FileName
        End If

        ' The target folder is created when it is missing. A trailing backslash is then added so
        ' that the image file names can be appended directly.
        If Dir(folder, FileAttribute.Directory) = "" Then
            MkDir(folder)
        End If
        If folder.Substring(folder.Length - 1) <> "\" Then folder &= "\"

        ' Each image is copied from the program's folder only when a file of that name is not
        ' already in the report folder, so existing copies are kept.
        If Dir(folder & "ok.gif", FileAttribute.Normal) = "" Then
            FileCopy(GetDirFromPath(Application.ExecutablePath) & "ok.gif", folder & "ok.gif")
        End If
        If Dir(folder & "cancel.gif", FileAttribute.Normal) = "" Then
            FileCopy(GetDirFromPath(Application.ExecutablePath) & "cancel.gif", folder & "cancel.gif")
        End If
        If Dir(folder & "upArrow.gif", FileAttribute.Normal) = "" Then
            FileCopy(GetDirFromPath(Application.ExecutablePath) & "upArrow.gif", folder & "upArrow.gif")
        End If

        ' FileMode.Create replaces an existing report of the same name. Closing the StreamWriter
        ' flushes its buffer and closes fs as well, so the later fs.Close has nothing left to do.
        Dim fs As New System.IO.FileStream(report, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
        sw.WriteLine(htmlString)
        sw.Close()
        fs.Close()

        ' Opens the report with whatever program the desktop associates with .html: on Unix through
        ' xdg-open (Mono's shell execute cannot open a document), elsewhere through Windows.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", """" & report & """")
        Else
            Process.Start(report)
        End If

    End Sub

#End Region

End Class
