''' <summary>
''' The six loaders that DossierImporter calls, on rows that each test writes.
''' </summary>
Public Class LoaderTests
    ''' <summary>
    ''' Each call first clears the client number so a rerun finds only the row written here; email
    ''' and notitie are typed Object so DBNull.Value can store SQL NULL.
    ''' </summary>
    Private Sub WriteClient(ByVal klantnummer As Long, ByVal email As Object, ByVal notitie As Object)
        TestDatabase.Clear(klantnummer)
        ' The three ? markers are positional ODBC parameters, filled in order: klantnummer, then
        ' email, then notitie.
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer, voornaam, achternaam, geboortedatum, straat, huisnummer, postcode, woonplaats, email, notitie) VALUES (?, 'Piet', 'Jansen', '1980-05-01', 'Dorpsstraat', '12a', '1234 AB', 'Utrecht', ?, ?)", klantnummer, email, notitie)
    End Sub

    <Fact>
    Public Sub LoadNewCaseReadsTheDossierDescription()
        TestDatabase.Clear(701)
        TestDatabase.Run("INSERT INTO dossiers (klantnummer, omschrijving) VALUES (701, 'Hypotheek Jansen')")

        Assert.Equal("Hypotheek Jansen", New DatabaseConnection().LoadNewCase(701).omschrijving)
        ' Nothing is written for 702 in this test, yet the loader is expected to return an object
        ' whose omschrijving is Nothing, not Nothing itself.
        Assert.Null(New DatabaseConnection().LoadNewCase(702).omschrijving)
    End Sub

    <Fact>
    Public Sub LoadPersonDetailsFormatsTheBirthDate()
        WriteClient(703, DBNull.Value, DBNull.Value)

        Dim person As PersonDetails = New DatabaseConnection().LoadPersonDetails(703)

        Assert.Equal("Piet", person.voornaam)
        Assert.Equal("Jansen", person.achternaam)
        ' The date column is expected back as text in year-month-day form.
        Assert.Equal("1980-05-01", person.geboortedatum)
        ' No tussenvoegsel is inserted, so the field is expected to stay Nothing.
        Assert.Null(person.tussenvoegsel)
    End Sub

    <Fact>
    Public Sub LoadAddressDetailsReadsTheAddress()
        WriteClient(704, DBNull.Value, DBNull.Value)

        Dim address As AddressDetails = New DatabaseConnection().LoadAddressDetails(704)

        Assert.Equal({"Dorpsstraat", "12a", "1234 AB", "Utrecht"}, {address.straat, address.huisnummer, address.postcode, address.woonplaats})
    End Sub

    <Fact>
    Public Sub LoadContactInfoGivesTheEmailElseNothing()
        WriteClient(705, "piet@example.org", DBNull.Value)
        WriteClient(706, DBNull.Value, DBNull.Value)

        Assert.Equal("piet@example.org", New DatabaseConnection().LoadContactInfo(705).naam)
        ' Unlike LoadNewCase, a NULL email is expected to give Nothing for the whole result.
        Assert.Null(New DatabaseConnection().LoadContactInfo(706))
    End Sub

    <Fact>
    Public Sub LoadNoteGivesTheNoteElseNothing()
        WriteClient(707, DBNull.Value, "Belt liever na vijven")
        ' An empty note is written to check that it counts the same as no note.
        WriteClient(708, DBNull.Value, "")

        Assert.Equal("Belt liever na vijven", New DatabaseConnection().LoadNote(707).tekst)
        Assert.Null(New DatabaseConnection().LoadNote(708))
    End Sub

    <Fact>
    Public Sub LoadLoanApplicationLinksTheIdsItIsGiven()
        TestDatabase.Clear(709)
        TestDatabase.Run("INSERT INTO dossiers (klantnummer, omschrijving, contractnummer, leenbedrag, aanvraagVerzonden) VALUES (709, 'Lening', 'C-709', 25000.50, '2026-11-30')")

        ' The second applicant id is 0, which is expected to leave only applicant 11 in the list.
        Dim loan As LoanApplication = New DatabaseConnection().LoadLoanApplication(709, 11, 0, 13, 14)

        Assert.Equal("C-709", loan.contractnummer)
        ' The stored 25000.50 is compared as the Decimal 25000.5.
        Assert.Equal(25000.5D, loan.leenbedrag)
        Assert.Equal("2026-11-30", loan.aanvraagVerzonden)
        Assert.Equal({11}, loan.aanvragersParticulier.Select(Function(a) a.id))
        Assert.Equal(11, loan.eersteAanvrager.id)
        Assert.Equal(13, loan.correspondentieadres.id)
        Assert.Equal(14, loan.bestaandePropositie.id)
        ' With 12 in place of 0, both applicants are expected, in argument order.
        Assert.Equal({11, 12}, New DatabaseConnection().LoadLoanApplication(709, 11, 12, 13, 14).aanvragersParticulier.Select(Function(a) a.id))
    End Sub
End Class
