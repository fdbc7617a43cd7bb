''' <summary>
''' Stand-in for the program's hidden string catalog, which is not part of these files. It answers
''' each number with its own digits (937902807 gives "937902807") and holds none of the real
''' strings. The dossier API stand-in compiles this same file, so both sides meet on these values.
''' </summary>
Public NotInheritable Class StringCatalog
    Public Shared Function GetString(ByVal number As Integer) As String
        Return number.ToString()
    End Function
End Class
