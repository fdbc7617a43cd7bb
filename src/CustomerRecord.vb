Public NotInheritable Class CustomerRecord
    ''' <summary>
    ''' Strings start empty, not Nothing, so fields skipped for null columns read as an empty
    ''' string.
    ''' </summary>
    Sub New()
        StatusCode = String.Empty
        Description = String.Empty
        SecondaryDescription = String.Empty
        Remarks = String.Empty
    End Sub

    Public StatusCode As String
    Public ReferenceNumber As Int64
    Public Description As String
    Public StartDate As DateTime
    Public SecondaryReferenceNumber As Int64
    Public SecondaryDescription As String
    Public EndDate As DateTime
    Public Remarks As String

End Class
