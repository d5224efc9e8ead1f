' STAND-IN for TeighaX, the COM interop of the drawing library that DWG-kontrollanten's content
' check runs through. The real library cannot be had on this machine and no served package reads
' DWG files, so this plain replacement holds only the members the program calls. It reads a
' drawing saved as ASCII DXF text, whatever the file's extension; a binary .dwg cannot be opened.
' Of the DXF it reads HEADER ($ACADVER, $CLAYER, $TILEMODE, $LTSCALE, $INSUNITS), the LAYER and
' STYLE tables, BLOCKS with their entities, ENTITIES (by their 410 layout, Model when none) and the
' LAYOUT objects.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization

Public Interface OdaHostApp
    ReadOnly Property Application As AcadApplication
    Sub OriginalFileType(ByVal document As AcadDocument, ByRef version As Object)
End Interface

Public Class OdaHostAppClass
    Implements OdaHostApp

    Private ReadOnly app As New AcadApplication

    Public ReadOnly Property Application As AcadApplication Implements OdaHostApp.Application
        Get
            Return app
        End Get
    End Property

    ''' <summary>Gives the number in the drawing's $ACADVER: AC1027 gives 1027.</summary>
    Public Sub OriginalFileType(ByVal document As AcadDocument, ByRef version As Object) Implements OdaHostApp.OriginalFileType
        version = CInt(CStr(document.GetVariable("ACADVER")).Substring(2))
    End Sub
End Class

Public Class AcadApplication

    Private ReadOnly docs As New AcadDocuments

    Public ReadOnly Property Documents As AcadDocuments
        Get
            Return docs
        End Get
    End Property

    Public ReadOnly Property ActiveDocument As AcadDocument
        Get
            Return docs.Active
        End Get
    End Property

    Public Sub Quit()
        ' Quit here only drops the active drawing, while AutoCAD's Quit closes the application
        ' along with all its drawings.
        docs.Active = Nothing
    End Sub
End Class

Public Class AcadDocuments
    ''' <summary>
    ''' Only the last drawing opened is held, because Open replaces it; AutoCAD's Documents
    ''' collection keeps every open drawing until each one is closed.
    ''' </summary>
    Friend Active As AcadDocument

    ''' <summary>Reads the drawing and makes it the active document; throws when it is not DXF text.</summary>
    Public Function Open(ByVal path As String) As AcadDocument
        Active = New AcadDocument(Me, path)
        Return Active
    End Function
End Class

