Imports System.IO

''' <summary>
''' Reads and writes an ini file: [section] headers and key=value lines, section and key names
''' matched without regard to case. A missing file, or an empty file name, reads as an empty ini.
''' An encrypted file (crypted True) is read line by line through FormMain.CryptLine.
''' </summary>
Public Class IniFile

    Private ReadOnly fileName As String
    Private ReadOnly lines As New List(Of String)

    Public Sub New(ByVal fileName As String, ByVal crypted As Boolean)
        Me.fileName = fileName
        If fileName <> "" AndAlso File.Exists(fileName) Then
            For Each line As String In File.ReadAllLines(fileName, System.Text.Encoding.Default)
                lines.Add(If(crypted, FormMain.CryptLine(line), line))
            Next
        End If
    End Sub

    Public Function GetString(ByVal section As String, ByVal key As String, ByVal [default] As String) As String
        Dim i As Integer = FindKey(section, key, Nothing)
        If i < 0 Then Return [default]
        Return lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
    End Function

    ''' <summary>
    ''' Sets the key, adding the section or the key where missing, and saves the file at once.
    ''' </summary>
    Public Sub WriteString(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim sectionEnd As Integer
        Dim i As Integer = FindKey(section, key, sectionEnd)
        If i >= 0 Then
            lines(i) = key & "=" & value
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
        File.WriteAllLines(fileName, lines, System.Text.Encoding.Default)
    End Sub

    ''' <summary>
    ''' Gives the line of the key in the section, or -1. sectionEnd is the line after the section's
    ''' last key=value line, or -1 when there is no such section.
    ''' </summary>
    Private Function FindKey(ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        sectionEnd = -1
        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection AndAlso line.Contains("=") Then
                If String.Equals(line.Substring(0, line.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
                sectionEnd = i + 1
            End If
        Next
        Return -1
    End Function

End Class
