''' <summary>
''' The list is not created here, so it stays Nothing until a caller assigns one.
''' </summary>
Public NotInheritable Class CustomerFiles
    Public klantdossiers As List(Of CaseResponse)
End Class

Public NotInheritable Class ApplicantList
    Public particulier As List(Of Applicant)
End Class

Public NotInheritable Class PersonDetails
    Public geslacht As String
    Public initialen As String
    Public titel As String
    Public voornaam As String
    Public tussenvoegsel As String
    Public achternaam As String
    Public bsn As String
    Public geboortedatum As String
    Public burgerlijkestaat As String
End Class
