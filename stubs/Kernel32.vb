''' <summary>
''' Stand-in for the two profile functions of Windows' kernel32 that IniFileHelper calls, which
''' Linux does not have. It reads and writes the sections and keys of an INI file itself, matching
''' names without regard to case and taking "\" as a path separator, as Windows does; like Windows,
''' it answers False, and does not throw, when the file can't be written.
''' </summary>
Public Module Kernel32
    Public Function GetPrivateProfileString(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal returnedString As Text.StringBuilder, ByVal size As Integer, ByVal fileName As String) As Integer
        Dim lines As List(Of String) = ReadProfileLines(fileName)
        Dim index As Integer = FindProfileKey(lines, section, key)
        Dim value As String = defaultValue

        If index >= 0 Then
            value = lines(index).Substring(lines(index).IndexOf("="c) + 1).Trim()
        End If
        If value.Length > size - 1 Then
            value = value.Substring(0, size - 1)
        End If

        returnedString.Length = 0
        returnedString.Append(value)
        Return value.Length
    End Function

    Public Function WritePrivateProfileString(ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String) As Boolean
        Dim lines As List(Of String) = ReadProfileLines(fileName)
        Dim index As Integer = FindProfileKey(lines, section, key)

        If index >= 0 Then
            lines(index) = key & "=" & value
        Else
            Dim sectionIndex As Integer = lines.FindIndex(Function(line) IsProfileSection(line, section))
            If sectionIndex < 0 Then
                lines.Add("[" & section & "]")
                lines.Add(key & "=" & value)
            Else
                lines.Insert(sectionIndex + 1, key & "=" & value)
            End If
        End If

        Try
            IO.File.WriteAllLines(ProfilePath(fileName), lines)
        Catch ex As IO.IOException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
        Return True
    End Function

    Private Function ProfilePath(ByVal fileName As String) As String
        Return fileName.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    Private Function ReadProfileLines(ByVal fileName As String) As List(Of String)
        If IO.File.Exists(ProfilePath(fileName)) Then
            Return New List(Of String)(IO.File.ReadAllLines(ProfilePath(fileName)))
        End If
        Return New List(Of String)
    End Function

    Private Function IsProfileSection(ByVal line As String, ByVal section As String) As Boolean
        Return String.Equals(line.Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The index of the key's line within the section, or -1.
    ''' </summary>
    Private Function FindProfileKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String) As Integer
        Dim inSection As Boolean = False

        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            If line.StartsWith("[") Then
                inSection = IsProfileSection(line, section)
            ElseIf inSection AndAlso line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next
        Return -1
    End Function
End Module
