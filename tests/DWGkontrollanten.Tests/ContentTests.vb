Imports Xunit

''' <summary>The content check, CheckAutoCad, on DXF text drawings read through the TeighaX stand-in.</summary>
Public Class ContentTests

    ''' <summary>The TABLES section: layer names "a,b" and styles "name=font file,...".</summary>
    Private Shared Function Tables(ByVal layers As String, Optional ByVal styles As String = "Standard=txt.shx") As String
        ' The result is pipe-separated code and value pairs: Tables("0,A-WALL") gives
        ' TABLES|0|TABLE|2|LAYER|0|LAYER|2|0|0|LAYER|2|A-WALL|0|ENDTAB|0|TABLE|2|STYLE|0|STYLE|2|Standard|3|txt.shx|0|ENDTAB.
        Dim text As String = "TABLES|0|TABLE|2|LAYER"
        For Each layer In layers.Split(","c)
            text &= "|0|LAYER|2|" & layer
        Next
        text &= "|0|ENDTAB|0|TABLE|2|STYLE"
        For Each style In styles.Split(","c)
            ' Each style must hold an equals sign, because index 1 of a split with no "=" is out
            ' of range and throws.
            text &= "|0|STYLE|2|" & style.Split("="c)(0) & "|3|" & style.Split("="c)(1)
        Next
        Return text & "|0|ENDTAB"
    End Function

    <Fact>
    Public Sub ContentCheck_ReportsEachFileOfTheThreeLists()
        Dim rules As String = "[AutoCad]
