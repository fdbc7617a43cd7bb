''' <summary>
''' Holds the shapes of client-file responses and requests. CustomerSearchResponse and
''' CustomerListResponse keep their lists under _embedded, and Cases and Applicants read through it,
''' so both throw a NullReferenceException when _embedded is Nothing. PersonDetails is filled by
''' LoadPersonDetails with every value as text and the birth date as yyyy-MM-dd, while Applicant
''' keeps its birth date as DateTime. NewCase and NoteRequest are filled by LoadNewCase and
''' LoadNote.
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

Public NotInheritable Class CustomerSearchResponse
    Public _embedded As CustomerFiles

    ''' <summary>
    ''' The dossiers of _embedded; throws when the response has no _embedded.
    ''' </summary>
    Public ReadOnly Property Cases As List(Of CaseResponse)
        Get
            Return _embedded.klantdossiers
        End Get
    End Property
End Class

Public NotInheritable Class CaseResponse
    Public id As Integer
    Public omschrijving As String
    Public aanmaakdatum As String
End Class

Public NotInheritable Class CustomerListResponse
    Public _embedded As ApplicantList

    ''' <summary>
    ''' The customers of _embedded; throws when the response has no _embedded.
    ''' </summary>
    Public ReadOnly Property Applicants As List(Of Applicant)
        Get
            Return _embedded.particulier
        End Get
    End Property
End Class

Public NotInheritable Class Applicant
    Public id As Integer
    Public achternaam As String
    Public geboortedatum As DateTime
End Class

Public NotInheritable Class NewCase
    Public omschrijving As String
End Class

Public NotInheritable Class NoteRequest
    Public tekst As String
End Class
