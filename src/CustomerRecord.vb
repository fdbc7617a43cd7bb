''' <summary>
''' Holds one client's newest and second-newest mutation as filled by LoadCustomerRecord; the
''' constructor starts all four strings as empty text rather than Nothing.
''' </summary>
Public NotInheritable Class CustomerRecord
    Sub New()
        ContractNumber = String.Empty
        LastName = String.Empty
        PartnerLastName = String.Empty
        Remarks = String.Empty
    End Sub

    Public ContractNumber As String
    Public ClientNumber As Int64
    Public LastName As String
    Public BirthDate As DateTime
    Public PartnerClientNumber As Int64
    Public PartnerLastName As String
    Public PartnerBirthDate As DateTime
    Public Remarks As String

End Class
