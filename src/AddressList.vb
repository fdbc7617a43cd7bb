''' <summary>
''' The list is not created here and stays Nothing until assigned.
''' </summary>
Public NotInheritable Class AddressList
    Public adressen As List(Of Address)
End Class
