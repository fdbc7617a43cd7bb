''' <summary>
''' The list is not created here and stays Nothing until assigned.
''' </summary>
Public NotInheritable Class AddressList
    Public adressen As List(Of Address)
End Class

Public NotInheritable Class CustomerDetail
    Public _embedded As AddressList

    ''' <summary>
    ''' The addresses of _embedded; throws when the response has no _embedded.
    ''' </summary>
    Public ReadOnly Property Addresses As List(Of Address)
        Get
            Return _embedded.adressen
        End Get
    End Property
End Class

Public NotInheritable Class Address
    Public id As Integer
End Class

''' <summary>
''' An address posted under a customer.
''' </summary>
Public NotInheritable Class AddressDetails
    Public straat As String
    Public huisnummer As String
    Public postcode As String
    Public woonplaats As String
End Class