Public Class AcadDocument
    Private ReadOnly owner As AcadDocuments
    Private ReadOnly header As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly spaces As New Dictionary(Of String, AcadBlock)(StringComparer.OrdinalIgnoreCase)
    ' Where the reading stands: the section, the open BLOCK and the INSERT that takes ATTRIBs.
    Private section As String = ""
    Private block As AcadBlock
    Private insert As AcadEntity

    Public ReadOnly Property Name As String
    Public ReadOnly Property Path As String
    Public ReadOnly Property Layers As New List(Of AcadLayer)
    Public ReadOnly Property TextStyles As New List(Of IAcadTextStyle)
    Public ReadOnly Property Blocks As New List(Of IAcadBlock)
    Public ReadOnly Property Layouts As New List(Of IAcadLayout)
    Public Property ActiveLayout As IAcadLayout

    Friend Sub New(ByVal owner As AcadDocuments, ByVal file As String)
        Me.owner = owner
        Name = IO.Path.GetFileName(file)
        Path = IO.Path.GetDirectoryName(IO.Path.GetFullPath(file))
        Dim lines() As String = IO.File.ReadAllLines(file)
        If lines.Length < 2 OrElse lines(0).Trim() <> "0" OrElse lines(1).Trim() <> "SECTION" Then
            Throw New IO.InvalidDataException(file & " is not a DXF text drawing.")
        End If
        Dim type As String = Nothing
        Dim pairs As New List(Of KeyValuePair(Of Integer, String))
        For i As Integer = 0 To lines.Length - 2 Step 2
            Dim code As Integer = Integer.Parse(lines(i).Trim(), CultureInfo.InvariantCulture)
            If code = 0 Then
                If type IsNot Nothing Then Add(type, pairs)
                type = lines(i + 1).Trim()
                pairs = New List(Of KeyValuePair(Of Integer, String))
            Else
                pairs.Add(New KeyValuePair(Of Integer, String)(code, lines(i + 1).Trim()))
            End If
        Next
        ' ActiveLayout becomes the first layout read whose name is not Model, or Nothing when
        ' there is none; in AutoCAD it is the layout that was current when the drawing was saved,
        ' and that can be Model.
        ActiveLayout = Layouts.Find(Function(l) UCase(l.Name) <> "MODEL")
    End Sub

    ''' <summary>Takes one object of the file, its type and its group codes, in file order.</summary>
    Private Sub Add(ByVal type As String, ByVal pairs As List(Of KeyValuePair(Of Integer, String)))
        Dim values As New Dictionary(Of Integer, String)
        For Each pair In pairs
            values(pair.Key) = pair.Value
        Next
        Select Case type
            Case "SECTION"
                section = Field(values, 2)
                If section = "HEADER" Then
                    Dim variable As String = ""
                    For Each pair In pairs
                        If pair.Key = 9 Then
                            variable = pair.Value
                        ElseIf variable <> "" AndAlso Not header.ContainsKey(variable) Then
                            header(variable) = pair.Value
                        End If
                    Next
                End If
            Case "ENDSEC"
                section = ""
            Case "LAYER"
                If section = "TABLES" Then Layers.Add(New AcadLayer(Field(values, 2)))
            Case "STYLE"
                If section = "TABLES" Then TextStyles.Add(New AcadTextStyle(Field(values, 2), Field(values, 3)))
            Case "LAYOUT"
                ' Code 1 comes first as the page setup's name, last as the layout's (after "100 AcDbLayout").
                If section = "OBJECTS" Then Layouts.Add(New AcadLayout(Me, Field(values, 1), Number(Field(values, 44)), Number(Field(values, 45))))
            Case "BLOCK"
                block = New AcadBlock(Field(values, 2), CInt(Number(Field(values, 70))), Field(values, 1))
                Blocks.Add(block)
            Case "ENDBLK"
                block = Nothing
            Case "SEQEND"
                insert = Nothing
            Case "ATTRIB"
                If insert IsNot Nothing Then insert.Attributes.Add(New AcadEntity(type, values))
            Case Else
                If section = "ENTITIES" OrElse (section = "BLOCKS" AndAlso block IsNot Nothing) Then
                    Dim entity As New AcadEntity(type, values)
                    If block IsNot Nothing Then block.Add(entity) Else Space(Field(values, 410, "Model")).Add(entity)
                    insert = If(type = "INSERT", entity, Nothing)
                End If
        End Select
    End Sub

    Friend Function Space(ByVal layout As String) As AcadBlock
        If Not spaces.ContainsKey(layout) Then spaces(layout) = New AcadBlock(layout, 0, "")
        Return spaces(layout)
    End Function

    Friend Shared Function Field(ByVal values As Dictionary(Of Integer, String), ByVal code As Integer, Optional ByVal [default] As String = "") As String
        Dim value As String = Nothing
        Return If(values.TryGetValue(code, value), value, [default])
    End Function

    Friend Shared Function Number(ByVal text As String) As Double
        If text = "" Then Return 0
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A HEADER variable named without its $: a number where it reads as one.</summary>
    Public Function GetVariable(ByVal name As String) As Object
        Dim value As String = header("$" & name)
        Dim result As Double
        ' Any header value that parses as a number comes back as a Double, INSUNITS and TILEMODE
        ' included; AutoCAD gives integer variables back as integers.
        If Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
        Return value
    End Function

    Public ReadOnly Property ActiveLayer As AcadLayer
        Get
            Return New AcadLayer(If(header.ContainsKey("$CLAYER"), header("$CLAYER"), "0"))
        End Get
    End Property

    Public ReadOnly Property ModelSpace As AcadBlock
        Get
            Return Space("Model")
        End Get
    End Property

    Public ReadOnly Property PaperSpace As AcadBlock
        Get
            Return Space(ActiveLayout.Name)
        End Get
    End Property

    Public Sub Close()
        If owner.Active Is Me Then owner.Active = Nothing
    End Sub
End Class

Public Class AcadLayer
    Public ReadOnly Property Name As String

    Friend Sub New(ByVal name As String)
        Me.Name = name
    End Sub
End Class

Public Interface IAcadTextStyle
    ReadOnly Property Name As String
    ReadOnly Property fontFile As String
    Sub GetFont(ByRef TypeFace As String, ByRef Bold As Boolean, ByRef Italic As Boolean, ByRef Charset As Integer, ByRef PitchAndFamily As Integer)
End Interface

Public Class AcadTextStyle
    Implements IAcadTextStyle

    Public ReadOnly Property Name As String Implements IAcadTextStyle.Name
    Public ReadOnly Property fontFile As String Implements IAcadTextStyle.fontFile

    Friend Sub New(ByVal name As String, ByVal fontFile As String)
        Me.Name = name
        Me.fontFile = fontFile
    End Sub

    ''' <summary>A DXF style names only its font file, so the typeface is empty.</summary>
    Public Sub GetFont(ByRef TypeFace As String, ByRef Bold As Boolean, ByRef Italic As Boolean, ByRef Charset As Integer, ByRef PitchAndFamily As Integer) Implements IAcadTextStyle.GetFont
        TypeFace = ""
        Bold = False
        Italic = False
        Charset = 0
        PitchAndFamily = 0
    End Sub
