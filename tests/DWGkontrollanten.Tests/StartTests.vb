Imports System.IO
Imports System.Windows.Forms
Imports DWG_kontrollanten
Imports Xunit

''' <summary>The start, the settings, folder mode, coding, the licence gate, the report choice and About.</summary>
Public Class StartTests

    ''' <summary>Codes a plain rules file with ButtonCrypt_Click; gives the coded file.</summary>
    Private Shared Function Coded(ByVal plain As String) As String
        Dim folder As String = NewFolder()
        Dim codedFile As String = Path.Combine(folder, "coded.ini")
        Using form As New FormMain
            ' Answering gives the dialogs their files in order: plain.ini to the open dialog and
            ' then codedFile to the save dialog.
            Dim messages = Answering(Sub() Run(form, "ButtonCrypt_Click", form.ButtonCrypt, EventArgs.Empty), WriteFile(folder, "plain.ini", plain), codedFile)
            ' The completion message must be the only message shown, so any error box would fail
            ' here.
            Assert.Equal({"Kryptering/Dekryptering till fil " & codedFile & " är klar!"}, messages)
        End Using
        Return codedFile
    End Function

    <Fact>
    Public Sub Start_ReadsSettingsAndWritesThemBackOnClose()
        Dim config As String = NewFolder()
        ' Settings.ini is read and written under XDG_CONFIG_HOME/DWG-kontrollanten, as the check
        ' further down confirms, so a fresh folder keeps the test apart from real settings.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", config)
        Dim settings As String = WriteFile(config, Path.Combine("DWG-kontrollanten", "Settings.ini"),
            "[Settings]" & vbLf & "Show=True" & vbLf & "Crypt=True" & vbLf & "OnlyErrors=True" & vbLf &
            "Folder=/tmp/top" & vbLf & "Inifile=/tmp/rules.ini" & vbLf & "Project=Hus 1" & vbLf & "JustFolder=False")
        Dim form As New FormMain
        ' Showing the form loads Settings.ini. Show=True is what makes the coding and only-errors
        ' controls visible.
        form.Show()
        Assert.True(form.CheckBoxCrypt.Visible And form.ButtonCrypt.Visible And form.CheckBoxOnlyErrors.Visible)
        Assert.True(form.CheckBoxCrypt.Checked And form.CheckBoxOnlyErrors.Checked)
        Assert.Equal("/tmp/top", form.TextBoxFolder.Text)
        Assert.Equal("Hus 1", form.TextBoxProject.Text)
        Assert.True(form.ButtonStart.Enabled)
        form.TextBoxFolder.Text = ""
        ' ButtonStart follows TextBoxFolder, so an empty folder text disables it.
        Assert.False(form.ButtonStart.Enabled)

        form.TextBoxProject.Text = "Hus 2"
        form.CheckBoxOnlyErrors.Checked = False
        ' Closing writes the form's current values back. The cleared folder is stored as an empty
        ' value, and Inifile keeps the value that was read.
        form.Close()
        Dim saved As New IniFile(settings, False)
        Assert.Equal("Hus 2", saved.GetString("Settings", "Project", ""))
        Assert.Equal("False", saved.GetString("Settings", "OnlyErrors", ""))
        Assert.Equal("/tmp/rules.ini", saved.GetString("Settings", "Inifile", ""))
        ' The default "-" tells a key written empty apart from a missing key.
        Assert.Equal("", saved.GetString("Settings", "Folder", "-"))

        ' The first start: no folder and no Settings.ini yet; closing writes them.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
        form = New FormMain
        form.Show()
        ' Without Show=True in the settings, the coding and only-errors controls stay hidden.
        Assert.False(form.CheckBoxCrypt.Visible Or form.CheckBoxOnlyErrors.Visible)
        form.Close()
        Dim written As New IniFile(Path.Combine(Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), "DWG-kontrollanten", "Settings.ini"), False)
        Assert.Equal("False", written.GetString("Settings", "JustFolder", ""))
        ' Getting the default back shows that the first close writes no Crypt key at all.
        Assert.Equal("-", written.GetString("Settings", "Crypt", "-"))
    End Sub

    <Fact>
    Public Sub FolderMode_ListsTheRulesFolderGroups()
        ' F1.Name labels group 1 "Plan". F3 has no name, so its key is used, and the absent F2
        ' gives no entry.
        Dim rules As String = Coded("[Folders]" & vbLf & "F1=list1.txt" & vbLf & "F1.Name=Plan" & vbLf & "F3=list3.txt")
        Using form As New FormMain
            form.TextBoxIni.Text = rules
            ' Choosing folder mode fills ComboBoxCheck from the rules file in TextBoxIni, each
            ' item being the group number, a space and the label.
            form.RadioButtonFolder.Checked = True
            Assert.Equal({"1 Plan", "3 F3"}, form.ComboBoxCheck.Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub Crypt_CodesAndUncodesAndIniFileReadsTheCodedFile()
        Dim plain As String = "[Report]" & vbLf & "License=ñðabc" & vbLf & "Label=Beställare Å" & vbLf & "[Folders]" & vbLf & "F1 = list1.txt"
        Dim codedFile As String = Coded(plain)
        Dim codedText As String = System.IO.File.ReadAllText(codedFile)
        Assert.DoesNotContain("Label", codedText)
        ' In the coded text, the key name changes but the value after "=" is kept as written.
        Assert.Contains("Ìéãåîóå=ñðabc", codedText)
        ' Coding the coded text again gives back the plain lines, so the same operation does both
        ' directions.
        Assert.Equal(plain.Split(ControlChars.Lf), System.IO.File.ReadAllLines(Coded(codedText)))

        ' The True argument makes IniFile read the file as coded.
        Dim ini As New IniFile(codedFile, True)
        Assert.Equal("ñðabc", ini.GetString("Report", "License", ""))
        ' Section and key lookups ignore case.
        Assert.Equal("Beställare Å", ini.GetString("report", "label", ""))
        ' Spaces around "=" are trimmed from the key and from the value.
        Assert.Equal("list1.txt", ini.GetString("Folders", "F1", ""))
    End Sub

    <Fact>
    Public Sub LicenceGate_StopsAndWritesNoReport()
        Dim config As String = NewFolder()
        Dim reports As String = NewFolder()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", config)
        ' The report folder starts empty, so any report ButtonStart_Click wrote would be found
        ' there.
        WriteFile(config, Path.Combine("DWG-kontrollanten", "Settings.ini"), "[Settings]" & vbLf & "ReportFolder=" & reports)
        Dim top As String = NewFolder()
        ' The two cases are a missing License line and a wrong one. Each must give one message
        ' containing the paired text.
        For Each licence In {("", "saknar företagsspecifik"), ("License=ñðbad", "felaktig företagsspecifik")}
            Dim rules As String = Coded("[Report]" & vbLf & licence.Item1 & vbLf & "[Folders]" & vbLf & "F1=list1.txt" & vbLf & "[Checks]" & vbLf & "Folders=True")
            WriteFile(Path.GetDirectoryName(rules), "list1.txt", "/Ritn/")
            Using form As New FormMain
                form.TextBoxFolder.Text = top
                form.TextBoxIni.Text = rules
                Dim messages = Answering(Sub() Run(form, "ButtonStart_Click", form.ButtonStart, EventArgs.Empty))
                Assert.Single(messages)
                Assert.Contains(licence.Item2, messages(0))
            End Using
        Next
        ' In neither case did the run write a report.
        Assert.Empty(Directory.GetFiles(reports))
    End Sub

    <Fact>
    Public Sub ReportChoice_GivesOkCancelOrYes()
        Using form As New FormReport
            For Each choice In {(form.RadioButton1, DialogResult.OK), (form.RadioButton2, DialogResult.Cancel), (form.RadioButton3, DialogResult.Yes)}
                choice.Item1.Checked = True
                ' The handler is called on a hidden form, so the assertion checks only the
                ' DialogResult it sets for the checked button.
                Run(form, "ButtonOk_Click", form.ButtonOk, EventArgs.Empty)
                Assert.Equal(choice.Item2, form.DialogResult)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub About_OpensFormAbout()
        Using form As New FormMain
            ' Answering returns the opened form's msgbox_text if it has that field, and otherwise
            ' its caption, then closes the form.
            Assert.Equal({"Om DWG-kontrollanten"}, Answering(Sub() Run(form, "ButtonAbout_Click", form.ButtonAbout, EventArgs.Empty)))
        End Using
    End Sub
End Class
