''' <summary>
''' The public calls of DatabaseConnection, on rows that each test writes.
''' </summary>
Public Class DatabaseConnectionTests
    ''' <summary>
    ''' The two rows share Klantnummer 801, and the assertions read the first row as the applicant
    ''' and the second as the partner. Columns map as follows: Meldcode to the last name, Datumtijd
    ''' to the birth date, OpmerkingeninVolgwindown to the contract number, Polisnummer to the
    ''' client number and Gebruiker to the remarks.
    ''' </summary>
    <Fact>
    Public Sub LoadCustomerRecordReadsTheApplicantAndThePartnerRow()
        TestDatabase.Clear(801)
        TestDatabase.Run("INSERT INTO mutatieklantdossiers (Klantnummer, Meldcode, Datumtijd, OpmerkingeninVolgwindown, soortMeldcode, Polisnummer, Gebruiker) VALUES (801, 'Jansen', '1980-05-01', 'C-801', 1, 811, '12345 B'), (801, 'de Vries', '1979-02-03', NULL, 1, 812, NULL)")

        Dim record As CustomerRecord = New DatabaseConnection().LoadCustomerRecord(801)

        Assert.Equal("Jansen", record.LastName)
        Assert.Equal(New DateTime(1980, 5, 1), record.BirthDate)
        Assert.Equal("C-801", record.ContractNumber)
        Assert.Equal(811L, record.ClientNumber)
        Assert.Equal("12345 B", record.Remarks)
        Assert.Equal("de Vries", record.PartnerLastName)
        Assert.Equal(New DateTime(1979, 2, 3), record.PartnerBirthDate)
        Assert.Equal(812L, record.PartnerClientNumber)
    End Sub

    <Fact>
    Public Sub LoadPhoneContactTakesATenDigitNumberOrANineDigitOneWithItsZeroElseNothing()
        ' Client 802 has both numbers, so its telefoonnummer wins. Client 803 has no
        ' telefoonnummer, so mobielnummer is used. Client 804 has nine digits, which come back
        ' with a leading zero. Client 899 has no row, so the result is Nothing.
        For Each klantnummer In {802, 803, 804}
            TestDatabase.Clear(klantnummer)
        Next
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer, telefoonnummer, mobielnummer) VALUES (802, '0301234567', '0612345678'), (803, NULL, '0612345678'), (804, '301234567', NULL)")

        Assert.Equal("0301234567", New DatabaseConnection().LoadPhoneContact(802).naam)
        Assert.Equal("0612345678", New DatabaseConnection().LoadPhoneContact(803).naam)
        Assert.Equal("0301234567", New DatabaseConnection().LoadPhoneContact(804).naam)
        Assert.Null(New DatabaseConnection().LoadPhoneContact(899))
    End Sub

    <Fact>
    Public Sub LoadAccountNumberReadsTheClientsAccount()
        TestDatabase.Clear(805)
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer, rekeningnummer) VALUES (805, 'NL91ABNA0417164300')")

        Assert.Equal("NL91ABNA0417164300", New DatabaseConnection().LoadAccountNumber(805))
    End Sub

    <Fact>
    Public Sub UpdateRecordStatusAddsAMutationRow()
        ' UpdateRecordStatus copies VersaldeKredietnummer 8060 into Polisnummer and
        ' opmerkingenInVolgwindow 7 into OpmerkingeninVolgwindown, and writes Meldcode 0,
        ' soortMeldcode 4 and a fixed Gebruiker text.
        TestDatabase.Clear(806)
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer, VersaldeKredietnummer, opmerkingenInVolgwindow) VALUES (806, 8060, 7)")

        Call New DatabaseConnection().UpdateRecordStatus(806)

        ' CONCAT_WS skips NULL arguments, so a column left NULL would drop out of the joined
        ' string instead of leaving an empty field between bars.
        Assert.Equal("8060|0|4|7|Rekening- of polisnummer aangepast", TestDatabase.Scalar("SELECT CONCAT_WS('|', Polisnummer, Meldcode, soortMeldcode, OpmerkingeninVolgwindown, Gebruiker) FROM mutatieklantdossiers WHERE Klantnummer = 806"))
    End Sub

    <Fact>
    Public Sub ReadScalarValueFallsBackToDossiers()
        TestDatabase.Clear(807)
        TestDatabase.Clear(808)
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer, rekeningnummer) VALUES (807, 'NL02RABO0123456789')")
        TestDatabase.Run("INSERT INTO dossiers (klantnummer) VALUES (808)")
        ' LoadNewCase opens the connection (see CloseConnectionClosesIt) before the reads.
        Dim database As New DatabaseConnection
        database.LoadNewCase(807)

        ' Client 807 is found in klantdossiers. Client 808 is only in dossiers and comes back as a
        ' Long through the fallback. Client 899 is in neither table, so the result is Nothing.
        Assert.Equal("NL02RABO0123456789", database.ReadScalarValue("rekeningnummer", 807))
        Assert.Equal(808L, database.ReadScalarValue("klantnummer", 808))
        Assert.Null(database.ReadScalarValue("klantnummer", 899))
    End Sub

    <Fact>
    Public Sub FillDataSetCountsTheRows()
        TestDatabase.Clear(809)
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer) VALUES (809), (809)")

        ' Two klantdossiers rows for 809 give a count of 2, returned as a Long.
        Assert.Equal(2L, New DatabaseConnection().FillDataSet(New DataSet, 809))
    End Sub

    <Fact>
    Public Sub InsertRecordAddsItsRowInParameterOrder()
        ' This table is cleared by userid rather than through TestDatabase.Clear, so the single
        ' row read back is the one this test wrote.
        TestDatabase.Run("DELETE FROM handmatigeaanpassingen WHERE userid = 81000")

        Call New DatabaseConnection().InsertRecord(810, "code", "melding", 81000, "oud")

        ' The arguments land in Klantnummer, aanpassing, waarde, userid and oudewaarde, in that
        ' order.
        Assert.Equal("810|code|melding|oud", TestDatabase.Scalar("SELECT CONCAT_WS('|', Klantnummer, aanpassing, waarde, oudewaarde) FROM handmatigeaanpassingen WHERE userid = 81000"))
    End Sub

    <Fact>
    Public Sub ReplaceAssignmentAddsTheFolderRowElseRenamesTheMainFolder()
        TestDatabase.Clear(811)

        ' Client 811 has no folder rows, so a row with folderId "55" is added.
        Assert.True(New DatabaseConnection().ReplaceAssignment(811, "55"))

        Assert.Equal("55", TestDatabase.Scalar("SELECT folderId FROM dossiermappen WHERE klantnummer = 811"))

        ' The table's first row holds folder "10", and client 813 has a folder: its Hoofdfolder row
        ' takes the description.
        TestDatabase.Clear(813)
        ' REPLACE with id 1 overwrites whatever row held that id, so the table's first row is
        ' client 813's folder "10".
        TestDatabase.Run("REPLACE INTO dossiermappen (id, klantnummer, folderId, omschrijving) VALUES (1, 813, '10', 'Map')")
        TestDatabase.Run("INSERT INTO dossiermappen (klantnummer, folderId, omschrijving) VALUES (813, '11', 'Hoofdfolder')")

        Assert.True(New DatabaseConnection().ReplaceAssignment(813, "56"))

        ' Only the Hoofdfolder row changes: its omschrijving becomes the new id "56", and the row
        ' with id 1 keeps "Map".
        Assert.Equal("10:Map|11:56", TestDatabase.Scalar("SELECT GROUP_CONCAT(folderId, ':', omschrijving ORDER BY id SEPARATOR '|') FROM dossiermappen WHERE klantnummer = 813"))
    End Sub

    <Fact>
    Public Sub CloseConnectionClosesIt()
        Dim database As New DatabaseConnection
        database.LoadNewCase(812)
        Assert.Equal(ConnectionState.Open, database.Connection.State)

        database.CloseConnection()

        Assert.Equal(ConnectionState.Closed, database.Connection.State)
    End Sub
End Class
