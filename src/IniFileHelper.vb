''' <summary>
''' Reads and writes Windows ini entries through GetPrivateProfileString and
''' WritePrivateProfileString, and moves characters across the 128 boundary. ReadIniValue reads into
''' a 500-character buffer with an empty built-in default and substitutes Def when the result is
''' empty, so an entry that exists but is blank also yields Def. TryWriteIniValue turns any
''' exception into False. ShiftAsciiHalf adds 128 to each character code below 128 and subtracts 128
''' from each code above it.
''' </summary>
Public NotInheritable Class IniFileHelper
    Shared Function ReadIniValue(ByVal Path As String, ByVal Section As String, ByVal Key As String, ByVal Def As String) As String
        Dim sb As Text.StringBuilder = New Text.StringBuilder(500)

        GetPrivateProfileString(Section, Key, String.Empty, sb, sb.Capacity, Path)

        ReadIniValue = sb.ToString
        If Len(ReadIniValue) = 0 Then
            ReadIniValue = Def
        End If
    End Function

    Shared Function TryWriteIniValue(ByVal Path As String, ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        Try
            TryWriteIniValue = WritePrivateProfileString(Section, Key, Value, Path)
        Catch ex As Exception
            TryWriteIniValue = False
        End Try
    End Function

    ''' <summary>
    ''' Decodeer een string.
    ''' </summary>
    ''' <param name="str">Te decoderen string.</param>
    ''' <returns>Gedecodeerde string.</returns>
    Public Shared Function ShiftAsciiHalf(ByVal str As String) As String
        Dim letter As String = String.Empty
        Dim i As Integer

        For i = 1 To Len(str)
            If Asc(Mid(str, i, 1)) < 128 Then
                letter = Asc(Mid(str, i, 1)) + 128
            ElseIf Asc(Mid(str, i, 1)) > 128 Then
                letter = Asc(Mid(str, i, 1)) - 128
            End If
            Mid(str, i, 1) = Chr(CInt(letter))
        Next
        Return str
    End Function
End Class