End Class

Public Interface IAcadLayout
    ReadOnly Property Name As String
    ReadOnly Property Block As IAcadBlock
    Sub GetPaperSize(ByRef Width As Double, ByRef Height As Double)
End Interface

Public Class AcadLayout
    Implements IAcadLayout

    Private ReadOnly document As AcadDocument
    Private ReadOnly paperWidth, paperHeight As Double

    Public ReadOnly Property Name As String Implements IAcadLayout.Name

    Friend Sub New(ByVal document As AcadDocument, ByVal name As String, ByVal width As Double, ByVal height As Double)
        Me.document = document
        Me.Name = name
        paperWidth = width
        paperHeight = height
    End Sub

    Public ReadOnly Property Block As IAcadBlock Implements IAcadLayout.Block
        Get
            Return document.Space(Name)
        End Get
    End Property

    Public Sub GetPaperSize(ByRef Width As Double, ByRef Height As Double) Implements IAcadLayout.GetPaperSize
        Width = paperWidth
        Height = paperHeight
    End Sub
End Class

Public Interface IAcadBlock
    Inherits IEnumerable
    ReadOnly Property Name As String
    ReadOnly Property IsXRef As Boolean
    ReadOnly Property Count As Integer
    Function Item(ByVal index As Integer) As IAcadEntity
End Interface

Public Interface IOdaBlock
    ReadOnly Property Path As String
    ReadOnly Property isFromOverlayReference As Boolean
    ReadOnly Property isUnloaded As Boolean
End Interface

''' <summary>A block definition, or the entities of one layout.</summary>
Public Class AcadBlock
    Implements IAcadBlock, IOdaBlock

    Private ReadOnly entities As New List(Of IAcadEntity)
    Private ReadOnly flags As Integer

    Public ReadOnly Property Name As String Implements IAcadBlock.Name
    Public ReadOnly Property Path As String Implements IOdaBlock.Path

    Friend Sub New(ByVal name As String, ByVal flags As Integer, ByVal path As String)
        Me.Name = name
        Me.flags = flags
        Me.Path = path
    End Sub

    Friend Sub Add(ByVal entity As IAcadEntity)
        entities.Add(entity)
    End Sub

    Public ReadOnly Property IsXRef As Boolean Implements IAcadBlock.IsXRef
        Get
            Return (flags And 4) <> 0
        End Get
    End Property

    Public ReadOnly Property isFromOverlayReference As Boolean Implements IOdaBlock.isFromOverlayReference
        Get
            Return (flags And 8) <> 0
        End Get
    End Property

    ''' <summary>An xref that the drawing does not hold resolved (flag 32).</summary>
    Public ReadOnly Property isUnloaded As Boolean Implements IOdaBlock.isUnloaded
        Get
            Return IsXRef AndAlso (flags And 32) = 0
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements IAcadBlock.Count
        Get
            Return entities.Count
        End Get
    End Property

    Public Function Item(ByVal index As Integer) As IAcadEntity Implements IAcadBlock.Item
        Return entities(index)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return entities.GetEnumerator()
    End Function
