' A Windows form that restores its user settings from Settings.ini in the roaming application-data
' folder on load and writes them back on close. From a rules ini file and a chosen top folder it
' fills per-group lists, numbered 1 to 3, of expected folders, the DWG files in them and allowed
' layer names, for later checks against the file system. LoadFoldersAndFiles fills the folder and
' file lists, DirSearch collects the real folders into DirListFromFilesystem, and CheckFolders and
' CheckFiles step the progress bars around the comparison routines. Those routines and
' LoadLayersFromFile read the class-level iniFile, so it has to refer to the rules file before
' they run. Every list grows by one element per append through ReDim Preserve.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Dir with the Directory attribute returns "" when the folder is absent, so the folder is
        ' created here and Settings.ini can be written there on close.
        If Dir(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\DWG-kontrollanten", FileAttribute.Directory) = "" Then
            MkDir(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\DWG-kontrollanten")
        End If
        ' The settings file is opened with False as the second argument, while the rules file in
        ' RadioButtonFolder_CheckedChanged gets a value that depends on the crypt checkbox.
        Dim iniFile As New IniFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\DWG-kontrollanten\Settings.ini", False)
        With iniFile
            ' Booleans are stored as the Boolean.ToString strings "True" and "False". A missing
            ' key falls back to "False", so the crypt controls stay hidden unless Show is exactly
            ' "True".
            CheckBoxCrypt.Visible = .GetString("Settings", "Show", False.ToString) = True.ToString
            ButtonCrypt.Visible = CheckBoxCrypt.Visible
            If CheckBoxCrypt.Visible Then
                ' Crypt is only read while the checkbox is visible; when hidden, Checked keeps its
                ' designer value.
                CheckBoxCrypt.Checked = .GetString("Settings", "Crypt", False.ToString) = True.ToString
            End If
            TextBoxFolder.Text = .GetString("Settings", "Folder", "")
            TextBoxIni.Text = .GetString("Settings", "Inifile", "")
            TextBoxProject.Text = .GetString("Settings", "Project", "")
            ' TextBoxIni was already restored above, which matters because the handler called
            ' below opens that path to fill the combo box.
            RadioButtonFolder.Checked = .GetString("Settings", "JustFolder", False.ToString) = True.ToString
            If RadioButtonFolder.Checked Then
                RadioButtonFolder_CheckedChanged(RadioButtonFolder, New EventArgs)
            End If
            ' OnlyErrors follows the same Show switch as the crypt controls.
            CheckBoxOnlyErrors.Visible = .GetString("Settings", "Show", False.ToString) = True.ToString
            If CheckBoxOnlyErrors.Visible Then
                CheckBoxOnlyErrors.Checked = .GetString("Settings", "OnlyErrors", False.ToString) = True.ToString
            End If
        End With
        ' Runs after the text boxes are restored, so the Start button reflects the loaded paths.
        EnableControls()
        ' Sizes the form to end 80 pixels below the Close button.
        Height = ButtonClose.Top + 80
    End Sub

    ''' <summary>
    ''' Crypt and OnlyErrors are written only while their checkboxes are visible, so hidden options
    ''' keep whatever the file already holds. Show is never written in this code, so it changes only
    ''' when the file is edited.
    ''' </summary>
    Private Sub FormMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim iniFile As New IniFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\DWG-kontrollanten\Settings.ini", False)
        With iniFile
            .WriteString("Settings", "Folder", TextBoxFolder.Text)
            .WriteString("Settings", "Inifile", TextBoxIni.Text)
            .WriteString("Settings", "Project", TextBoxProject.Text)
            If RadioButtonFolder.Checked Then .WriteString("Settings", "JustFolder", True.ToString) Else .WriteString("Settings", "JustFolder", False.ToString)
            If CheckBoxOnlyErrors.Visible Then
                If CheckBoxOnlyErrors.Checked Then
                    .WriteString("Settings", "OnlyErrors", True.ToString)
                Else
                    .WriteString("Settings", "OnlyErrors", False.ToString)
                End If
            End If
            If CheckBoxCrypt.Visible Then
                If CheckBoxCrypt.Checked Then
                    .WriteString("Settings", "Crypt", True.ToString)
                Else
                    .WriteString("Settings", "Crypt", False.ToString)
                End If
            End If
        End With
    End Sub

    Private Sub ButtonFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFolder.Click
        If TextBoxFolder.Text <> "" Then FolderBrowserDialog1.SelectedPath = TextBoxFolder.Text
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Drops one trailing backslash, so choosing a drive root such as "D:\" stores "D:".
            If FolderBrowserDialog1.SelectedPath.LastIndexOf("\") = FolderBrowserDialog1.SelectedPath.Length - 1 Then
                TextBoxFolder.Text = FolderBrowserDialog1.SelectedPath.Substring(0, FolderBrowserDialog1.SelectedPath.Length - 1)
            Else
                TextBoxFolder.Text = FolderBrowserDialog1.SelectedPath
            End If
        End If
    End Sub

    Private Sub ButtonIni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonIni.Click
        ' Starts the dialog in the folder of the current rules file, including its trailing
        ' separator.
        If TextBoxIni.Text <> "" Then OpenFileDialog1.InitialDirectory = GetDirFromPath(TextBoxIni.Text)
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then TextBoxIni.Text = OpenFileDialog1.FileName
    End Sub

    ''' <summary>
    ''' Copies the chosen file line by line to a new file in the system default ANSI encoding,
    ''' transforming each line on the way. Lines starting with the first marker get only their
    ''' 8-character "License=" key passed through SimpleCrypt; lines starting with the second marker
    ''' get a plain "License=" key. In both cases the text from index 8 onward is copied unchanged,
    ''' and every other line goes whole through SimpleCrypt.
    ''' </summary>
    Private Sub ButtonCrypt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCrypt.Click
        Dim sr As System.IO.StreamReader
        Dim sw As System.IO.StreamWriter
        Dim s As String
        If OpenFileDialog2.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Uses OpenFileDialog2's starting folder, not the folder of the file just picked.
            SaveFileDialog1.InitialDirectory = OpenFileDialog2.InitialDirectory
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Dir with the Normal attribute returns the name when the file exists, so an
                ' existing target is never overwritten.
                If Dir(SaveFileDialog1.FileName, FileAttribute.Normal) <> "" Then
                    MsgBox("Filen " & SaveFileDialog1.FileName & " existerar. Du måste ange en ny fil.")
                    Exit Sub
                End If
                sr = New System.IO.StreamReader(OpenFileDialog2.FileName, System.Text.Encoding.Default)
                sw = New System.IO.StreamWriter(SaveFileDialog1.FileName, False, System.Text.Encoding.Default)
                s = sr.ReadLine
                ' ReadLine returns Nothing at end of file, which ends the loop; an empty line is
                ' "" and is still written.
                Do While Not s Is Nothing
                    If InStr(s, "License=ñð") = 1 Then
                        sw.WriteLine(SimpleCrypt("License=") & s.Substring(8))
                    ElseIf InStr(s, "Ìéãåîóå=ñð") = 1 Then
                        sw.WriteLine("License=" & s.Substring(8))
                    Else
                        sw.WriteLine(SimpleCrypt(s))
                    End If
                    s = sr.ReadLine()
                Loop
                sr.Close()
                sw.Close()
                MsgBox("Kryptering/Dekryptering till fil " & SaveFileDialog1.FileName & " är klar!")
            End If
        End If
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Close()
    End Sub

    Private Sub ButtonAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAbout.Click
        FormAbout.ShowDialog()
    End Sub

    Private Sub TextBoxFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFolder.TextChanged
        EnableControls()
    End Sub

    ''' <summary>
    ''' In folder mode the combo box is rebuilt only once the text names an existing file, so typing
    ''' a partial path does not try to open a missing file.
    ''' </summary>
    Private Sub TextBoxIni_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxIni.TextChanged
        EnableControls()
        If RadioButtonFolder.Checked Then
            If TextBoxIni.Text <> "" Then
                If Dir(TextBoxIni.Text, FileAttribute.Normal) <> "" Then
                    RadioButtonFolder_CheckedChanged(RadioButtonFolder, New EventArgs)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the shared isNotCrypt flag, which is True only when the crypt checkbox is visible and
    ''' unchecked. The rules file is opened with the inverse, so a hidden checkbox passes True. When
    ''' folder mode is on, the handler lists each group 1 to 3 that has an F key, labelled with its
    ''' number and its Name key or "F" plus the number. For example, F1 without a name, no F2, and
    ''' F3 named Walls give "1 F1" and "3 Walls".
    ''' </summary>
    Private Sub RadioButtonFolder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonFolder.CheckedChanged
        Dim s As String
        Dim i As Integer
        isNotCrypt = CheckBoxCrypt.Visible And Not CheckBoxCrypt.Checked
        Dim iniFile As New IniFile(TextBoxIni.Text, Not isNotCrypt)
        With iniFile
            If RadioButtonFolder.Checked Then
                ComboBoxCheck.Items.Clear()
                i = 1
                Do While i < 4
                    s = .GetString("Folders", "F" & i, "")
                    If s <> "" Then
                        If .GetString("Folders", "F" & i & ".Name", "") <> "" Then
                            ComboBoxCheck.Items.Add(i & " " & .GetString("Folders", "F" & i & ".Name", ""))
                        Else
                            ComboBoxCheck.Items.Add(i & " F" & i)
                        End If
                    End If
                    i = i + 1
                    s = .GetString("Folders", "F" & i, "")
                Loop
                ComboBoxCheck.Visible = True
                ' Preselects the first listed group; an empty list leaves no selection.
                If ComboBoxCheck.Items.Count > 0 Then ComboBoxCheck.SelectedIndex = 0
            Else
                ComboBoxCheck.Items.Clear()
                ComboBoxCheck.Visible = False
            End If
        End With
    End Sub

    Private Sub EnableControls()
        ' Start needs both the rules file and the top folder; either one empty disables it.
        ButtonStart.Enabled = TextBoxIni.Text <> "" And TextBoxFolder.Text <> ""
    End Sub

    ''' <summary>
    ''' Collects every subfolder under topDir, then advances the bar one step. The value is lowered
    ''' by one and restored, so it ends at the stepped value. FoldersMatching is passed on ByRef, so
    ''' the caller receives what CompareDirlists sets.
    ''' </summary>
    Private Sub CheckFolders(ByVal topDir As String, ByRef FoldersMatching As Boolean)
        DirSearch(topDir)
        ProgressBar1.PerformStep()
        ProgressBar1.Value = ProgressBar1.Value - 1
        ProgressBar1.Value = ProgressBar1.Value + 1
        CompareDirlists(FoldersMatching)
    End Sub

    ''' <summary>
    ''' Steps the second bar before and after the filename check. Duplicates are checked only when
    ''' the rules file has Files.Doubles exactly "True" and the run is not in single-folder mode.
    ''' </summary>
    Private Sub CheckFiles(ByVal topDir As String, ByVal justFolder As Boolean, ByVal ic As Integer)
        ProgressBar2.PerformStep()
        ProgressBar2.Value = ProgressBar2.Value - 1
        ProgressBar2.Value = ProgressBar2.Value + 1
        CheckFilenames(topDir, justFolder, ic)
        ProgressBar2.PerformStep()
        ProgressBar2.Value = ProgressBar2.Value - 1
        ProgressBar2.Value = ProgressBar2.Value + 1
        If iniFile.GetString("Files", "Files.Doubles", "False") = "True" And Not justFolder Then
            CheckFileDoubles()
        End If
    End Sub

    Private Function GetDirFromPath(ByVal path As String) As String
        Try
            ' Keeps the trailing separator: "C:\proj\rules.ini" gives "C:\proj\". With no separator
            ' the result is "".
            GetDirFromPath = path.Substring(0, path.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)
        Catch ex As Exception
            GetDirFromPath = ""
        End Try
    End Function

    ''' <summary>
    ''' For example, "C:\a\b.dwg" gives i = 2 and returns "b.dwg", everything after the last
    ''' separator.
    ''' </summary>
    Private Function GetFileFromPath(ByVal path As String) As String
        Dim s As String
        Dim i As Integer
        Try
            i = path.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            ' With no separator the index is -1 and this Substring throws, so the function returns ""
            ' instead of the whole path.
            s = path.Substring(0, i)
            GetFileFromPath = path.Substring(i + 1, path.Length - i - 1)
        Catch ex As Exception
            GetFileFromPath = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the text after the last dot, so "plan.v2.DWG" gives "DWG". With no dot, Substring(0,
    ''' -1) throws and the result is "".
    ''' </summary>
    Private Function GetExtFromPath(ByVal path As String) As String
        Dim s As String
        Dim i As Integer
        Try
            i = path.LastIndexOf(".")
            s = path.Substring(0, i)
            GetExtFromPath = path.Substring(i + 1, path.Length - i - 1)
        Catch ex As Exception
            GetExtFromPath = ""
        End Try
    End Function

    ''' <summary>
    ''' Walks the tree depth first and appends each folder before its own subfolders. A folder that
    ''' cannot be listed throws inside its own call, so only that subtree is lost and the error is
    ''' swallowed.
    ''' </summary>
    Private Sub DirSearch(ByVal sDir As String)
        Dim d As String
        Try
            For Each d In System.IO.Directory.GetDirectories(sDir)
                ' Reading Length requires the array to exist, possibly empty; on Nothing it throws
                ' and the Catch drops the whole listing.
                ReDim Preserve DirListFromFilesystem(DirListFromFilesystem.Length)
                ' Every folder found is stored with a trailing separator ("\" on Windows).
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = d & System.IO.Path.DirectorySeparatorChar
                DirSearch(d)
            Next
        Catch excpt As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Collects full paths of files whose extension is DWG in any letter case, listing a folder's
    ''' files before descending into its subfolders.
    ''' </summary>
    Private Sub FileSearch(ByVal sDir As String)
        Dim d As String
        Dim f As String
        Try
            For Each f In System.IO.Directory.GetFiles(sDir)
                If UCase(GetExtFromPath(f)) = "DWG" Then
                    ReDim Preserve FileListFromFilesystem(FileListFromFilesystem.Length)
                    FileListFromFilesystem(FileListFromFilesystem.Length - 1) = f
                End If
            Next
            For Each d In System.IO.Directory.GetDirectories(sDir)
                FileSearch(d)
            Next
        Catch excpt As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For each folder of group iList, appends every DWG file directly inside it, without
    ''' subfolders, to four parallel arrays. These are the bare name, the full path, a 0 in
    ''' FileListErrors and an empty report entry, all sharing one index. A folder that is missing or
    ''' unreadable is skipped by its own Try, and iList outside 1 to 3 adds nothing.
    ''' </summary>
    Private Sub LoadFilelist(ByVal iList As Integer)
        Dim f As String
        Dim i As Integer
        If iList = 1 Then
            For i = 0 To DirList1.Length - 1
                Try
                    For Each f In System.IO.Directory.GetFiles(DirList1(i))
                        If UCase(GetExtFromPath(f)) = "DWG" Then
                            ReDim Preserve FileList1(FileList1.Length)
                            FileList1(FileList1.Length - 1) = GetFileFromPath(f)
                            ReDim Preserve FileListAll1(FileListAll1.Length)
                            FileListAll1(FileListAll1.Length - 1) = f
                            ReDim Preserve FileListErrors1(FileListErrors1.Length)
                            FileListErrors1(FileListErrors1.Length - 1) = 0
                            ReDim Preserve ReportList1(ReportList1.Length)
                            ReportList1(ReportList1.Length - 1) = ""
                        End If
                    Next
                Catch excpt As Exception
                End Try
            Next
        End If
        If iList = 2 Then
            For i = 0 To DirList2.Length - 1
                Try
                    For Each f In System.IO.Directory.GetFiles(DirList2(i))
                        If UCase(GetExtFromPath(f)) = "DWG" Then
                            ReDim Preserve FileList2(FileList2.Length)
                            FileList2(FileList2.Length - 1) = GetFileFromPath(f)
                            ReDim Preserve FileListAll2(FileListAll2.Length)
                            FileListAll2(FileListAll2.Length - 1) = f
                            ReDim Preserve FileListErrors2(FileListErrors2.Length)
                            FileListErrors2(FileListErrors2.Length - 1) = 0
                            ReDim Preserve ReportList2(ReportList2.Length)
                            ReportList2(ReportList2.Length - 1) = ""
                        End If
                    Next
                Catch excpt As Exception
                End Try
            Next
        End If
        If iList = 3 Then
            For i = 0 To DirList3.Length - 1
                Try
                    For Each f In System.IO.Directory.GetFiles(DirList3(i))
                        If UCase(GetExtFromPath(f)) = "DWG" Then
                            ReDim Preserve FileList3(FileList3.Length)
                            FileList3(FileList3.Length - 1) = GetFileFromPath(f)
                            ReDim Preserve FileListAll3(FileListAll3.Length)
                            FileListAll3(FileListAll3.Length - 1) = f
                            ReDim Preserve FileListErrors3(FileListErrors3.Length)
                            FileListErrors3(FileListErrors3.Length - 1) = 0
                            ReDim Preserve ReportList3(ReportList3.Length)
                            ReportList3(ReportList3.Length - 1) = ""
                        End If
                    Next
                Catch excpt As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each line of the folder-list file is appended directly to topDir, so lines must be written
    ''' to follow it. With topDir "D:\Proj", the line "\Plans" becomes "D:\Proj\Plans", and an empty
    ''' line yields topDir itself.
    ''' </summary>
    Private Sub LoadDirlist(ByVal FileName As String, ByVal i As Integer, ByVal topDir As String)
        Dim sr As System.IO.StreamReader
        Dim s As String
        sr = New System.IO.StreamReader(FileName, System.Text.Encoding.Default)
        If i = 1 Then
            s = sr.ReadLine
            Do While Not s Is Nothing
                ReDim Preserve DirList1(DirList1.Length)
                DirList1(DirList1.Length - 1) = topDir & s
                s = sr.ReadLine()
            Loop
            sr.Close()
        End If
        If i = 2 Then
            s = sr.ReadLine
            Do While Not s Is Nothing
                ReDim Preserve DirList2(DirList2.Length)
                DirList2(DirList2.Length - 1) = topDir & s
                s = sr.ReadLine()
            Loop
            sr.Close()
        End If
        If i = 3 Then
            s = sr.ReadLine
            Do While Not s Is Nothing
                ReDim Preserve DirList3(DirList3.Length)
                DirList3(DirList3.Length - 1) = topDir & s
                s = sr.ReadLine()
            Loop
            sr.Close()
        End If
    End Sub

    ''' <summary>
    ''' In normal mode, each group with an F key gets its folder-list file resolved against the
    ''' rules file's folder. For example, rules file "C:\cfg\rules.ini" with F2=f2.txt reads
    ''' "C:\cfg\f2.txt". The group's folders are loaded first, then their files.
    ''' </summary>
    Private Sub LoadFoldersAndFiles(ByVal topDir As String, ByVal justFolder As Boolean, ByVal ic As Integer)
        Dim s As String
        Dim i As Integer
        If Not justFolder Then
            i = 1
            Do While i < 4
                s = iniFile.GetString("Folders", "F" & i, "")
                If s <> "" Then
                    s = GetDirFromPath(TextBoxIni.Text) & s
                    LoadDirlist(s, i, topDir)
                    LoadFilelist(i)
                End If
                i = i + 1
                s = iniFile.GetString("Folders", "F" & i, "")
            Loop
        Else
            ' In single-folder mode, ReDim Preserve to index 0 leaves a one-element array whose
            ' element is then overwritten. Group ic and DirListFromFilesystem therefore hold only
            ' topDir, and only DWG files directly inside topDir are listed.
            If ic = 1 Then
                ReDim Preserve DirList1(0)
                DirList1(DirList1.Length - 1) = topDir
                ReDim Preserve DirListFromFilesystem(0)
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = topDir
            ElseIf ic = 2 Then
                ReDim Preserve DirList2(0)
                DirList2(DirList2.Length - 1) = topDir
                ReDim Preserve DirListFromFilesystem(0)
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = topDir
            ElseIf ic = 3 Then
                ReDim Preserve DirList3(0)
                DirList3(DirList3.Length - 1) = topDir
                ReDim Preserve DirListFromFilesystem(0)
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = topDir
            End If
            ' An ic outside 1 to 3 loads no files.
            If ic >= 1 And ic < 4 Then LoadFilelist(ic)
        End If
    End Sub

    ''' <summary>
    ''' For each group whose AutoCad.Layers.Allowed flag is "True", reads the file named by the File
    ''' key of that group's section, resolved against the rules file's folder. Each line is appended
    ''' to that group's layer list.
    ''' </summary>
    Private Sub LoadLayersFromFile()
        Dim i As Integer
        Dim s As String
        Dim J As Integer
        Dim sr As System.IO.StreamReader
        For i = 1 To 3
            If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Allowed.F" & i, "False") = "True" Then
                s = iniFile.GetString("AutoCad.Layers.Allowed.F" & i, "File", "")
                If s <> "" Then
                    s = GetDirFromPath(TextBoxIni.Text) & s
                    sr = New System.IO.StreamReader(s, System.Text.Encoding.Default)
                    s = sr.ReadLine
                    Do While Not s Is Nothing
                        If Trim(s) <> "" And Trim(s <> "///") Then
                            ' InStr is 1-based, so J - 1 is the count of characters before the
                            ' "|". For example, "A-WALL|red" gives J = 7 and keeps "A-WALL"; a
                            ' line without "|" is kept whole.
                            J = InStr(s, "|")
                            If J > 0 Then
                                s = s.Substring(0, J - 1)
                            End If
                            If i = 1 Then
                                ReDim Preserve LayerList1(LayerList1.Length)
                                LayerList1(LayerList1.Length - 1) = s
                            ElseIf i = 2 Then
                                ReDim Preserve LayerList2(LayerList2.Length)
                                LayerList2(LayerList2.Length - 1) = s
                            ElseIf i = 3 Then
                                ReDim Preserve LayerList3(LayerList3.Length)
                                LayerList3(LayerList3.Length - 1) = s
                            End If
                        End If
                        s = sr.ReadLine()
                    Loop
                    sr.Close()
                End If
            End If
        Next
    End Sub

End Class
