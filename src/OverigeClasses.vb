Public NotInheritable Class ContactInfo
    Public naam As String
    Public type As String
End Class

''' <summary>
''' Holds the same two fields as ContactInfo, declared in the opposite order.
''' </summary>
Public NotInheritable Class CaseSubject
    Public type As String
    Public naam As String
End Class

Public NotInheritable Class ConnectionSettings
    Public LoginName As String
    Public LoginPassword As String
    Public Server As String
    Public Database As String
    Public UserName As String
    Public Password As String
    Public BaseUrl As String

    ''' <summary>
    ''' Sets only server, database, user and password; LoginName, LoginPassword and BaseUrl keep
    ''' their previous values.
    ''' </summary>
    Public Sub SetConnectionParameters(ByVal serverNaam As String, ByVal databaseNaam As String, ByVal gebruiker As String, ByVal wachtwoord As String)
        Server = serverNaam
        Database = databaseNaam
        UserName = gebruiker
        Password = wachtwoord
    End Sub
End Class

Public NotInheritable Class ValidationResult
    ''' <summary>
    ''' De eigenschap Errors bevat alle fouten die naar de buitenwereld verspreid zullen worden.
    ''' </summary>
    Public Property errors As ErrorDetail()
End Class

Public NotInheritable Class ErrorDetail
    ''' <summary>
    ''' De eigenschap path bevat de naam van de property van het formulier waarop de fout betrekking heeft. De naam van de property is hetzelfde als die in de database, en wordt gecreeerd in het aanmaken van de algemene instanties.
    ''' </summary>
    Public Property path As String

    ''' <summary>
    ''' De eigenschap message bevat de tekst van de fout die verspreid zal worden.
    ''' </summary>
    Public Property message As String

End Class

Public NotInheritable Class TokenResponse
    Public access_token As String
End Class

Public NotInheritable Class OwnerAssignment
    Public id As Integer
    Public type As String
End Class

Public NotInheritable Class NameRequest
    Public naam As String
End Class

''' <summary>
''' Posted empty with an action.
''' </summary>
Public NotInheritable Class ParameterSet
End Class

Public NotInheritable Class ValidationErrorResponse
    Public _embedded As ValidationResult
End Class

Public Enum TBEnum
    ''' <summary>
    ''' The number in the ODBC data source name, FasterWeb1.
    ''' </summary>
    user_id = 1
End Enum
