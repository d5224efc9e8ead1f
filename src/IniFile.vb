''' <summary>
''' Reads and writes a Windows INI file in managed code: [Section] heads and key=value lines, names
''' compared without regard to case, spaces around names and values dropped. A missing file,
''' section or key gives the default. With crypt True the file is as ButtonCrypt_Click writes it,
''' and each line is decoded the same way before it is parsed.
''' </summary>
Public Class IniFile

    Private ReadOnly path As String
    Private ReadOnly lines As New List(Of String)

    Public Sub New(ByVal path As String, ByVal crypt As Boolean)
        Me.path = path
        If path = "" OrElse Not System.IO.File.Exists(path) Then Exit Sub
        For Each s As String In System.IO.File.ReadAllLines(path, System.Text.Encoding.Default)
            If Not crypt Then
                lines.Add(s)
            ElseIf InStr(s, "Ìéãåîóå=ñð") = 1 Then
                lines.Add("License=" & s.Substring(8))
            Else
                lines.Add(FormMain.SimpleCrypt(s))
            End If
        Next
    End Sub

    Public Function GetString(ByVal section As String, ByVal key As String, ByVal [default] As String) As String
        Dim sectionEnd As Integer
        Dim i As Integer = Find(section, key, sectionEnd)
        If i < 0 Then Return [default]
        Return lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
    End Function

    ''' <summary>Sets the key, adding the file, the section or the key when missing; every other line stays.</summary>
    Public Sub WriteString(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim sectionEnd As Integer
        Dim i As Integer = Find(section, key, sectionEnd)
        If i >= 0 Then
            lines(i) = key & "=" & value
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
        System.IO.File.WriteAllLines(path, lines.ToArray(), System.Text.Encoding.Default)
    End Sub

    ''' <summary>
    ''' The index of the key's line in the first section of that name, or -1. sectionEnd gets the
    ''' index just after that section's last line, or -1 when there is no such section.
    ''' </summary>
    Private Function Find(ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        sectionEnd = -1
        For i As Integer = 0 To lines.Count - 1
            Dim s As String = lines(i).Trim()
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                If inSection Then Return -1
                inSection = String.Equals(s.Substring(1, s.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection AndAlso s <> "" Then
                sectionEnd = i + 1
                Dim eq As Integer = s.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(s.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function

End Class
