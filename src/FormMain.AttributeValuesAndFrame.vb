' Runs three per-drawing checks on the document open in odaApp and writes their results as HTML
' table rows into ReportList(iPos), adding to FileListErrors(iPos) and noOfglobalErrors. Each
' check reads its settings from iniFile. A key named after the check and the list number iList
' switches the check on. A numbered list of block names (keys 1, 2, 3 and so on) names the blocks
' it accepts. Each check first collects the key numbers of listed names that exist as block
' definitions in the drawing, then walks every layout and inspects references of those blocks in
' the layout's block. A check adds at most one error per call, however many layouts fail.
Imports System.Net
Imports System.Text.RegularExpressions

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Layoutproperties"

    ''' <summary>
    ''' Checks, per layout, that attribute values in the first approved title block found match
    ''' regular expressions from ini section AutoCad.AttributeValues.F&lt;iList&gt;. For key n
    ''' naming a block, n.Check.m gives an attribute tag and n.Value.m its pattern, with m counting
    ''' up from 1 until a Check key is missing; n.Value.m.Description, if set, is added to the
    ''' failure text. ReportList and FileListErrors are arrays, so writing an element reaches the
    ''' caller even though they are passed ByVal, and iPos must be a valid index in both.
    ''' </summary>
    Private Sub CheckAttributeValues(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim BlockKeys() As String = New String() {}
        Dim tmpAttrValue As String
        Dim iBlock, iAttr As Integer
        Dim iLayoutErrors As Integer = 0
        Dim oLayout As TeighaX.IAcadLayout
        Dim cBlock As TeighaX.IAcadBlock
        Dim xAtt As TeighaX.IAcadAttributeReference
        Dim AttributesCol As Object
        Dim ErrDesc As String
        Dim Exists As Boolean
        Dim LayoutErrStr As String
        Dim tmpAttrField As String
        Dim tmpAttrValueErr As String
        Dim re As Regex
        Dim blockFound As Boolean
        Dim tmpBlockRef As TeighaX.IAcadBlockReference
        Dim tmpObj As Object

        ' Om det inte ska testas, så avsluta
        If iniFile.GetString("AutoCad.AttributeValues", "AutoCad.AttributeValues.F" & iList, "False") = "True" Then

            'Loopar igenom varje block och kontrollerar att namnet finns med som variabel
            For Each cBlock In odaApp.ActiveDocument.Blocks
                ' Key numbers must be contiguous: the scan stops at the first missing or empty
                ' key, so with keys 1, 2 and 4 set, key 4 is never read. Every listed key is
                ' compared with every drawing block, so a name listed twice adds both key numbers.
                iBlock = 1
                tmpAttrValue = iniFile.GetString("AutoCad.AttributeValues.F" & iList, iBlock, "")
                Do Until tmpAttrValue = ""
                    If UCase(tmpAttrValue) = UCase(cBlock.Name) Then
                        ' BlockKeys holds the ini key number as text, so keys like "2.Check.1" can
                        ' be built from it later. Its order follows the
                        ' drawing's block table, not the ini numbering.
                        ReDim Preserve BlockKeys(BlockKeys.Length)
                        BlockKeys(BlockKeys.Length - 1) = iBlock
                    End If
                    iBlock = iBlock + 1
                    tmpAttrValue = iniFile.GetString("AutoCad.AttributeValues.F" & iList, iBlock, "")
                Loop
            Next
            ' No listed block exists in the drawing: this alone counts one error, and the row is
            ' written even when ShowAll is off.
            If BlockKeys.Length = 0 Then
                iLayoutErrors = iLayoutErrors + 1
                LayoutErrStr = "<tr><td class=""nmiddle""><b>Attributvärden per layout</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen godkänd namnruta.</font></td></tr>"
                'Skriver lista
                ReportList(iPos) = ReportList(iPos) & LayoutErrStr
                FileListErrors(iPos) = FileListErrors(iPos) + iLayoutErrors
            Else

                LayoutErrStr = ""
                ' tmpAttrValueErr collects one layout's lines; a heading with the layout and block
                ' name is placed before the first line.
                For Each oLayout In odaApp.ActiveDocument.Layouts
                    tmpAttrValueErr = ""
                    'Loopar igenom alla definierade block som kan godkänna layouten.
                    For iBlock = 0 To BlockKeys.Length - 1
                        ' This is set once a reference of this approved block is found in the
                        ' layout, and then no further approved blocks are tried. A layout is
                        ' judged by the first approved block, in BlockKeys order, that it
                        ' contains. A layout containing none of them gets no message and no error.
                        blockFound = False
                        'Loopar igenom alla block i layouten
                        For Each tmpObj In oLayout.Block
                            ' Only block references are tested; other entities in the layout are
                            ' skipped. tmpObj is an Object, so ObjectName is resolved at run time.
                            If tmpObj.ObjectName = "AcDbBlockReference" Then
                                tmpBlockRef = tmpObj
                                'Om blocknamnen är lika så har vi igenno
                                If UCase(tmpBlockRef.Name) = UCase(iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(iBlock), "")) Then

                                    ' Läser in attributens fält
                                    blockFound = True
                                    'Gå direkt på innehållet
                                    AttributesCol = tmpBlockRef.GetAttributes
                                    ' Tags are read as n.Check.1, n.Check.2 and so on until the
                                    ' first missing one, with n taken from BlockKeys.
                                    iAttr = 1
                                    tmpAttrField = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(iBlock) & ".Check." & iAttr, "")
                                    Do Until tmpAttrField = ""
                                        tmpAttrValue = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(iBlock) & ".Value." & iAttr, "")
                                        ' A tag without a Value key is not checked at all, not
                                        ' even for its existence in the block.
                                        If tmpAttrValue <> "" Then
                                            Exists = False
                                            ' Every attribute of the reference is compared, so a
                                            ' block carrying the same tag twice has each copy
                                            ' tested and reported.
                                            For Each xAtt In AttributesCol
                                                If UCase(xAtt.TagString) = UCase(tmpAttrField) Then
                                                    Exists = True
                                                    ' The ini value is used as a .NET regular
                                                    ' expression, and IsMatch succeeds on a match
                                                    ' anywhere in the text unless the pattern is
                                                    ' anchored: "\d{4}" accepts "A12345", while
                                                    ' "^\d{4}$" accepts only four digits. A malformed
                                                    ' pattern makes the Regex constructor throw
                                                    ' ArgumentException, which nothing here catches.
                                                    re = New Regex(tmpAttrValue)
                                                    If re.IsMatch(xAtt.TextString) Then
                                                        ' Passing tags are listed only when ShowAll is set,
                                                        ' but they still get the layout heading so the line
                                                        ' has a context.
                                                        If ShowAll Then
                                                            If tmpAttrValueErr = "" Then tmpAttrValueErr = "<u>" & WebUtility.HtmlEncode(oLayout.Name) & ", " & WebUtility.HtmlEncode(tmpBlockRef.Name) & ":</u>"
                                                            tmpAttrValueErr = tmpAttrValueErr & "<br>"
                                                            tmpAttrValueErr = tmpAttrValueErr & "<font color=green><img src=ok.gif>" & WebUtility.HtmlEncode(xAtt.TagString) & " är godkänt</font>"
                                                        End If
                                                    Else
                                                        If tmpAttrValueErr = "" Then tmpAttrValueErr = "<u>" & WebUtility.HtmlEncode(oLayout.Name) & ", " & WebUtility.HtmlEncode(tmpBlockRef.Name) & ":</u>"
                                                        tmpAttrValueErr = tmpAttrValueErr & "<br>"
                                                        tmpAttrValueErr = tmpAttrValueErr & "<font color=red><img src=cancel.gif>" & WebUtility.HtmlEncode(xAtt.TagString) & " är felaktigt"
                                                        ErrDesc = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(iBlock) & ".Value." & iAttr & ".Description", "")
                                                        If ErrDesc <> "" Then
                                                            tmpAttrValueErr = tmpAttrValueErr & " (" & ErrDesc & ")"
                                                        End If
                                                        tmpAttrValueErr = tmpAttrValueErr & "</font>"
                                                        ' The counter only goes from 0 to 1, so any number
                                                        ' of failing tags across all layouts counts as a
                                                        ' single error for this check.
                                                        If iLayoutErrors = 0 Then iLayoutErrors = iLayoutErrors + 1
                                                    End If
                                                End If
                                            Next
                                            ' Exists stays False when no attribute carries the
                                            ' configured tag; this is reported as a missing tag
                                            ' and counts as a failure.
                                            If Not Exists Then
                                                If tmpAttrValueErr = "" Then tmpAttrValueErr = "<u>" & WebUtility.HtmlEncode(oLayout.Name) & ", " & WebUtility.HtmlEncode(tmpBlockRef.Name) & ":</u>"
                                                tmpAttrValueErr = tmpAttrValueErr & "<br>"
                                                tmpAttrValueErr = tmpAttrValueErr & "<font color=red><img src=cancel.gif>" & tmpAttrField & " hittades ej.</font>"
                                                If iLayoutErrors = 0 Then iLayoutErrors = iLayoutErrors + 1
                                            End If
                                        End If
                                        iAttr = iAttr + 1
                                        tmpAttrField = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(iBlock) & ".Check." & iAttr, "")
                                    Loop
                                End If
                            End If
                        Next tmpObj
                        ' Each layout's lines are joined to the others with <br>, so all layouts
                        ' end up in one table cell.
                        If tmpAttrValueErr <> "" Then
                            If LayoutErrStr <> "" Then LayoutErrStr = LayoutErrStr & "<br>"
                            LayoutErrStr = LayoutErrStr & tmpAttrValueErr
                        End If
                        ' This test runs only after the whole layout was scanned, so if the
                        ' matched block is placed several times in the layout, every reference is
                        ' checked and listed under the one heading.
                        If blockFound Then Exit For
                    Next
                Next oLayout
                ' A row is written when it holds a failure or when ShowAll asks for passing
                ' entries too.
                If LayoutErrStr <> "" Then
                    LayoutErrStr = "<tr><td class=""nmiddle""><b>Attributvärden per layout</b><td class=""wmiddle"">" & LayoutErrStr & "</td></tr>"
                    If iLayoutErrors = 0 And Not ShowAll Then
                        'Ingen redovisning
                    Else
                        ReportList(iPos) = ReportList(iPos) & LayoutErrStr
                    End If
                    ' Adds 0 or 1 to this file's error count.
                    FileListErrors(iPos) = FileListErrors(iPos) + iLayoutErrors
                End If
            End If
        End If
        'Lägger fel till totalt fel
        noOfglobalErrors = noOfglobalErrors + iLayoutErrors
    End Sub

    ''' <summary>
    ''' Checks, per layout, that one attribute of the first approved block found agrees with the
    ''' layout's name, with the comparison left to MatchAttributeToLayout. Blocks come from ini
    ''' section AutoCad.AttributeValueLayout.F&lt;iList&gt; as keys 1, 2 and so on, and n.Layout
    ''' gives the tag to compare; a block without that key counts as found but is not checked. Error
    ''' counting and reporting work as in CheckAttributeValues.
    ''' </summary>
    Private Sub CheckAttributeValueLayout(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim BlockKeys() As String = New String() {}
        Dim tmpAttrValue As String
        Dim iBlock As Integer
        Dim iLayoutErrors As Integer = 0
        Dim oLayout As TeighaX.IAcadLayout
        Dim cBlock As TeighaX.IAcadBlock
        Dim xAtt As TeighaX.IAcadAttributeReference
        Dim AttributesCol As Object
        Dim Exists As Boolean
        Dim LayoutErrStr As String
        Dim tmpAttrLayout As String
        Dim tmpAttrValueErr As String
        Dim blockFound As Boolean
        Dim tmpBlockRef As TeighaX.IAcadBlockReference
        Dim tmpObj As Object

        ' Om det inte ska testas, så avsluta
        If iniFile.GetString("AutoCad.AttributeValueLayout", "AutoCad.AttributeValueLayout.F" & iList, "False") = "True" Then

            'Loopar igenom varje block och kontrollerar att namnet finns med som variabel
            For Each cBlock In odaApp.ActiveDocument.Blocks
                ' This uses the same contiguous key scan as the other checks: the list ends at the
                ' first empty key.
                iBlock = 1
                tmpAttrValue = iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, iBlock, "")
                Do Until tmpAttrValue = ""
                    If UCase(tmpAttrValue) = UCase(cBlock.Name) Then
                        ReDim Preserve BlockKeys(BlockKeys.Length)
                        BlockKeys(BlockKeys.Length - 1) = iBlock
                    End If
                    iBlock = iBlock + 1
                    tmpAttrValue = iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, iBlock, "")
                Loop
            Next
            ' Without any listed block in the drawing, one error is counted and the row is written
            ' regardless of ShowAll.
            If BlockKeys.Length = 0 Then
                iLayoutErrors = iLayoutErrors + 1
                LayoutErrStr = "<tr><td class=""nmiddle""><b>Layoutnamn = attributvärde</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen namnruta för matchning av attributvärde.</font></td></tr>"
                'Skriver lista
                ReportList(iPos) = ReportList(iPos) & LayoutErrStr
                FileListErrors(iPos) = FileListErrors(iPos) + iLayoutErrors
            Else

                LayoutErrStr = ""
                tmpAttrValueErr = ""
                For Each oLayout In odaApp.ActiveDocument.Layouts
                    ' Holds one message per layout. Each result below replaces the previous one
                    ' instead of appending, so when the block is placed several times in a layout
                    ' only the last message written is kept.
                    tmpAttrValueErr = ""
                    'Loopar igenom alla definierade block som kan godkänna layouten.
                    For iBlock = 0 To BlockKeys.Length - 1
                        blockFound = False
                        'Loopar igenom alla block i layouten
                        For Each tmpObj In oLayout.Block
                            If tmpObj.ObjectName = "AcDbBlockReference" Then
                                tmpBlockRef = tmpObj
                                'Om blocknamnen är lika så har vi igenno
                                If UCase(tmpBlockRef.Name) = UCase(iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, BlockKeys(iBlock), "")) Then

                                    ' Läser in attributens fält
                                    blockFound = True
                                    'Gå direkt på innehållet
                                    AttributesCol = tmpBlockRef.GetAttributes
                                    ' n.Layout names the attribute tag whose text must agree with
                                    ' the layout name.
                                    tmpAttrLayout = iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, BlockKeys(iBlock) & ".Layout", "")
                                    If tmpAttrLayout <> "" Then
                                        Exists = False
                                        For Each xAtt In AttributesCol
                                            If UCase(xAtt.TagString) = UCase(tmpAttrLayout) Then
                                                Exists = True
                                                ' The layout name and the attribute text are passed
                                                ' in, and the Boolean result alone decides pass or
                                                ' fail.
                                                If MatchAttributeToLayout(oLayout.Name, xAtt.TextString) Then
                                                    If ShowAll Then
                                                        tmpAttrValueErr = "<font color=green><img src=ok.gif>Layout " & WebUtility.HtmlEncode(oLayout.Name) & ", " & WebUtility.HtmlEncode(tmpBlockRef.Name) & ": " & WebUtility.HtmlEncode(xAtt.TagString) & " matchar layoutnamnet.</font>"
                                                    End If
                                                Else
                                                    tmpAttrValueErr = "<font color=red><img src=cancel.gif>Layout " & WebUtility.HtmlEncode(oLayout.Name) & ", " & WebUtility.HtmlEncode(tmpBlockRef.Name) & ": " & WebUtility.HtmlEncode(xAtt.TagString) & " matchar inte layoutnamnet.</font>"
                                                    ' The counter only goes from 0 to 1, so the check
                                                    ' adds at most one error however many layouts fail.
                                                    If iLayoutErrors = 0 Then iLayoutErrors = iLayoutErrors + 1
                                                End If
                                            End If
                                        Next
                                        ' The configured tag is absent from this reference, which
                                        ' counts as a failure.
                                        If Not Exists Then
                                            tmpAttrValueErr = "<font color=red><img src=cancel.gif>Layout " & WebUtility.HtmlEncode(oLayout.Name) & ", " & WebUtility.HtmlEncode(tmpBlockRef.Name) & ": " & tmpAttrLayout & " hittades ej.</font>"
                                            If iLayoutErrors = 0 Then iLayoutErrors = iLayoutErrors + 1
                                        End If
                                    End If
                                End If
                            End If
                        Next tmpObj
                        If tmpAttrValueErr <> "" Then
                            If LayoutErrStr <> "" Then LayoutErrStr = LayoutErrStr & "<br>"
                            LayoutErrStr = LayoutErrStr & tmpAttrValueErr
                        End If
                        ' This is checked after the full scan of the layout, so every reference of
                        ' the matched block is examined before moving to the next layout.
                        If blockFound Then Exit For
                    Next
                Next oLayout
                ' A row is written when it holds a failure or when ShowAll asks for passing
                ' entries; the count is added to the file's total either way.
                If LayoutErrStr <> "" Then
                    LayoutErrStr = "<tr><td class=""nmiddle""><b>Layoutnamn = attributvärde</b><td class=""wmiddle"">" & LayoutErrStr & "</td></tr>"
                    If iLayoutErrors = 0 And Not ShowAll Then
                        'Ingen redovisning
                    Else
                        ReportList(iPos) = ReportList(iPos) & LayoutErrStr
                    End If
                    FileListErrors(iPos) = FileListErrors(iPos) + iLayoutErrors
                End If
            End If
        End If
        'Lägger fel till totalt fel
        noOfglobalErrors = noOfglobalErrors + iLayoutErrors
    End Sub

#End Region

    ''' <summary>
    ''' Checks that each layout holds an approved drawing frame. Frames are listed as keys 1, 2 and
    ''' so on in ini section AutoCad.Frame.F&lt;iList&gt;. Setting n.Model to "True" approves frame
    ''' n for the model space layout, and setting n.Layout to "True" approves it for every paper
    ''' space layout; both default to False. A layout for which no listed frame is approved is not
    ''' checked and produces no message.
    ''' </summary>
    Private Sub CheckFrame(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim BlockKeys() As String = New String() {}
        Dim frameApplies As Boolean
        Dim iBlock As Integer
        Dim tmpBlockName As String
        Dim iLayoutErrors As Integer = 0
        Dim oLayout As TeighaX.IAcadLayout
        Dim cBlock As TeighaX.IAcadBlock
        Dim blockRef As TeighaX.IAcadBlockReference
        Dim frameFound As Boolean
        Dim approvedForModel As String
        Dim approvedForLayout As String
        Dim tmpLayoutstr As String

        'Är dessa tomma så finns inga krav för denna kontroll, därmed kontrolleras inget.
        If iniFile.GetString("AutoCad.Frame", "AutoCad.Frame.F" & iList, "False") = "True" Then

            'Lägger in alla godkända ritningsramar i en array
            For Each cBlock In odaApp.ActiveDocument.Blocks
                ' Collects the key numbers of listed frames that exist as block definitions,
                ' scanning keys until the first empty one.
                iBlock = 1
                tmpBlockName = iniFile.GetString("AutoCad.Frame.F" & iList, iBlock, "")
                Do Until tmpBlockName = ""
                    If UCase(tmpBlockName) = UCase(cBlock.Name) Then
                        ReDim Preserve BlockKeys(BlockKeys.Length)
                        BlockKeys(BlockKeys.Length - 1) = iBlock
                    End If
                    iBlock = iBlock + 1
                    tmpBlockName = iniFile.GetString("AutoCad.Frame.F" & iList, iBlock, "")
                Loop
            Next
            ' No listed frame exists in the drawing: one error, and the row is written even
            ' without ShowAll.
            If BlockKeys.Length = 0 Then
                iLayoutErrors = iLayoutErrors + 1
                'Skriver lista
                tmpLayoutstr = "<tr><td class=""nmiddle""><b>Ritningsram per layout</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen godkänd ritningsram.</font></td></tr>"
                ReportList(iPos) = ReportList(iPos) & tmpLayoutstr
                FileListErrors(iPos) = FileListErrors(iPos) + iLayoutErrors
            Else
                tmpLayoutstr = ""
                For Each oLayout In odaApp.ActiveDocument.Layouts
                    ' frameApplies records that at least one present frame is approved for this
                    ' layout's kind; frameFound records that a reference of such a frame sits in
                    ' the layout.
                    frameFound = False
                    frameApplies = False
                    For iBlock = 0 To BlockKeys.Length - 1
                        approvedForModel = iniFile.GetString("AutoCad.Frame.F" & iList, BlockKeys(iBlock) & ".Model", "False")
                        approvedForLayout = iniFile.GetString("AutoCad.Frame.F" & iList, BlockKeys(iBlock) & ".Layout", "False")
                        ' The model space layout is recognised by the name "Model" in any letter
                        ' case, and every other name counts as paper space. Example: if frame 1,
                        ' with Model=True and Layout=False, is the only frame present, only the
                        ' Model layout is checked, and paper layouts get no message.
                        If (approvedForModel = "True" And UCase(oLayout.Name) = "MODEL") Or _
                          (approvedForLayout = "True" And UCase(oLayout.Name) <> "MODEL") Then
                            frameApplies = True
                            ' Only block references whose name equals frame n's ini name count,
                            ' and the first one found ends the search for this layout.
                            For Each tmpobj In oLayout.Block
                                If tmpobj.ObjectName = "AcDbBlockReference" Then
                                    blockRef = tmpobj
                                    If UCase(blockRef.Name) = UCase(iniFile.GetString("AutoCad.Frame.F" & iList, BlockKeys(iBlock), "")) Then
                                        If tmpLayoutstr <> "" Then tmpLayoutstr = tmpLayoutstr & "<br>"
                                        If ShowAll Then
                                            tmpLayoutstr = tmpLayoutstr & "<font color=green><img src=ok.gif>" & WebUtility.HtmlEncode(oLayout.Name) & ": " & WebUtility.HtmlEncode(blockRef.Name)
                                        End If
                                        frameFound = True
                                        ' GoTo leaves the For Each loop at once and lands on
                                        ' End_Check, where frameFound stops the outer loop too, so
                                        ' later frames are not tried.
                                        GoTo End_Check
                                    End If
                                End If
                            Next tmpobj
                        End If
End_Check:
                        If frameFound Then Exit For
                    Next
                    ' A layout fails only when some frame was approved for it but none of those
                    ' frames was present.
                    If frameApplies AndAlso Not frameFound Then
                        ' The counter only goes from 0 to 1, so any number of layouts without a
                        ' frame counts as one error.
                        If iLayoutErrors = 0 Then iLayoutErrors = iLayoutErrors + 1
                        If tmpLayoutstr <> "" Then tmpLayoutstr = tmpLayoutstr & "<br>"
                        tmpLayoutstr = tmpLayoutstr & "<font color=red><img src=cancel.gif>" & WebUtility.HtmlEncode(oLayout.Name) & ": Layouten saknar godkänd ritningsram.</font>"
                    End If
                Next oLayout
                ' Rows holding only passing entries are kept back unless ShowAll is set; the error
                ' count is added either way.
                If tmpLayoutstr <> "" Then
                    tmpLayoutstr = "<tr><td class=""nmiddle""><b>Ritningsram per layout</b><td class=""wmiddle"">" & tmpLayoutstr & "</td></tr>"
                    If iLayoutErrors = 0 And Not ShowAll Then
                        'Ingen redovisning
                    Else
                        ReportList(iPos) = ReportList(iPos) & tmpLayoutstr
                    End If
                    FileListErrors(iPos) = FileListErrors(iPos) + iLayoutErrors
                End If
            End If
        End If
        'Lägger fel till totalt fel
        noOfglobalErrors = noOfglobalErrors + iLayoutErrors
    End Sub

End Class