End Class

Public Interface IAcadEntity
    ReadOnly Property ObjectName As String
    ReadOnly Property Layer As String
End Interface

Public Interface IAcadText
    Inherits IAcadEntity
    ReadOnly Property StyleName As String
    ReadOnly Property Height As Double
End Interface

Public Interface IAcadMText
    Inherits IAcadText
End Interface

Public Interface IAcadLWPolyline
    Inherits IAcadEntity
    ReadOnly Property Closed As Boolean
End Interface

Public Interface IAcadBlockReference
    Inherits IAcadEntity
    ReadOnly Property Name As String
    Function GetAttributes() As Object
End Interface

Public Interface IAcadAttributeReference
    Inherits IAcadEntity
    ReadOnly Property TagString As String
    ReadOnly Property TextString As String
End Interface

''' <summary>One entity of any type; ObjectName tells which of the interfaces applies.</summary>
Public Class AcadEntity
    Implements IAcadMText, IAcadLWPolyline, IAcadBlockReference, IAcadAttributeReference

    Private ReadOnly values As Dictionary(Of Integer, String)
    Friend ReadOnly Attributes As New List(Of IAcadAttributeReference)

    Public ReadOnly Property ObjectName As String Implements IAcadEntity.ObjectName

    Friend Sub New(ByVal type As String, ByVal values As Dictionary(Of Integer, String))
        Me.values = values
        Select Case type
            Case "TEXT" : ObjectName = "AcDbText"
            Case "MTEXT" : ObjectName = "AcDbMText"
            Case "LWPOLYLINE" : ObjectName = "AcDbPolyline"
            Case "INSERT" : ObjectName = "AcDbBlockReference"
            Case "ATTDEF" : ObjectName = "AcDbAttributeDefinition"
            Case "ATTRIB" : ObjectName = "AcDbAttribute"
            Case Else : ObjectName = type
        End Select
    End Sub

    Public ReadOnly Property Layer As String Implements IAcadEntity.Layer
        Get
            Return AcadDocument.Field(values, 8, "0")
        End Get
    End Property

    Public ReadOnly Property StyleName As String Implements IAcadText.StyleName
        Get
            Return AcadDocument.Field(values, 7, "Standard")
        End Get
    End Property

    Public ReadOnly Property Height As Double Implements IAcadText.Height
        Get
            Return AcadDocument.Number(AcadDocument.Field(values, 40))
        End Get
    End Property

    Public ReadOnly Property Closed As Boolean Implements IAcadLWPolyline.Closed
        Get
            Return (CInt(AcadDocument.Number(AcadDocument.Field(values, 70))) And 1) <> 0
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IAcadBlockReference.Name
        Get
            Return AcadDocument.Field(values, 2)
        End Get
    End Property

    Public ReadOnly Property TagString As String Implements IAcadAttributeReference.TagString
        Get
            Return AcadDocument.Field(values, 2)
        End Get
    End Property

    Public ReadOnly Property TextString As String Implements IAcadAttributeReference.TextString
        Get
            Return AcadDocument.Field(values, 1)
        End Get
    End Property

    Public Function GetAttributes() As Object Implements IAcadBlockReference.GetAttributes
        Return Attributes.ToArray()
    End Function
End Class
