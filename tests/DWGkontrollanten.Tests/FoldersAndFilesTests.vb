Imports System.IO
Imports Xunit

''' <summary>The folder-structure check and the file-name check, on a tree made with this platform's paths.</summary>
Public Class FoldersAndFilesTests

    ''' <summary>
    ''' Two folder groups come from list files beside the rules, and group 3 has no list. Each
    ''' group's Filename pattern judges its files, Description labels a failure, and Files.Doubles
    ''' turns on the duplicate-name check.
    ''' </summary>
    Private Const Rules As String = "[Folders]
F1=list1.txt
F2=list2.txt
[Files]
Files.Name.F1=True
Files.Name.F2=True
Files.Name.F3=True
Files.Doubles=True
[Files.Name.F1]
Filename=^A-\d+\.dwg$
Description=Planritning
[Files.Name.F2]
Filename=^S-\d+\.dwg$
Description=Sektion
[Files.Name.F3]
Filename=^D-\d+\.dwg$
Description=Detalj"

    ''' <summary>
    ''' A top folder with the rules and list files beside it: Ritn/Plan and Ritn/Old make group 1,
    ''' Ritn/Sektion group 2, and Other is not approved.
    ''' </summary>
    Private Shared Function Tree(ByRef rulesFile As String) As String
        Dim top As String = NewFolder()
        rulesFile = WriteFile(top, "rules.ini", Rules)
        ' List entries are newline-separated paths under the top folder, with slashes at both
        ' ends. Ritn/Old joins Ritn/Plan in group 1, so A-101.dwg exists twice in one group.
        WriteFile(top, "list1.txt", "/Ritn/Plan/" & vbLf & "/Ritn/Old/")
        WriteFile(top, "list2.txt", "/Ritn/Sektion/")
        ' The files are empty because only their names and folders matter. Each bad.dwg fails its
        ' group's pattern, and stray.dwg lies outside every listed folder.
        For Each file In {"Ritn/Plan/A-101.dwg", "Ritn/Plan/bad.dwg", "Ritn/Old/A-101.dwg", "Ritn/Sektion/S-1.dwg", "Ritn/Sektion/bad.dwg", "Other/stray.dwg"}
            WriteFile(top, file, "")
        Next
        Return top
    End Function

    <Fact>
    Public Sub FolderCheck_ReportsFoldersNotApproved()
        Dim rulesFile As String = Nothing
        Dim top As String = Tree(rulesFile)
        Using form = Checker(rulesFile)
            ' The arguments are the top folder, False for whole-tree mode and 0 for no single
            ' chosen group.
            Run(form, "LoadFoldersAndFiles", top, False, 0)
            ' The array is passed as is, so the method's second, by-reference parameter is written
            ' back into args(1).
            Dim args() As Object = {top, False}
            Run(form, "CheckFolders", args)
            Assert.True(CBool(args(1)))
            ' The count is 1 because only Other is reported. Ritn, which holds approved folders,
            ' is not reported.
            Assert.Equal(1, GetField(form, "noOfglobalErrors"))
            Assert.Equal("<b>Katalogkontroll genomförd. Kataloger som inte är godkända:</b><br><font color=red><img src=cancel.gif>" & top & "/Other/</font><br><br>", GetField(form, "htmlString"))
        End Using

        Dim elsewhere As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(elsewhere, "Misc"))
        Using form = Checker(rulesFile)
            ' This tree holds none of the listed folders, only Misc, and the flag still comes back
            ' False.
            Run(form, "LoadFoldersAndFiles", elsewhere, False, 0)
            Dim args() As Object = {elsewhere, False}
            Run(form, "CheckFolders", args)
            Assert.False(CBool(args(1)))
        End Using
    End Sub

    <Fact>
    Public Sub FileNameCheck_PatternsDuplicatesAndUnapprovedFolders()
        Dim rulesFile As String = Nothing
        Dim top As String = Tree(rulesFile)
        Using form = Checker(rulesFile)
            Run(form, "LoadFoldersAndFiles", top, False, 0)
            ' As in every test here, CheckFiles runs after LoadFoldersAndFiles on the same folder,
            ' mode and group.
            Run(form, "CheckFiles", top, False, 0)
            Dim html As String = CStr(GetField(form, "htmlString"))
            ' A name that fails its pattern is reported with its group's Description in
            ' parentheses.
            Assert.Contains(top & "/Ritn/Plan/bad.dwg (Planritning)", html)
            Assert.Contains(top & "/Ritn/Sektion/bad.dwg (Sektion)", html)
            Assert.Contains("OBS! Filer i ej godkända kataloger. Dessa kontrolleras ej vidare:</b><br><font color=red><img src=cancel.gif>" & top & "/Other/stray.dwg</font>", html)
            ' Cutting the report at the duplicate heading keeps these two names from matching the
            ' pattern errors above. A-101.dwg repeats within group 1, and bad.dwg repeats across
            ' groups 1 and 2.
            Dim doubles As String = html.Substring(html.IndexOf("Dubletter finns"))
            Assert.Contains("<img src=cancel.gif>A-101.dwg<", doubles)
            Assert.Contains("<img src=cancel.gif>bad.dwg<", doubles)
            ' Five is two pattern failures, plus the stray file, plus two duplicated names.
            Assert.Equal(5, GetField(form, "noOfglobalErrors"))
        End Using

        ' Lists that share folders hold more entries than the disk has files; the stray file is
        ' still found.
        WriteFile(top, "list2.txt", "/Ritn/Sektion/" & vbLf & "/Ritn/Plan/" & vbLf & "/Ritn/Old/")
        Using form = Checker(rulesFile)
            Run(form, "LoadFoldersAndFiles", top, False, 0)
            Run(form, "CheckFiles", top, False, 0)
            Assert.Contains("<img src=cancel.gif>" & top & "/Other/stray.dwg</font>", CStr(GetField(form, "htmlString")))
        End Using
    End Sub

    ''' <summary>Folder mode with check 3 chosen: the folder's files go to group 3 alone, judged by Files.Name.F3.</summary>
    <Fact>
    Public Sub FolderMode_LoadsAndChecksOnlyTheChosenGroup()
        Dim rulesFile As String = Nothing
        ' The chosen folder is Ritn/Plan itself, not the top of the tree.
        Dim folder As String = Path.Combine(Tree(rulesFile), "Ritn", "Plan")
        Using form = Checker(rulesFile)
            Run(form, "LoadFoldersAndFiles", folder, True, 3)
            Run(form, "CheckFiles", folder, True, 3)
            Assert.Empty(CType(GetField(form, "FileList1"), String()))
            ' The names are sorted because the order of files on disk is not fixed.
            Assert.Equal({"A-101.dwg", "bad.dwg"}, CType(GetField(form, "FileList3"), String()).OrderBy(Function(f) f))
            Dim html As String = CStr(GetField(form, "htmlString"))
            ' Under group 3's D pattern, even A-101.dwg fails, though group 1 would accept it.
            Assert.Contains(folder & "/A-101.dwg (Detalj)", html)
            Assert.Contains(folder & "/bad.dwg (Detalj)", html)
            Assert.DoesNotContain("Planritning", html)
            ' Only one folder is loaded, so no duplicates arise and the count is just the two
            ' pattern failures.
            Assert.Equal(2, GetField(form, "noOfglobalErrors"))
        End Using
    End Sub
End Class
