''' <summary>
''' The importer's jobs, run through Sub Main against the dossier API stand-in and MariaDB. The
''' stand-in keeps what it was sent, so names and contract numbers are new in every run.
''' </summary>
Public Class ImporterTests
    ''' <summary>
    ''' Eight hex digits from a fresh GUID. xUnit builds a new instance for each test, so each test
    ''' gets its own suffix for names and contract numbers.
    ''' </summary>
    Private ReadOnly run As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly importer As New DossierImporter(My.MySettings.Default.ApiBaseUrl, My.MySettings.Default.Username, IniFileHelper.ShiftAsciiHalf(My.MySettings.Default.Password))
    Private ReadOnly token As String = importer.GetAccessToken().access_token

    Private Shared Function G(ByVal number As Integer) As String
        Return StringCatalog.GetString(number)
    End Function

    ''' <summary>
    ''' Posts to the stand-in and gives the new id: what follows itemPath in the header that names
    ''' the new item.
    ''' </summary>
    Private Function Create(ByVal path As String, ByVal json As String, ByVal itemPath As String) As Long
        Using client As New Net.WebClient
            client.UploadString(My.MySettings.Default.ApiBaseUrl & path & "?" & G(937902807) & "=" & token, json)
            Return CLng(client.ResponseHeaders(G(937902865)).Substring(itemPath.Length))
        End Using
    End Function

    ''' <summary>
    ''' A dossier in the API holding the applicant, with an address.
    ''' </summary>
    Private Function CreateHeldDossier(ByVal lastName As String) As Long
        Dim dossierId As Long = Create(G(937902833), "{""omschrijving"":""Bestaand""}", G(937902786))
        Dim dossierPath As String = G(937902786) & dossierId
        ' This birth date and the last name match the applicant row that WriteRecord writes, so
        ' the importer's name search finds this dossier.
        Dim customerId As Long = Create(dossierPath & G(937902753), "{""achternaam"":""" & lastName & """,""geboortedatum"":""1980-05-01""}", dossierPath & G(937903051))
        Dim addressPath As String = dossierPath & G(937903051) & customerId & G(937903023)
        Create(addressPath, "{""straat"":""Dorpsstraat""}", addressPath)
        Return dossierId
    End Function

    ''' <summary>
    ''' An applicant row and a partner row, the applicant's client row and the dossier row.
    ''' </summary>
    Private Sub WriteRecord(ByVal recordId As Long, ByVal lastName As String, ByVal contract As String, ByVal remark As String, ByVal omschrijving As String)
        ' Three ids are used: the record itself, the applicant's client row at +1 and the
        ' partner's client row at +2. Polisnummer in the mutation rows points to the last two.
        TestDatabase.Clear(recordId)
        TestDatabase.Clear(recordId + 1)
        TestDatabase.Clear(recordId + 2)
        ' The applicant row carries the last name in Meldcode, the contract number in
        ' OpmerkingeninVolgwindown and the remark in Gebruiker. The partner row has neither a
        ' contract nor a remark.
        TestDatabase.Run("INSERT INTO mutatieklantdossiers (Klantnummer, Meldcode, Datumtijd, OpmerkingeninVolgwindown, Polisnummer, Gebruiker) VALUES (?, ?, '1980-05-01', ?, ?, ?), (?, ?, '1979-02-03', NULL, ?, NULL)", recordId, lastName, contract, recordId + 1, remark, recordId, "Partner" & run, recordId + 2)
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer, voornaam, achternaam, geboortedatum, telefoonnummer) VALUES (?, 'Piet', ?, '1980-05-01', '0301234567'), (?, 'Anna', ?, '1979-02-03', NULL)", recordId + 1, lastName, recordId + 2, "Partner" & run)
        TestDatabase.Run("INSERT INTO dossiers (klantnummer, omschrijving, contractnummer) VALUES (?, ?, ?)", recordId, omschrijving, contract)
    End Sub

    Private Function Import(ByVal recordId As Long) As String
        ' A single argument makes Main run ProcessDossier. The import's result is then read back
        ' from the report file written for this record.
        Program.Main({recordId.ToString()})
        Return Report(recordId)
    End Function

    Private Function Report(ByVal recordId As Long) As String
        Return IO.File.ReadAllText(IO.Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).FullName & G(937904628) & recordId & G(937904618))
    End Function

    Private Function DossiersWith(ByVal contract As String) As List(Of CaseResponse)
        Dim found As CustomerSearchResponse = importer.SearchCustomers(token, contract)
        Return If(found._embedded Is Nothing, New List(Of CaseResponse), found.Cases)
    End Function

    <Fact>
    Public Sub ConsoleReportListsTheDossiers()
        Dim dossierId As Long = Create(G(937902833), "{""omschrijving"":""Rapport " & run & """}", G(937902786))
        Dim output As New IO.StringWriter
        Console.SetOut(output)
        ' With empty input, any console read during the report gets end of input at once instead
        ' of waiting.
        Console.SetIn(New IO.StringReader(String.Empty))

        Program.Main({})

        ' Standard output is restored so later tests don't write into this test's StringWriter.
        Console.SetOut(New IO.StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        Assert.Contains(G(937909344) & dossierId & G(937909339) & "Rapport " & run & G(937909314), output.ToString())
    End Sub

    <Fact>
    Public Sub ContractModeWithoutContractNumberOnlyReports()
        WriteRecord(901, "Zonder" & run, Nothing, Nothing, "Zonder")

        Assert.Equal(G(937903645), Import(901))
    End Sub

    <Fact>
    Public Sub ContractModeCreatesTheDossierOfANewRecord()
        WriteRecord(904, "Nieuw" & run, "N-" & run, Nothing, "Nieuw " & run)

        ' The new dossier's id can't be read back under the catalog stand-in, so the job stops there.
        Assert.Equal(G(937903747), Import(904))
        Assert.Contains(importer.GetCases(token).Cases, Function(found) found.omschrijving = "Nieuw " & run)
    End Sub

    <Fact>
    Public Sub ContractModeReusesTheDossierHoldingTheApplicant()
        Dim dossierId As Long = CreateHeldDossier("Bekend" & run)
        WriteRecord(907, "Bekend" & run, "B-" & run, Nothing, "Bekend")

        Import(907)

        ' Exactly one dossier carries the new contract number, and it is the one that already held
        ' the applicant. The import added its loan application there instead of creating a
        ' dossier.
        Assert.Equal({dossierId}, DossiersWith("B-" & run).Select(Function(found) CLng(found.id)))
        Assert.Contains(importer.GetCustomerEntries(token, dossierId).Applicants, Function(entry) entry.achternaam = "Partner" & run)
        ' A second import of the same record gives a different report from the first.
        Assert.Equal(G(937903694), Import(907))
    End Sub

    <Fact>
    Public Sub ContractModeWithSeveralDossiersChangesNothing()
        CreateHeldDossier("Dubbel" & run)
        CreateHeldDossier("Dubbel" & run)
        WriteRecord(910, "Dubbel" & run, "D-" & run, Nothing, "Dubbel")

        Assert.Equal(G(937904472) & G(937903747), Import(910))
        ' Two dossiers hold the same applicant, so no loan application with this contract is
        ' posted anywhere.
        Assert.Empty(DossiersWith("D-" & run))
    End Sub

    <Fact>
    Public Sub ContractModeCreatesNothingWhenTheNameSearchFails()
        WriteRecord(922, "Storing" & run, "S-" & run, Nothing, "Storing")

        ' An API that gives a token, knows no dossier by the contract number and fails the name
        ' search; it would not answer a fourth request.
        Using api As New Net.HttpListener
            api.Prefixes.Add("http://127.0.0.1:5081/")
            api.Start()
            Dim answering As Threading.Tasks.Task = Threading.Tasks.Task.Run(
                Sub()
                    ' The Nothing entry makes the third answer a 503 with an empty body.
                    For Each answer In {"{""access_token"":""t""}", "{}", Nothing}
                        Dim context As Net.HttpListenerContext = api.GetContext()
                        context.Response.StatusCode = If(answer Is Nothing, 503, 200)
                        Dim body As Byte() = Text.Encoding.UTF8.GetBytes(If(answer, String.Empty))
                        context.Response.OutputStream.Write(body, 0, body.Length)
                        context.Response.Close()
                    Next
                End Sub)

            ' The listener checks no credentials, so any user and password will do.
            Call New DossierImporter("http://127.0.0.1:5081/", "importeur", "welkom01").ProcessDossier(922)
            ' GetContext waits for a request, so this returns only once the importer has made all
            ' three requests.
            answering.Wait()
        End Using

        Assert.Equal(G(937902647) & "503" & G(937903099) & G(937903747), Report(922))
    End Sub

    <Fact>
    Public Sub ContractModeReportsTheApiValidationErrors()
        WriteRecord(913, "Leeg" & run, "L-" & run, Nothing, String.Empty)

        Assert.Contains("omschrijving" & G(937910030) & "is verplicht", Import(913))
    End Sub

    <Fact>
    Public Sub RemarksModeReportsARemarkThatNamesNoKnownDossier()
        ' MySettings.Default is shared by all tests, so Finally sets contract mode back even when
        ' an assertion fails.
        My.MySettings.Default("SearchContractNr") = False
        Try
            WriteRecord(916, "Opmerking" & run, Nothing, "geen dossier", "Opmerking")
            Assert.Equal(G(937903900), Import(916))

            ' WriteRecord clears id 916 first, so the second import sees only the new remark.
            WriteRecord(916, "Opmerking" & run, Nothing, G(937904115) & " B", "Opmerking")
            Assert.Equal(G(937904085) & G(937904115) & G(937904066), Import(916))
        Finally
            My.MySettings.Default("SearchContractNr") = True
        End Try
    End Sub

    <Fact>
    Public Sub BatchWithoutRecordsLeavesItsLastClipboardText()
        TestDatabase.Clear(919)
        Clipboard.SetText("leeg")

        Program.Main({"batch", "919"})

        Assert.Equal(G(937902846), Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub BatchWithRecordsStopsAtTheHiddenTableName()
        TestDatabase.Clear(920)
        TestDatabase.Run("INSERT INTO klantdossiers (klantnummer) VALUES (920)")

        ' The exception is what the test expects once a batch has a row to process.
        Assert.Throws(Of NullReferenceException)(Sub() Program.Main({"batch", "920"}))
    End Sub
End Class