AutoCad.Units=True
[AutoCad.Units]
AutoCad.Units.F1=True
AutoCad.Units.F2=True
AutoCad.Units.F3=True
[AutoCad.Units.F1]
Insunits=4
[AutoCad.Units.F2]
Insunits=4
[AutoCad.Units.F3]
Insunits=4"
        ' All three lists demand Insunits=4, so INSUNITS 4 passes and 6 gives one error.
        Dim results = Content(rules, {Dxf(Header(insunits:="4")), Dxf(Header(insunits:="6")), "AC1027" & ChrW(0) & ChrW(0) & "binary"})
        Assert.Equal({0, 1, 1}, results.Select(Function(r) r.Errors))
        Assert.StartsWith("<table>", results(0).Report)
        ' The report is an HTML table whose last row names the drawing, A-101.dwg.
        Assert.EndsWith("A-101.dwg</b></td></tr></table>", results(0).Report)
        Assert.Contains("Felaktig enhet.", results(1).Report)
        Assert.Contains("Filen kunde inte öppnas.", results(2).Report)
    End Sub

    ''' <summary>
    ''' With a minimum of 1024 and the allowed list 1024 and 1027: AC1027 passes both checks; AC1021
    ''' fails both, which counts as two errors; AC1032 clears the minimum but is not listed, which
    ''' gives one error.
    ''' </summary>
    <Fact>
    Public Sub Versions_MinimumAndAllowed()
        Dim rules As String = "[AutoCad]
AutoCad.Versions=True
[AutoCad.Versions]
AutoCad.Versions.Minversion.F1=True
AutoCad.Versions.AllowedVersions.F1=True
[AutoCad.Versions.Minversion.F1]
Version=1024
Description=minst 2010
[AutoCad.Versions.AllowedVersions.F1]
1=1024
2=1027"
        Assert.Equal(0, Content(rules, {Dxf(Header("AC1027"))})(0).Errors)
        Dim old = Content(rules, {Dxf(Header("AC1021"))})(0)
        Assert.Equal(2, old.Errors)
        Assert.Contains("för gammal version (minst 2010)", old.Report)
        Assert.Contains("ej tillåten version.", old.Report)
        Assert.Equal(1, Content(rules, {Dxf(Header("AC1032"))})(0).Errors)
    End Sub

    ''' <summary>
    ''' Both drawings are AC1024, so the outcome rests only on the list: 1024 meets F1's minimum of
    ''' 1015 but not F2's minimum of 1027.
    ''' </summary>
    <Fact>
    Public Sub Versions_EachListByItsOwnRules()
        Dim rules As String = "[AutoCad]
AutoCad.Versions=True
[AutoCad.Versions]
AutoCad.Versions.Minversion.F1=True
AutoCad.Versions.Minversion.F2=True
[AutoCad.Versions.Minversion.F1]
Version=1015
[AutoCad.Versions.Minversion.F2]
Version=1027"
        Dim results = Content(rules, {Dxf(Header("AC1024")), Dxf(Header("AC1024"))})
        Assert.Equal(0, results(0).Errors)
        Assert.Equal(1, results(1).Errors)
        Assert.Contains("för gammal version", results(1).Report)
    End Sub

    ''' <summary>
    ''' The scale list holds 1:100 and 50, and an LTSCALE of 0.01 is accepted against it, as is 50,
    ''' while 100 is rejected. The last drawing breaks all three rules and counts three errors.
    ''' </summary>
    <Fact>
    Public Sub ModeUnitsAndScale()
        Dim rules As String = "[AutoCad]
AutoCad.Mode=True
AutoCad.Units=True
AutoCad.Scale=True
[AutoCad.Mode]
AutoCad.Mode.F1=True
[AutoCad.Mode.F1]
Tilemode=1
[AutoCad.Units]
AutoCad.Units.F1=True
[AutoCad.Units.F1]
Insunits=4
Description=millimeter
[AutoCad.Scale]
AutoCad.Scale.F1=True
[AutoCad.Scale.F1]
1=1:100
2=50"
        Assert.Equal(0, Content(rules, {Dxf(Header(tilemode:="1", ltscale:="0.01", insunits:="4"))})(0).Errors)
        ' Only LTSCALE is given here, and the drawing still passes on Header's other values.
        Assert.Equal(0, Content(rules, {Dxf(Header(ltscale:="50"))})(0).Errors)
        Dim wrong = Content(rules, {Dxf(Header(tilemode:="0", ltscale:="100", insunits:="6"))})(0)
        Assert.Equal(3, wrong.Errors)
        Assert.Contains("Sparad i Model</b></td><td class=""wmiddle""><img src=cancel.gif><font color=red>Nej", wrong.Report)
        Assert.Contains("Felaktig enhet (millimeter).", wrong.Report)
        Assert.Contains("Felaktig linjeskala (100).", wrong.Report)
    End Sub

    ''' <summary>
    ''' The third argument to Content is the text of layers.txt. A-WALL|Väggar still allows the
    ''' layer A-WALL, so only the text before the bar names a layer.
    ''' </summary>
    <Fact>
    Public Sub Layers_AllowedMandatoryPolygonsAndActive()
        Dim rules As String = "[AutoCad]
AutoCad.Layers=True
[AutoCad.Layers]
AutoCad.Layers.Allowed.F1=True
AutoCad.Layers.Mandatory.F1=True
AutoCad.Layers.MandatoryPolygons.F1=True
AutoCad.Layers.Active.F1=True
[AutoCad.Layers.Allowed.F1]
File=layers.txt
[AutoCad.Layers.Mandatory.F1]
1=A-WALL
[AutoCad.Layers.Active.F1]
Layer=0"
        Dim layers As String = "0" & vbLf & "A-WALL|Väggar" & vbLf & "A-DOOR"
        Dim closed As String = "ENTITIES|0|LWPOLYLINE|8|A-WALL|70|1"
        Assert.Equal(0, Content(rules, {Dxf(Header(), Tables("0,A-WALL"), closed)}, layers)(0).Errors)

        ' CLAYER X-BAD gives three errors at once: the layer is not allowed, the mandatory A-WALL
        ' is missing from the layer table, and the active layer is not 0.
        Dim wrong = Content(rules, {Dxf(Header(layer:="X-BAD"), Tables("0,X-BAD"), closed)}, layers)(0)
        Assert.Equal(3, wrong.Errors)
        Assert.Contains("Följande lager är ej godkända: X-BAD.", wrong.Report)
        Assert.Contains("Följande obligatoriska lager saknas: A-WALL.", wrong.Report)
        Assert.Contains("Filen har felaktigt aktivt lager (X-BAD).", wrong.Report)

        ' One open polyline, with flag 70 set to 0, is enough to report A-WALL even though a
        ' closed polyline lies on the same layer.
        Dim open = Content(rules, {Dxf(Header(), Tables("0,A-WALL"), closed & "|0|LWPOLYLINE|8|A-WALL|70|0")}, layers)(0)
        Assert.Equal(1, open.Errors)
        Assert.Contains("Följande lager saknar eller har öppen polygon: A-WALL.", open.Report)
    End Sub

    <Fact>
    Public Sub Text_FontsAndSizes()
        Dim rules As String = "[AutoCad]
AutoCad.Text=True
[AutoCad.Text]
AutoCad.Text.Font.F1=True
AutoCad.Text.Size.F1=True
[AutoCad.Text.Font.F1]
1=txt
[AutoCad.Text.Size.F1]
Tolerance=0.5
1=2.5"
        ' Standard uses txt.shx and passes against the font rule "txt", so the font is compared
        ' without its .shx, and Fancy is reported as romans.
        Dim styles As String = Tables("0", "Standard=txt.shx,Fancy=romans.shx")
        Dim sheets As String = Layouts("Model,0,0", "Layout1,420,297")
        ' Model space heights count divided by LTSCALE; layout heights as they are.
        Assert.Equal(0, Content(rules, {Dxf(Header(ltscale:="100"), styles, "ENTITIES|0|TEXT|7|Standard|40|250|0|MTEXT|7|Standard|40|2|410|Layout1", sheets)})(0).Errors)
        ' With LTSCALE 1, 3.5 and 5 both miss 2.5 by more than 0.5. Both sizes land in one row,
        ' and with the font row that makes two errors.
        Dim wrong = Content(rules, {Dxf(Header(ltscale:="1"), styles, "ENTITIES|0|TEXT|7|Fancy|40|3.5|0|MTEXT|7|Standard|40|5|410|Layout1", sheets)})(0)
        Assert.Equal(2, wrong.Errors)
        Assert.Contains("Hittade följande ej godkända fonter: romans.", wrong.Report)
        Assert.Contains("Hittade följande ej godkända fontstorlekar: 3.5, 5.", wrong.Report)
        ' A size the rules give in a form that is no number stops the check, and the row says so.
        Dim unreadable = Content(rules.Replace("1=2.5", "1=2.5 mm"), {Dxf(Header(), styles, "ENTITIES|0|TEXT|7|Standard|40|3.5", sheets)})(0)
        Assert.Equal(1, unreadable.Errors)
        Assert.Contains("Fontstorlekar (godkända)</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras.", unreadable.Report)
    End Sub

    ''' <summary>
    ''' Model=False leaves the Model layout's 0 by 0 size unchecked. Width and height are matched in
    ''' order, so 420.5 by 297 lies within 1 of 420,297, while a 297 by 420 sheet fails.
    ''' </summary>
    <Fact>
    Public Sub Format_PaperSizeWithinTolerance()
        Dim rules As String = "[AutoCad]
AutoCad.Format=True
[AutoCad.Format]
AutoCad.Format.F1=True
[AutoCad.Format.F1]
Tolerance=1
Model=False
1=420,297
2=594,420"
        Assert.Equal(0, Content(rules, {Dxf(Header(), Layouts("Model,0,0", "Layout1,420.5,297", "Layout2,594,420"))})(0).Errors)
        Dim wrong = Content(rules, {Dxf(Header(), Layouts("Model,0,0", "Layout1,297,420", "Layout2,594,420"))})(0)
        Assert.Equal(1, wrong.Errors)
        Assert.Contains("Följande layouter är i fel format: Layout1.", wrong.Report)
        ' A rule size with trailing text such as 420mm cannot be read, so the format row fails as
        ' a whole.
        Dim unreadable = Content(rules.Replace("2=594,420", "2=594,420mm"), {Dxf(Header(), Layouts("Model,0,0", "Layout1,420,297"))})(0)
        Assert.Equal(1, unreadable.Errors)
        Assert.Contains("Format (pappersstorlek)</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras.", unreadable.Report)
    End Sub

    ''' <summary>
    ''' Flag 70 = 36 is 4 (xref) plus 32 (resolved), so BASE passes as XREF; with 0 it reads as
    ''' Insert. STAMP needs an ATTDEF tagged TITLE, and OTHER fails, giving two errors.
    ''' </summary>
    <Fact>
    Public Sub Blocks_TypeAndAttributeDefinitions()
        Dim rules As String = "[AutoCad]
AutoCad.Blocktype=True
AutoCad.Attributes=True
[AutoCad.Blocktype]
AutoCad.Blocktype.F1=True
[AutoCad.Blocktype.F1]
1=BASE
1.Type=XREF
2=STAMP
2.Type=INSERT
[AutoCad.Attributes]
AutoCad.Attributes.F1=True
[AutoCad.Attributes.F1]
1=STAMP
1.Value.1=TITLE"
        Assert.Equal(0, Content(rules, {Dxf(Header(), "BLOCKS|0|BLOCK|2|BASE|70|36|1|base.dwg|0|ENDBLK|0|BLOCK|2|STAMP|70|2|0|ATTDEF|2|TITLE|3|Titel|0|ENDBLK")})(0).Errors)
        Dim wrong = Content(rules, {Dxf(Header(), "BLOCKS|0|BLOCK|2|BASE|70|0|0|ENDBLK|0|BLOCK|2|STAMP|70|2|0|ATTDEF|2|OTHER|3|Annat|0|ENDBLK")})(0)
        Assert.Equal(2, wrong.Errors)
        Assert.Contains("Block BASE har infogningsteknik Insert.", wrong.Report)
        Assert.Contains("Block STAMP felaktigt.", wrong.Report)
    End Sub

    <Fact>
    Public Sub XRef_ExistencePathLevelsTypeAndLoading()
        Dim rules As String = "[AutoCad]
AutoCad.XRef=True
[AutoCad.XRef]
AutoCad.XRef.F1=True
[AutoCad.XRef.F1]
MustExist=True
Path=Relative
MaxLevelsBack=1
MinLevelsBack=1
Type=Overlay
AcceptUnloaded=False"
        ' The drawing lies in list1 below the rules' folder: "..\list1\A-101.dwg" is the drawing itself.
        Assert.Equal(0, Content(rules, {Dxf(Header(), "BLOCKS|0|BLOCK|2|XBASE|70|44|1|..\list1\A-101.dwg|0|ENDBLK")})(0).Errors)
        Dim deep = Content(rules, {Dxf(Header(), "BLOCKS|0|BLOCK|2|XBASE|70|4|1|..\..\missing.dwg|0|ENDBLK")})(0)
        ' Four messages appear, yet they count as one error for the xref.
        Assert.Equal(1, deep.Errors)
        Assert.Contains("missing.dwg existerar ej.", deep.Report)
        Assert.Contains("För många katalognivåer (2).", deep.Report)
        Assert.Contains("Ej av typ overlay.", deep.Report)
        Assert.Contains("Ej laddad (unloaded) i ritningen.", deep.Report)
        ' A path starting with a slash is not relative, and it counts 0 levels back, which is
        ' below the minimum of 1.
        Dim absolute = Content(rules, {Dxf(Header(), "BLOCKS|0|BLOCK|2|XBASE|70|44|1|/nowhere/base.dwg|0|ENDBLK")})(0)
        Assert.Contains("Ej relativ sökväg.", absolute.Report)
        Assert.Contains("För få katalognivåer (0).", absolute.Report)
    End Sub

    ''' <summary>
    ''' Model does not count towards the maximum of 1. A-101 matches the file name A-101.dwg, while
    ''' Layout1 and Layout2 give both too many layouts (2) and no match.
    ''' </summary>
    <Fact>
    Public Sub Layouts_MaximumAndNamedAsTheFile()
        Dim rules As String = "[AutoCad]
AutoCad.Layouts=True
[AutoCad.Layouts]
AutoCad.Layouts.Maximum.F1=True
AutoCad.Layouts.Filename.F1=True
[AutoCad.Layouts.Maximum.F1]
Maximum=1"
        Assert.Equal(0, Content(rules, {Dxf(Header(), Layouts("Model,0,0", "A-101,420,297"))})(0).Errors)
        Dim wrong = Content(rules, {Dxf(Header(), Layouts("Model,0,0", "Layout1,420,297", "Layout2,420,297"))})(0)
        Assert.Equal(2, wrong.Errors)
        Assert.Contains("Filen har för många layouter (2).", wrong.Report)
        Assert.Contains("Ingen layout matchar filnamnet.", wrong.Report)
    End Sub

    <Fact>
    Public Sub TitleBlock_LayoutNameFrameStampAndAttributeValues()
        Dim rules As String = "[AutoCad]
AutoCad.AttributeValueLayout=True
AutoCad.Frame=True
AutoCad.Stamp=True
AutoCad.AttributeValues=True
[AutoCad.AttributeValueLayout]
AutoCad.AttributeValueLayout.F1=True
[AutoCad.AttributeValueLayout.F1]
1=STAMP
1.Layout=SHEET
[AutoCad.Frame]
AutoCad.Frame.F1=True
[AutoCad.Frame.F1]
1=FRAME
1.Layout=True
[AutoCad.Stamp]
AutoCad.Stamp.F1=True
[AutoCad.Stamp.F1]
1=STAMP
1.Layout=True
[AutoCad.AttributeValues]
AutoCad.AttributeValues.F1=True
[AutoCad.AttributeValues.F1]
1=STAMP
1.Check.1=TITLE
1.Value.1=^A-\d+$
1.Value.1.Description=ritningsnummer"
        Dim blocks As String = "BLOCKS|0|BLOCK|2|FRAME|70|0|0|ENDBLK|0|BLOCK|2|STAMP|70|2|0|ATTDEF|2|SHEET|3|Blad|0|ATTDEF|2|TITLE|3|Nr|0|ENDBLK"
        ' Entities with code 410 land in that layout's space; each ATTRIB attaches to the
        ' preceding INSERT until SEQEND. The SHEET value A/101 is accepted for layout A-101.
        Dim good As String = "ENTITIES|0|INSERT|2|FRAME|410|A-101|0|INSERT|2|STAMP|410|A-101|0|ATTRIB|2|SHEET|1|A/101|0|ATTRIB|2|TITLE|1|A-101|0|SEQEND"
        Assert.Equal(0, Content(rules, {Dxf(Header(), blocks, good, Layouts("Model,0,0", "A-101,420,297"))})(0).Errors)

        ' The four errors are: SHEET B-2 does not match A-101; FRAME lies only on Layout2, so
        ' A-101 lacks a frame; Layout2 has no STAMP; TITLE X fails ^A-\d+$.
        Dim wrong = Content(rules, {Dxf(Header(), blocks, "ENTITIES|0|INSERT|2|STAMP|410|A-101|0|ATTRIB|2|SHEET|1|B-2|0|ATTRIB|2|TITLE|1|X|0|SEQEND|0|INSERT|2|FRAME|410|Layout2", Layouts("Model,0,0", "A-101,420,297", "Layout2,420,297"))})(0)
        Assert.Equal(4, wrong.Errors)
        Assert.Contains("Layout A-101, STAMP: SHEET matchar inte layoutnamnet.", wrong.Report)
        Assert.Contains("A-101: Layouten saknar godkänd ritningsram.", wrong.Report)
        Assert.Contains("Layout2: Layouten saknar godkänd namnruta.", wrong.Report)
        Assert.Contains("TITLE är felaktigt (ritningsnummer)", wrong.Report)
    End Sub
End Class
