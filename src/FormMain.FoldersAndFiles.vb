' Checks a project's folders and files against the approved lists and ini-file rules, and appends
' the results as Swedish HTML to htmlString while adding every failure to noOfglobalErrors. Most
' checks work on three parallel groups: DirList1-3 for folders, and FileList1-3 with
' FileListAll1-3 for files, where the same index in FileListN and FileListAllN refers to one file.
' Each check prints its red header only before its first failure, and prints a green summary only
' when ShowAll is set and nothing failed. The HTML sections appear in the order the caller runs
' the checks. iniFile supplies each group's switches, layer names, filename patterns and
' descriptions.
Imports System.Text.RegularExpressions

Partial Public Class FormMain
    Inherits Form



    ' själva kontrollen

    Private Sub LoadLayersFromIni()
        Dim i As Integer
        Dim s As String
        Dim s1 As String
        ' For each group 1 to 3 whose switch is "True", appends numbered keys from that group's
        ' own section to LayerListIni1, 2 or 3. Reading stops at the first missing or empty key.
        ' The arrays must already exist, even if empty, because .Length on Nothing throws.
        For i = 1 To 3

            s = iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Mandatory.F" & i, "False")
            If s = "True" Then
                If i = 1 Then
                    ' The key is the array's current length plus one. With an empty array the keys
                    ' read are "1", "2", ... and stop at the first gap. With an array that already
                    ' holds two entries, reading starts at "3".
                    s1 = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, LayerListIni1.Length + 1, "")
                    While s1 <> ""
                        ' ReDim to an upper bound equal to the old length grows the array by
                        ' exactly one slot, which the next line fills.
                        ReDim Preserve LayerListIni1(LayerListIni1.Length)
                        LayerListIni1(LayerListIni1.Length - 1) = s1
                        s1 = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, LayerListIni1.Length + 1, "")
                    End While
                End If

                If i = 2 Then
                    s1 = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, LayerListIni2.Length + 1, "")
                    While s1 <> ""
                        ReDim Preserve LayerListIni2(LayerListIni2.Length)
                        LayerListIni2(LayerListIni2.Length - 1) = s1
                        s1 = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, LayerListIni2.Length + 1, "")
                    End While
                End If

                If i = 3 Then
                    s1 = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, LayerListIni3.Length + 1, "")
                    While s1 <> ""
                        ReDim Preserve LayerListIni3(LayerListIni3.Length)
                        LayerListIni3(LayerListIni3.Length - 1) = s1
                        s1 = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, LayerListIni3.Length + 1, "")
                    End While
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Reports every folder found on disk that no entry in DirList1-3 begins with. FoldersMatching
    ''' is set True when at least one folder matched. It is never set False here, so the caller's
    ''' starting value survives when none match.
    ''' </summary>
    Private Sub CompareDirlists(ByRef FoldersMatching As Boolean)


        Dim FoundMatch As Boolean
        Dim i, j As Integer
        Dim errcount As Integer = 0

        For i = 0 To DirListFromFilesystem.Length - 1
            FoundMatch = False
            For j = 0 To DirList1.Length - 1
                ' InStr returns 1 only when the disk folder appears at the very start of the list
                ' entry, ignoring case. For example, the disk folder "C:\P\Ritn" matches the
                ' approved entry "c:\p\ritn\el", so any approved prefix counts as approval.
                If InStr(DirList1(j), DirListFromFilesystem(i), vbTextCompare) = 1 Then
                    FoundMatch = True
                    Exit For
                End If
            Next

            If Not FoundMatch Then
                For j = 0 To DirList2.Length - 1
                    If InStr(DirList2(j), DirListFromFilesystem(i), vbTextCompare) = 1 Then
                        FoundMatch = True
                        Exit For
                    End If
                Next
            End If

            If Not FoundMatch Then
                For j = 0 To DirList3.Length - 1
                    If InStr(DirList3(j), DirListFromFilesystem(i), vbTextCompare) = 1 Then
                        FoundMatch = True
                        Exit For
                    End If
                Next
            End If

            If Not FoundMatch Then

                ' errcount doubles as a first-failure flag, so the header is written once, just
                ' before the first rejected folder.
                If errcount = 0 Then
                    htmlString &= "<b>Katalogkontroll genomförd. Kataloger som inte är godkända:</b>"
                End If


                htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & DirListFromFilesystem(i) & "</font>"
                errcount += 1
            Else
                FoldersMatching = True
            End If

        Next

        If errcount = 0 Then
            If ShowAll Then
                htmlString &= "<b>Katalogkontroll genomförd.</b><br>"
                ' With no folders on disk, this branch still runs and reports "Samtliga 0
                ' kataloger".
                htmlString = htmlString & "<font color=green><img src=ok.gif>Samtliga " & DirListFromFilesystem.Length & " kataloger är godkända.</font>"
                htmlString &= "<br><br>"
            End If
        Else
            htmlString &= "<br><br>"
        End If

        noOfglobalErrors += errcount

    End Sub

    ''' <summary>
    ''' Checks file names against each enabled group's regex. When justFolder is False, it also
    ''' reports files on disk under topDir that appear in none of the approved file lists. With
    ''' justFolder True, only group ic is checked and the disk scan is skipped.
    ''' </summary>
    Private Sub CheckFilenames(ByVal topDir As String, ByVal justFolder As Boolean, ByVal ic As Integer)

        Dim errcount As Integer = 0

        Dim i, j As Integer
        Dim str, Filename As String
        Dim regexObj As Regex

        ' When justFolder is False, the ic test is ignored and the group runs whenever its
        ' "Files.Name.F1" switch is "True". An empty Filename pattern skips the group entirely.
        If ((justFolder And ic = 1) Or Not justFolder) AndAlso iniFile.GetString("Files", "Files.Name.F1", "False") = "True" Then

            Filename = iniFile.GetString("Files.Name.F1", "Filename", "")

            If Filename <> "" Then
                For i = 0 To FileList1.Length - 1
                    ' The pattern is taken as a .NET regular expression and is unanchored unless
                    ' it contains ^ or $, so a partial match passes. An invalid pattern makes the
                    ' Regex constructor throw.
                    regexObj = New Regex(Filename)
                    If Not regexObj.IsMatch(FileList1(i)) Then

                        If errcount = 0 Then
                            htmlString &= "<b>Filnamnskontroll genomförd. Filnamn som inte är godkända:</b>"
                        End If

                        ' The match is tested on FileList1, but the report shows the entry at the
                        ' same index of FileListAll1, so the two arrays must stay parallel.
                        htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & FileListAll1(i)
                        str = iniFile.GetString("Files.Name.F1", "Description", "")

                        If str <> "" Then
                            htmlString = htmlString & " (" & str & ")"
                        End If

                        htmlString &= "</font>"
                        errcount += 1
                    End If
                Next
            End If

        End If
        If ((justFolder And ic = 2) Or Not justFolder) AndAlso iniFile.GetString("Files", "Files.Name.F2", "False") = "True" Then
            Filename = iniFile.GetString("Files.Name.F2", "Filename", "")

            If Filename <> "" Then

                For i = 0 To FileList2.Length - 1
                    regexObj = New Regex(Filename)
                    If Not regexObj.IsMatch(FileList2(i)) Then
                        If errcount = 0 Then

                            htmlString &= "<b>Filnamnskontroll genomförd. Filnamn som inte är godkända:</b>"
                        End If


                        htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & FileListAll2(i)

                        str = iniFile.GetString("Files.Name.F2", "Description", "")

                        If str <> "" Then
                            htmlString = htmlString & " (" & str & ")"
                        End If

                        htmlString &= "</font>"
                        errcount += 1
                    End If
                Next
            End If
        End If


        If ((justFolder And ic = 3) Or Not justFolder) AndAlso iniFile.GetString("Files", "Files.Name.F3", "False") = "True" Then
            Filename = iniFile.GetString("Files.Name.F3", "Filename", "")

            If Filename <> "" Then

                For i = 0 To FileList3.Length - 1
                    regexObj = New Regex(Filename)
                    If Not regexObj.IsMatch(FileList3(i)) Then
                        If errcount = 0 Then
                            htmlString &= "<b>Filnamnskontroll genomförd. Filnamn som inte är godkända:</b>"
                        End If
                        htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & FileListAll3(i)
                        str = iniFile.GetString("Files.Name.F3", "Description", "")

                        If str <> "" Then
                            htmlString = htmlString & " (" & str & ")"
                        End If

                        htmlString &= "</font>"
                        errcount += 1
                    End If
                Next
            End If
        End If


        If errcount = 0 Then
            If ShowAll Then
                htmlString &= "<b>Filnamnskontroll genomförd.</b><br>"
                ' The count is the total length of all three lists, even when some groups were
                ' disabled or not selected by ic.
                htmlString = htmlString & "<font color=green><img src=ok.gif>Samtliga kontrollerade filer (" & (FileList1.Length + FileList2.Length + FileList3.Length) & ") är godkända.</font>"
                htmlString &= "<br><br>"
            End If
        Else
            htmlString &= "<br><br>"
        End If

        ' Only the name-rule failures are counted here. errcount is then reset so the next section
        ' starts its own header and count.
        noOfglobalErrors += errcount

        ' kontrollera filer som inte finns i godkända kataloger

        errcount = 0

        If Not justFolder Then

            Dim fileOK As Boolean
            ' The comparison below reads FileListFromFilesystem after FileSearch has run for
            ' topDir.
            FileSearch(topDir)

            ' Every file on disk is compared with the three group lists, since the lists may
            ' share entries and their lengths tell nothing.
            If FileListFromFilesystem.Length > 0 Then
                For i = 0 To FileListFromFilesystem.Length - 1
                    fileOK = False
                    For j = 0 To FileListAll1.Length - 1
                        ' Unlike the folder prefix test, StrComp requires the whole string to be
                        ' equal, ignoring case, with returning 0 meaning equal.
                        If StrComp(FileListAll1(j), FileListFromFilesystem(i), vbTextCompare) = 0 Then
                            fileOK = True
                            Exit For
                        End If
                    Next

                    If Not fileOK Then
                        For j = 0 To FileListAll2.Length - 1
                            If StrComp(FileListAll2(j), FileListFromFilesystem(i), vbTextCompare) = 0 Then
                                fileOK = True
                                Exit For
                            End If
                        Next
                    End If

                    If Not fileOK Then
                        For j = 0 To FileListAll3.Length - 1
                            If StrComp(FileListAll3(j), FileListFromFilesystem(i), vbTextCompare) = 0 Then
                                fileOK = True
                                Exit For
                            End If
                        Next
                    End If

                    If Not fileOK Then

                        If errcount = 0 Then
                            htmlString &= "<b>OBS! Filer i ej godkända kataloger. Dessa kontrolleras ej vidare:</b>"
                        End If

                        htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & FileListFromFilesystem(i) & "</font>"
                        errcount += 1

                    End If
                Next
                ' The spacer follows the list only when something was reported. Nothing is printed
                ' when every file is approved.
                If errcount > 0 Then htmlString &= "<br><br>"
            End If

        End If


        ' When justFolder is True, errcount is still zero from the reset, so this adds nothing.
        noOfglobalErrors += errcount

    End Sub

    ''' <summary>
    ''' Reports short names that occur more than once, ignoring case, within a group or across
    ''' groups. Each file is reported at most once from its own position, and a cross-group hit
    ''' counts only when the two FileListAll entries differ.
    ''' </summary>
    Private Sub CheckFileDoubles()

        Dim i, j As Integer
        Dim Filename As String
        Dim FoundMatch As Boolean
        Dim ErrCount As Integer = 0

        For i = 0 To FileList1.Length - 1
            Filename = FileList1(i)
            FoundMatch = False

            ' Only later positions are compared. For {"a.dwg", "A.DWG", "a.dwg"}, index 0 hits
            ' index 1 and index 1 hits index 2, giving two reports for three copies.
            For j = i + 1 To FileList1.Length - 1
                If UCase(Filename) = UCase(FileList1(j)) Then
                    FoundMatch = True
                    If ErrCount = 0 Then
                        htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                    End If
                    htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & Filename & "</font>"
                    ErrCount += 1
                    Exit For
                End If
            Next

            If Not FoundMatch Then
                For j = 0 To FileList2.Length - 1
                    If UCase(Filename) = UCase(FileList2(j)) Then
                        ' The same name in another group counts only if the full entries differ
                        ' after UCase. One identical entry that is listed in both groups is
                        ' therefore not a duplicate.
                        If UCase(FileListAll2(j)) <> UCase(FileListAll1(i)) Then
                            FoundMatch = True
                            If ErrCount = 0 Then
                                htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                            End If
                            htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & Filename & "</font>"
                            ErrCount += 1
                            Exit For
                        End If
                    End If
                Next
            End If

            If Not FoundMatch Then
                For j = 0 To FileList3.Length - 1
                    If UCase(Filename) = UCase(FileList3(j)) Then
                        If UCase(FileListAll3(j)) <> UCase(FileListAll1(i)) Then
                            FoundMatch = True
                            If ErrCount = 0 Then
                                htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                            End If
                            htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & Filename & "</font>"
                            ErrCount += 1
                            Exit For
                        End If
                    End If
                Next
            End If

        Next

        ' Pairs between group 1 and group 2 were already tested from the group 1 side, so group 2
        ' is compared only with its later entries and with group 3.
        For i = 0 To FileList2.Length - 1
            Filename = FileList2(i)
            FoundMatch = False

            For j = i + 1 To FileList2.Length - 1
                If UCase(Filename) = UCase(FileList2(j)) Then
                    FoundMatch = True
                    If ErrCount = 0 Then
                        htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                    End If
                    htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & Filename & "</font>"
                    ErrCount += 1
                    Exit For
                End If
            Next

            If Not FoundMatch Then
                For j = 0 To FileList3.Length - 1
                    If UCase(Filename) = UCase(FileList3(j)) Then
                        If UCase(FileListAll3(j)) <> UCase(FileListAll2(i)) Then
                            FoundMatch = True
                            If ErrCount = 0 Then

                                htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                            End If
                            htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & Filename & "</font>"
                            ErrCount += 1
                            Exit For
                        End If
                    End If
                Next
            End If

        Next

        ' Every cross-group pair involving group 3 has already been tested, so only duplicates
        ' within group 3 remain.
        For i = 0 To FileList3.Length - 1
            Filename = FileList3(i)
            FoundMatch = False

            For j = i + 1 To FileList3.Length - 1
                If UCase(Filename) = UCase(FileList3(j)) Then
                    FoundMatch = True
                    If ErrCount = 0 Then
                        htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                    End If
                    htmlString = htmlString & "<br><font color=red><img src=cancel.gif>" & Filename & "</font>"
                    ErrCount += 1
                    Exit For
                End If
            Next

        Next

        If ErrCount = 0 Then
            If ShowAll Then
                htmlString &= "<b>Dublettkontroll av filer genomförd.</b><br>"
                htmlString = htmlString & "<font color=green><img src=ok.gif>Inga dubletter hittades.</font>"
                htmlString &= "<br><br>"
            End If
        Else
            htmlString &= "<br><br>"
        End If

        ' The total counts reported names, not distinct duplicate sets, as the three-copy example
        ' above shows.
        noOfglobalErrors += ErrCount

    End Sub

End Class
