Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports DWG_kontrollanten
Imports Xunit

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Shared setup: private members by reflection, temp folders, dialogs closed by a timer, DXF drawings.</summary>
Module Helpers
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Function Run(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Members).Invoke(target, args)
    End Function

    Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, Members).GetValue(target)
    End Function

    Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, Members).SetValue(target, value)
    End Sub

    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dwgk-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Writes the file, its folders included, and gives its path.</summary>
    Function WriteFile(ByVal folder As String, ByVal name As String, ByVal text As String) As String
        Dim file As String = Path.Combine(folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        System.IO.File.WriteAllText(file, text, System.Text.Encoding.Default)
        Return file
    End Function

    ''' <summary>
    ''' A FormMain as ButtonStart_Click leaves it once the licence check has passed: every result
    ''' list empty, the rules file chosen and read (plain).
    ''' </summary>
    Function Checker(ByVal rulesFile As String) As FormMain
        Dim form As New FormMain
        For Each field In GetType(FormMain).GetFields(Members)
            If field.FieldType Is GetType(String()) Then field.SetValue(form, New String() {})
            If field.FieldType Is GetType(Integer()) Then field.SetValue(form, New Integer() {})
        Next
        form.TextBoxIni.Text = rulesFile
        SetField(form, "iniFile", New IniFile(rulesFile, False))
        Return form
    End Function

    ''' <summary>
    ''' Runs the action while a timer answers each form it opens: a file dialog gets the next of
    ''' the files and its Open or Save button; a message box or other form is read and closed.
    ''' Gives the text of each message box or other form.
    ''' </summary>
    Function Answering(ByVal action As Action, ByVal ParamArray files() As String) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim nextFile As Integer = 0
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If answered.Contains(f) OrElse Not f.Visible Then Continue For
                        answered.Add(f)
                        Dim button As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Open" OrElse b.Text = "Save")
                        If button IsNot Nothing Then
                            f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = files(nextFile)
                            nextFile += 1
                            button.PerformClick()
                        Else
                            Dim message As FieldInfo = f.GetType().GetField("msgbox_text", Members)
                            texts.Add(If(message Is Nothing, f.Text, CStr(message.GetValue(f))))
                            f.Close()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    ''' <summary>
    ''' An ASCII DXF drawing. Each section is its name and then its group codes and values, all
    ''' separated by "|".
    ''' </summary>
    Function Dxf(ByVal ParamArray sections() As String) As String
        Dim text As String = ""
        For Each section In sections
            text &= "0|SECTION|2|" & section & "|0|ENDSEC|"
        Next
        Return (text & "0|EOF").Replace("|", vbLf)
    End Function

    Function Header(Optional ByVal version As String = "AC1027", Optional ByVal tilemode As String = "1", Optional ByVal ltscale As String = "1", Optional ByVal insunits As String = "4", Optional ByVal layer As String = "0") As String
        Return "HEADER|9|$ACADVER|1|" & version & "|9|$CLAYER|8|" & layer & "|9|$TILEMODE|70|" & tilemode & "|9|$LTSCALE|40|" & ltscale & "|9|$INSUNITS|70|" & insunits
    End Function

    ''' <summary>The OBJECTS section with one LAYOUT a "name,width,height".</summary>
    Function Layouts(ByVal ParamArray specs() As String) As String
        Dim text As String = "OBJECTS"
        For Each spec In specs
            Dim parts() As String = spec.Split(","c)
            text &= "|0|LAYOUT|1|Setup|44|" & parts(1) & "|45|" & parts(2) & "|100|AcDbLayout|1|" & parts(0)
        Next
        Return text
    End Function

    ''' <summary>
    ''' Runs CheckAutoCad as ButtonStart_Click does, with drawing k named A-101.dwg in folder
    ''' listk and in list k; layers is the layer file beside the rules. Gives each list's first
    ''' report and error count.
    ''' </summary>
    Function Content(ByVal rules As String, ByVal drawings() As String, Optional ByVal layers As String = "") As (Report As String, Errors As Integer)()
        Dim folder As String = NewFolder()
        WriteFile(folder, "layers.txt", layers)
        Dim form As FormMain = Checker(WriteFile(folder, "rules.ini", "[Checks]" & vbLf & "AutoCad=True" & vbLf & rules))
        For list As Integer = 1 To drawings.Length
            SetField(form, "FileList" & list, New String() {"A-101.dwg"})
            SetField(form, "FileListAll" & list, New String() {WriteFile(folder, Path.Combine("list" & list, "A-101.dwg"), drawings(list - 1))})
            SetField(form, "FileListErrors" & list, New Integer() {0})
            SetField(form, "ReportList" & list, New String() {""})
        Next
        Dim host As New TeighaX.OdaHostAppClass
        SetField(form, "odaHost", host)
        SetField(form, "odaApp", host.Application)
        Run(form, "CheckAutoCad")
        Dim results As New List(Of (Report As String, Errors As Integer))
        For list As Integer = 1 To drawings.Length
            results.Add((CType(GetField(form, "ReportList" & list), String())(0), CType(GetField(form, "FileListErrors" & list), Integer())(0)))
        Next
        Assert.Equal(results.Sum(Function(r) r.Errors), CInt(GetField(form, "noOfglobalErrors")))
        form.Dispose()
        Return results.ToArray()
    End Function
End Module
