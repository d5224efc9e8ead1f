' Checks whether a layout name matches a file name, allowing for certain substituted characters,
' and provides a character toggle and a character-sum checksum. The three functions share no
' state, and SimpleCrypt is Shared.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Function MatchLayoutToFilename(ByVal layoutstr As String, ByVal filestr As String) As Boolean
        ' Both strings are upper-cased, so every comparison below ignores case.
        layoutstr = UCase(layoutstr)
        filestr = UCase(filestr)
        MatchLayoutToFilename = False 'default
        If layoutstr = filestr Then Return True 'bästa och enklaste fallet
        ' Nu finns det massor med map, sub, lager, layout, doc, block
        ' namn som nekar till vanliga tecken i filnamn
        ' och ersätter tecken med
        ' bindestreck, understreck, mellanrum, punkt eller ingenting
        ' ; , = `
        Dim tmp As String
        ' Each block replaces all four of ; , = ` in the file name with one substitute, so file
        ' "A;B" matches layout "A-B" but not a layout mixing substitutes.
        tmp = filestr.Replace(";", "-")
        tmp = tmp.Replace(",", "-")
        tmp = tmp.Replace("=", "-")
        tmp = tmp.Replace("`", "-")
        If layoutstr = tmp Then Return True
        tmp = filestr.Replace(";", "_")
        tmp = tmp.Replace(",", "_")
        tmp = tmp.Replace("=", "_")
        tmp = tmp.Replace("`", "_")
        If layoutstr = tmp Then Return True
        tmp = filestr.Replace(";", " ")
        tmp = tmp.Replace(",", " ")
        tmp = tmp.Replace("=", " ")
        tmp = tmp.Replace("`", " ")
        If layoutstr = tmp Then Return True
        tmp = filestr.Replace(";", ".")
        tmp = tmp.Replace(",", ".")
        tmp = tmp.Replace("=", ".")
        tmp = tmp.Replace("`", ".")
        If layoutstr = tmp Then Return True
        ' The last variant drops the characters, so "A;B" matches "AB".
        tmp = filestr.Replace(";", "")
        tmp = tmp.Replace(",", "")
        tmp = tmp.Replace("=", "")
        tmp = tmp.Replace("`", "")
        If layoutstr = tmp Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Flips the high bit of each character code except '=', '[' and ']', which stay unchanged; "A"
    ''' (&amp;H41) becomes &amp;HC1, so applying it twice restores the text.
    ''' </summary>
    Friend Shared Function SimpleCrypt(ByVal Text As String) As String
        Dim i As Integer, B As String
        For i = 1 To Len(Text)
            If Asc(Mid$(Text, i, 1)) = &H3D Or Asc(Mid$(Text, i, 1)) = &H5B Or Asc(Mid$(Text, i, 1)) = &H5D Then
                B = Asc(Mid$(Text, i, 1))
            Else
                If Asc(Mid$(Text, i, 1)) < &H80 Then B = Asc(Mid$(Text, i, 1)) + &H80
                If Asc(Mid$(Text, i, 1)) > &H80 Then B = Asc(Mid$(Text, i, 1)) - &H80
            End If
            Mid$(Text, i, 1) = Chr(B)
        Next i
        Return Text
    End Function

    ''' <summary>
    ''' Sums the Asc codes, so "AB" gives 65+66=131, whatever the character order.
    ''' </summary>
    Private Function Checksum(ByVal Text As String) As Integer
        Dim i As Integer, B As Integer
        B = 0
        For i = 1 To Len(Text)
            B = B + Asc(Mid$(Text, i, 1))
        Next i
        Return B
    End Function

End Class
