''' <summary>
''' Holds one person's address record in private fields, each read and written only through its own
''' Get and Set method pair. The setters store the value unchanged and the getters return it as
''' stored, with no checks, so any value is accepted, including Nothing or an end date before the
''' start date. Until set, the integer fields read 0, the dates DateTime.MinValue, and the strings
''' and ExtraData Nothing. ExtraData holds a reference to an ExtraDataRecord, so changes to that
''' object show through every record that points at it.
''' </summary>
Public NotInheritable Class PersonAddressRecord
    Private _recordNumber As Integer
    Private _referenceCode As String
    Private _title As String
    Private _firstName As String
    Private _lastName As String
    Private _city As String
    Private _street As String
    Private _postalCode As String
    Private _sequence As Integer
    Private _count As Integer
    Private _remark As String
    Private _startDate As DateTime
    Private _endDate As DateTime
    Private _extraData As ExtraDataRecord

    Public Function GetRecordNumber() As Integer
        Return _recordNumber
    End Function

    Public Sub SetRecordNumber(ByVal value As Integer)
        _recordNumber = value
    End Sub

    Public Function GetReferenceCode() As String
        Return _referenceCode
    End Function

    Public Sub SetReferenceCode(ByVal value As String)
        _referenceCode = value
    End Sub

    Public Function GetTitle() As String
        Return _title
    End Function

    Public Sub SetTitle(ByVal value As String)
        _title = value
    End Sub

    Public Function GetFirstName() As String
        Return _firstName
    End Function

    Public Sub SetFirstName(ByVal value As String)
        _firstName = value
    End Sub

    Public Function GetLastName() As String
        Return _lastName
    End Function

    Public Sub SetLastName(ByVal value As String)
        _lastName = value
    End Sub

    Public Function GetCity() As String
        Return _city
    End Function

    Public Sub SetCity(ByVal value As String)
        _city = value
    End Sub

    Public Function GetStreet() As String
        Return _street
    End Function

    Public Sub SetStreet(ByVal value As String)
        _street = value
    End Sub

    Public Function GetPostalCode() As String
        Return _postalCode
    End Function

    Public Sub SetPostalCode(ByVal value As String)
        _postalCode = value
    End Sub

    Public Function GetSequence() As Integer
        Return _sequence
    End Function

    Public Sub SetSequence(ByVal value As Integer)
        _sequence = value
    End Sub

    Public Function GetCount() As Integer
        Return _count
    End Function

    Public Sub SetCount(ByVal value As Integer)
        _count = value
    End Sub

    Public Function GetRemark() As String
        Return _remark
    End Function

    Public Sub SetRemark(ByVal value As String)
        _remark = value
    End Sub

    Public Function GetStartDate() As DateTime
        Return _startDate
    End Function

    Public Sub SetStartDate(ByVal value As DateTime)
        _startDate = value
    End Sub

    Public Function GetEndDate() As DateTime
        Return _endDate
    End Function

    Public Sub SetEndDate(ByVal value As DateTime)
        _endDate = value
    End Sub

    Public Function GetExtraData() As ExtraDataRecord
        Return _extraData
    End Function

    Public Sub SetExtraData(ByVal value As ExtraDataRecord)
        _extraData = value
    End Sub
End Class

''' <summary>
''' Extra data of a PersonAddressRecord; nothing reads its content.
''' </summary>
Public NotInheritable Class ExtraDataRecord
End Class
