Imports System.IO

''' <summary>
''' Reads and writes the [section] key=value lines of one INI file.
''' </summary>
Public Class IniFile
    ''' <summary>
    ''' The file path every call works on. Each call rereads the whole file, and WriteString
    ''' rewrites it, so nothing is cached between calls.
    ''' </summary>
    Private m_FileName As String

    Public Sub New(ByVal FileName As String)
        m_FileName = FileName
    End Sub

    Private Function ReadLines() As List(Of String)
        ' A missing file reads as no lines, so GetString gives its default and WriteString creates
        ' the file with a new section.
        If File.Exists(m_FileName) Then Return New List(Of String)(File.ReadAllLines(m_FileName))
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Returns the index of the key's line in the section, or -1; InsertAt is the line after the section's
    ''' last entry (-1 when there is no such section).
    ''' </summary>
    Private Function FindKey(ByVal Lines As List(Of String), ByVal Section As String, ByVal Key As String, Optional ByRef InsertAt As Integer = -1) As Integer
        Dim bInSection As Boolean = False

        ' Reset to -1 so that, when no header matches, WriteString falls through to appending a
        ' new section.
        InsertAt = -1
        For i As Integer = 0 To Lines.Count - 1
            Dim strLine As String = Lines(i).Trim
            If strLine.StartsWith("[") Then
                ' Headers compare without regard to case. Any later header ends the section, so a
                ' key of the same name under another section is not matched.
                bInSection = (String.Compare(strLine, "[" & Section & "]", True) = 0)
                ' Starts just below the header, so an empty section still takes the new key
                ' directly after it.
                If bInSection Then InsertAt = i + 1
            ElseIf bInSection Then
                ' The key is the text before the first "=", trimmed and compared ignoring case.
                ' Lines without "=" are never keys.
                If strLine.Contains("=") AndAlso String.Compare(strLine.Substring(0, strLine.IndexOf("=")).Trim, Key, True) = 0 Then Return i
                ' Only non-blank lines move the insertion point. With a header at 0, an entry at 1
                ' and a blank at 2, InsertAt stays 2, so a new key goes above the blank separator.
                If strLine > "" Then InsertAt = i + 1
            End If
        Next
        Return -1
    End Function

    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim lines As List(Of String) = ReadLines()
        Dim intIndex As Integer = FindKey(lines, Section, Key)

        If intIndex < 0 Then Return DefaultValue
        ' Everything after the first "=" is the value, so a value may itself contain "=".
        Return lines(intIndex).Substring(lines(intIndex).IndexOf("=") + 1).Trim
    End Function

    Public Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim lines As List(Of String) = ReadLines()
        Dim intInsertAt As Integer
        Dim intIndex As Integer = FindKey(lines, Section, Key, intInsertAt)

        If intIndex >= 0 Then
            ' The line is rebuilt with the caller's spelling of Key, which drops the old spacing
            ' and case.
            lines(intIndex) = Key & "=" & Value
        ElseIf intInsertAt >= 0 Then
            lines.Insert(intInsertAt, Key & "=" & Value)
        Else
            ' The new section follows the last line with no blank line before it.
            lines.Add("[" & Section & "]")
            lines.Add(Key & "=" & Value)
        End If
        File.WriteAllLines(m_FileName, lines.ToArray)
    End Sub
End Class
