' Imports customer records from a local database into a REST dossier service, either one record at
' a time through ProcessDossier or a whole batch through ProcessBatch. For each record the code
' finds a dossier by contract number and then by last name and birth date, or, when the
' SearchContractNr setting is off, by a dossier id taken from the record's remarks. It then
' creates or reuses the dossier, applicant, address and optional partner, and ends by posting a
' task item and a workflow item. Every helper except GetAccessToken builds a new RestClient on
' apiConnection.BaseUrl and sends the token as a query parameter, so after any change to
' apiConnection a new token must be fetched before the next call. Outcomes and API errors gather
' in the shared reportText field and are appended to the record's report file, while the create
' and update helpers write each request body and response to the log file at apiLogPath.
Imports RestSharp
Imports RestSharp.Authenticators
Imports Newtonsoft.Json

''' <summary>
''' Each instance holds one ConnectionSettings object and one report buffer that its methods read
''' and change, so every call depends on the connection state and report text the previous call left
''' behind.
''' </summary>
Friend NotInheritable Class DossierImporter

#Region "fields"
    ''' <summary>
    ''' Set once by the constructor, with the construction date in the file name, so a long-lived
    ''' instance keeps writing to the same log after midnight.
    ''' </summary>
    Private apiLogPath As String
    ''' <summary>
    ''' Both are reset for each record by ProcessDossier and ProcessBatch. SearchCustomers,
    ''' SearchCustomersByBirthDate and AppendError append to reportText, so their messages reach a
    ''' file only when a process method writes the buffer out.
    ''' </summary>
    Private reportPath, reportText As String
    ''' <summary>
    ''' Mutable connection state: SetConnectionParameters and the second-account branch change it,
    ''' and GetAccessToken and every request helper read BaseUrl from it at call time.
    ''' </summary>
    Private apiConnection As ConnectionSettings
#End Region

#Region "constructor"
    ''' <summary>
    ''' Only stores the connection values; no request is sent until a process method or
    ''' ShowConsoleReport calls GetAccessToken.
    ''' </summary>
    Public Sub New(apiBaseUrl As String, userName As String, password As String)
        ' The base directory is joined with a catalog path template, and today's date, formatted
        ' by a catalog pattern, is placed into it; SearchCustomersByBirthDate formats birth dates
        ' with that same pattern.
        apiLogPath = String.Format(AppDomain.CurrentDomain.BaseDirectory & StringCatalog.GetString(937904222), DateTime.Today.ToString(StringCatalog.GetString(937904197)))

        apiConnection = New ConnectionSettings()
        apiConnection.LoginName = userName
        ' GetAccessToken sends LoginName and LoginPassword as the Basic auth user and password.
        apiConnection.LoginPassword = password
        apiConnection.BaseUrl = apiBaseUrl

        ' Installs the starting parameter set. Later branches swap only the first value for
        ' another catalog entry and keep the other three, and ProcessBatch reinstalls this same
        ' set at the start of each record.
        apiConnection.SetConnectionParameters(StringCatalog.GetString(937904182), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))
    End Sub
#End Region

#Region "public methods"
    ''' <summary>
    ''' Imports one record and writes its report file. Compared with ProcessBatch it pauses between
    ''' steps, calls UpdateCaseStatus on dossiers it creates, calls SetCaseSubject in
    ''' contract-number mode, adds a missing partner to a found dossier, calls CloseCase and stores
    ''' the workflow item id through ReplaceAssignment; it writes no result row.
    ''' </summary>
    Public Sub ProcessDossier(recordId As Long)
        ' The token comes from whatever account and parameter set apiConnection holds now. This
        ' method switches both without restoring them, so a second call on the same instance
        ' starts from the last set used.
        Dim token As TokenResponse = GetAccessToken()

        ' Nothing assigned to a Long is 0; every guard below treats 0 as not found or not created
        ' and a value above 0 as a usable id.
        Dim dossierId As Long = Nothing,
            applicantId As Long = Nothing,
            partnerId As Long = Nothing,
            addressId As Long = Nothing

        Dim record As CustomerRecord
        ' One database connection serves every load for this record and is closed near the end
        ' through CloseConnection.
        Dim database As New DatabaseConnection

        ' One report file per record: the parent of the application folder, a catalog prefix, the
        ' record id and a catalog suffix, so record 42 and record 43 never share a file.
        reportPath = GetParentDirectory(System.AppDomain.CurrentDomain.BaseDirectory) & StringCatalog.GetString(937904628) & recordId.ToString & StringCatalog.GetString(937904618)

        ' The old report is deleted first because the text is written with AppendAllText at the
        ' end; without this a rerun would add to the previous run's text.
        If IO.File.Exists(reportPath) Then
            IO.File.Delete(reportPath)
        End If
        ' Cleared because SearchCustomers and AppendError append to this field during the calls
        ' below.
        reportText = String.Empty

        ' The setting chooses between the search-and-create path and the path that takes the
        ' dossier id from the record's remarks.
        If My.Settings.SearchContractNr Then
            record = database.LoadCustomerRecord(recordId)

            ' An empty ContractNumber only writes a report line.
            If record.ContractNumber.Length > 0 Then
                ' A result of Nothing means a status other than 200, which SearchCustomers has
                ' already written to the report; nothing else is done for the record then.
                Dim contractSearch As CustomerSearchResponse = SearchCustomers(token.access_token, record.ContractNumber)
                ' Pause(1) waits about a second while keeping the message loop running; this
                ' method pauses before several steps, ProcessBatch only once per record.
                Pause(1)
                If Not contractSearch Is Nothing Then
                    ' _embedded is Nothing when the contract number matched no dossier; only then
                    ' is the name and birth-date search tried. A hit by contract number only
                    ' writes a report line.
                    If contractSearch._embedded Is Nothing Then
                        Dim nameSearch As CustomerSearchResponse = SearchCustomersByBirthDate(token.access_token, record.LastName, record.BirthDate)

                        ' No dossier with this name and birth date either, so a new dossier,
                        ' applicant, address and contact data are created.
                        If nameSearch Is Nothing Then
                            ' The failed search has written its status to the report; nothing is
                            ' created.
                        ElseIf nameSearch._embedded Is Nothing Then
                            ' Dossier creation runs under another first connection parameter, so
                            ' the set is swapped and a token for it is fetched next.
                            apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))

                            token = GetAccessToken()

                            ' LoadNewCase builds the dossier body from the record id.
                            Dim dossierRequest As NewCase = database.LoadNewCase(recordId)

                            ' CreateDossier returns 0 on any failure; then nothing else is created
                            ' and the final guard appends the failure line to the report.
                            dossierId = CreateDossier(token.access_token, dossierRequest)
                            If dossierId > 0 Then
                                Pause(1)

                                ' The applicant's person, address, phone, contact and note data
                                ' are all keyed by the record's ClientNumber.
                                Dim person As PersonDetails = database.LoadPersonDetails(record.ClientNumber)

                                ' The role catalog value passed here marks the applicant; the
                                ' partner calls pass a different catalog value.
                                applicantId = AddCustomer(token.access_token, dossierId, person, StringCatalog.GetString(937904583))

                                If applicantId > 0 Then
                                    Dim address As AddressDetails = database.LoadAddressDetails(record.ClientNumber)

                                    ' addressId gates the rest: with 0, no status, phone, contact,
                                    ' note or partner is posted, and the final guard fails.
                                    addressId = AddAddress(token.access_token, dossierId, applicantId, address)

                                    If addressId > 0 Then
                                        ' Only UpdateCaseStatus runs under this parameter set; the
                                        ' block below switches back. A token is fetched after each
                                        ' switch.
                                        apiConnection.SetConnectionParameters(StringCatalog.GetString(937904556), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))
                                        token = GetAccessToken()

                                        ' The address id is passed as the status id.
                                        UpdateCaseStatus(token.access_token, dossierId, addressId)

                                        apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))
                                        token = GetAccessToken()

                                        ' Phone, contact and note are each optional and skipped
                                        ' when the loader returns Nothing; their returned ids are
                                        ' ignored, so a failure only adds AppendError text to the
                                        ' report.
                                        Dim phone As ContactInfo = database.LoadPhoneContact(record.ClientNumber)
                                        If Not phone Is Nothing Then
                                            AddPhone(token.access_token, dossierId, applicantId, phone)
                                        End If

                                        Dim contact As ContactInfo = database.LoadContactInfo(record.ClientNumber)
                                        If Not contact Is Nothing Then
                                            AddContact(token.access_token, dossierId, applicantId, contact)
                                        End If

                                        Dim note As NoteRequest = database.LoadNote(record.ClientNumber)
                                        If Not note Is Nothing Then
                                            AddNote(token.access_token, dossierId, applicantId, note)
                                        End If

                                        ' A non-empty PartnerLastName means there is a
                                        ' partner. Partner failures do not block the task and
                                        ' workflow step, which only checks dossier, applicant and
                                        ' address.
                                        If record.PartnerLastName.Length > 0 Then
                                            Pause(1)
                                            ' person is reused for the partner, whose data are
                                            ' keyed by PartnerClientNumber.
                                            person = database.LoadPersonDetails(record.PartnerClientNumber)
                                            partnerId = AddCustomer(token.access_token, dossierId, person, StringCatalog.GetString(937904534))

                                            If partnerId > 0 Then
                                                phone = database.LoadPhoneContact(record.PartnerClientNumber)
                                                If Not phone Is Nothing Then
                                                    AddPhone(token.access_token, dossierId, partnerId, phone)
                                                End If

                                                contact = database.LoadContactInfo(record.PartnerClientNumber)
                                                If Not contact Is Nothing Then
                                                    AddContact(token.access_token, dossierId, partnerId, contact)
                                                End If

                                                note = database.LoadNote(record.PartnerClientNumber)
                                                If Not note Is Nothing Then
                                                    AddNote(token.access_token, dossierId, partnerId, note)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Exactly one found dossier is reused. Zero or several write a report
                            ' line and leave dossierId at 0, so the final guard also appends its
                            ' failure line.
                            If nameSearch._embedded.klantdossiers.Count = 1 Then
                                dossierId = nameSearch._embedded.klantdossiers(0).id

                                ' CInt narrows the Long id; an id above Integer.MaxValue throws
                                ' OverflowException here.
                                Dim customerList As CustomerListResponse = GetCustomerEntries(token.access_token, CInt(dossierId))

                                ' Each entry is tested against both the applicant and the partner;
                                ' if several entries pass the same test, the last one wins.
                                For Each entry In customerList.Applicants
                                    ' Birth dates are compared as strings formatted with one
                                    ' catalog pattern, so only the parts that pattern prints
                                    ' count. VB's And evaluates every operand, and an empty
                                    ' LastName makes the whole test False.
                                    If record.LastName.Length > 0 And entry.achternaam = record.LastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.BirthDate.ToString(StringCatalog.GetString(937904516)) Then
                                        applicantId = entry.id

                                        ' GetCustomerDetail reads the path AddAddress posts to;
                                        ' its Addresses supply the address id that the workflow
                                        ' item needs.
                                        Dim detail As CustomerDetail = GetCustomerDetail(token.access_token, dossierId, applicantId)
                                        ' Takes the first address of the matched applicant. An
                                        ' empty Addresses list, or a Nothing detail, throws.
                                        addressId = detail.Addresses()(0).id
                                    End If

                                    ' The partner matches on PartnerLastName and
                                    ' PartnerBirthDate. One entry can set both applicantId and
                                    ' partnerId if its data fits both tests.
                                    If record.PartnerLastName.Length > 0 And entry.achternaam = record.PartnerLastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.PartnerBirthDate.ToString(StringCatalog.GetString(937904516)) Then
                                        partnerId = entry.id
                                    End If
                                Next

                                ' The dossier already holds the applicant but not the partner,
                                ' while the record names one, so the partner is added here. The
                                ' owner assignment posts the applicant's address to the same
                                ' path AddAddress uses.
                                If applicantId > 0 And partnerId = 0 And record.PartnerClientNumber > 0 Then
                                    Pause(1)
                                    ' Posting to the found dossier needs the creation parameter
                                    ' set, so it is installed and a token for it fetched before
                                    ' the owner assignment.
                                    apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))

                                    token = GetAccessToken()

                                    ' The assignment carries the first address id of the matched
                                    ' applicant, found in the loop above, and a fixed catalog type
                                    ' value.
                                    Dim assignment As New OwnerAssignment()
                                    assignment.id = addressId
                                    assignment.type = StringCatalog.GetString(937904501)

                                    ' The returned id is ignored; the partner is added whether or
                                    ' not this post succeeded.
                                    AssignDossierOwner(token.access_token, dossierId, applicantId, assignment)
                                    Dim partner As PersonDetails = database.LoadPersonDetails(record.PartnerClientNumber)
                                    partnerId = AddCustomer(token.access_token, dossierId, partner, StringCatalog.GetString(937904534))

                                    If partnerId > 0 Then
                                        Dim partnerPhone As ContactInfo = database.LoadPhoneContact(record.PartnerClientNumber)
                                        If Not partnerPhone Is Nothing Then
                                            AddPhone(token.access_token, dossierId, partnerId, partnerPhone)
                                        End If

                                        Dim partnerContact As ContactInfo = database.LoadContactInfo(record.PartnerClientNumber)
                                        If Not partnerContact Is Nothing Then
                                            AddContact(token.access_token, dossierId, partnerId, partnerContact)
                                        End If

                                        Dim partnerNote As NoteRequest = database.LoadNote(record.PartnerClientNumber)
                                        If Not partnerNote Is Nothing Then
                                            AddNote(token.access_token, dossierId, partnerId, partnerNote)
                                        End If
                                    End If
                                End If
                            Else
                                reportText &= StringCatalog.GetString(937904472)
                            End If
                        End If

                        ' Task and workflow items are created only when dossier, applicant and
                        ' address all exist. The partner is optional; partnerId stays 0 without
                        ' one.
                        If dossierId > 0 And applicantId > 0 And addressId > 0 Then
                            Pause(1)
                            ' The lookup branches may still run under the first parameter set, so
                            ' the creation set is installed again and a fresh token fetched before
                            ' the subject, task and workflow posts.
                            apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))
                            token = GetAccessToken()

                            ' The subject type and name are fixed catalog values, the same for
                            ' every dossier; SetCaseSubject's result is ignored.
                            Dim subject As New CaseSubject
                            subject.type = StringCatalog.GetString(937903840)
                            subject.naam = StringCatalog.GetString(937903828)

                            SetCaseSubject(token.access_token, dossierId, subject)

                            Dim taskRequest As New NameRequest()
                            taskRequest.naam = StringCatalog.GetString(937903810)
                            ' taskItemId is 0 if the task post failed, and is still passed to
                            ' LoadLoanApplication.
                            Dim taskItemId As Long = CreateTaskItem(token.access_token, dossierId, taskRequest)
                            ' LoadLoanApplication builds the workflow body from every id gathered;
                            ' partnerId stays 0 when no partner was found or added.
                            Dim loanRequest As LoanApplication = database.LoadLoanApplication(recordId, applicantId, partnerId, addressId, taskItemId)

                            ' The Long dossierId passes to an Integer parameter by implicit
                            ' narrowing, so it must fit in Integer.
                            Dim workflowItemId As Long = CreateWorkflowItem(token.access_token, dossierId, loanRequest)
                            If workflowItemId > 0 Then
                                reportText &= StringCatalog.GetString(937903786)

                                ' A WorkflowId setting of 0 or less skips CloseCase here; unlike
                                ' the remarks path, there is no database fallback.
                                If My.Settings.WorkflowId > 0 Then
                                    CloseCase(token.access_token, dossierId, workflowItemId, My.Settings.WorkflowId)
                                End If

                                ' The new workflow item id is stored as text for this record
                                ' through ReplaceAssignment.
                                database.ReplaceAssignment(recordId, workflowItemId.ToString)
                            Else
                                reportText &= StringCatalog.GetString(937903747)
                            End If

                        Else
                            reportText &= StringCatalog.GetString(937903747)
                        End If
                    Else
                        ' A contract-number hit appends its own report line and creates nothing.
                        reportText &= StringCatalog.GetString(937903694)
                    End If
                End If
            Else
                reportText &= StringCatalog.GetString(937903645)
            End If
        Else
            ' Remarks mode: the record's remarks must match a catalog regex before anything is
            ' requested.
            record = database.LoadCustomerRecord(recordId)

            Dim remarks As String = record.Remarks
            Dim suffix As String = String.Empty

            Dim remarksPattern As New System.Text.RegularExpressions.Regex(StringCatalog.GetString(937904115))
            If remarksPattern.Match(remarks).Success Then
                ' The dossier id is everything but the last two characters, the suffix is the last
                ' one: with an eight-character remarks value, characters 1 to 6 become the id,
                ' character 7 is dropped and character 8 is the suffix. The string converts to
                ' Long implicitly and throws if it is not numeric.
                dossierId = remarks.Substring(0, remarks.Length - 2)
                suffix = remarks.Substring(remarks.Length - 1)

                ' A matching suffix points every later call of this instance at the second
                ' account: host, Basic user and password are all replaced, and a token of that
                ' account is fetched.
                If suffix = StringCatalog.GetString(937904093) Then
                    apiConnection.LoginName = My.Settings.Username2
                    ' The stored second password passes through IniFileHelper.ShiftAsciiHalf
                    ' before it is used for Basic auth.
                    apiConnection.LoginPassword = IniFileHelper.ShiftAsciiHalf(My.Settings.Password2)
                    apiConnection.BaseUrl = My.Settings.ApiBaseUrl2
                    token = GetAccessToken()
                End If

                ' GetCase does not check the status; the test below treats both Nothing and an id
                ' of 0 as a missing dossier and reports its id.
                Dim existingCase As CaseResponse = GetCase(token.access_token, CInt(dossierId))
                ' OrElse stops before id is read on Nothing.
                If existingCase Is Nothing OrElse existingCase.id = 0 Then
                    reportText &= StringCatalog.GetString(937904085) & dossierId.ToString() & StringCatalog.GetString(937904066)

                Else
                    ' This path has no exactly-one test, since the remarks fix the dossier; the
                    ' applicant and partner are found by name and birth date as in the search
                    ' path.
                    Dim customerList As CustomerListResponse = GetCustomerEntries(token.access_token, CInt(dossierId))

                    For Each entry In customerList.Applicants
                        If record.LastName.Length > 0 And entry.achternaam = record.LastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.BirthDate.ToString(StringCatalog.GetString(937904516)) Then
                            applicantId = entry.id

                            Dim detail As CustomerDetail = GetCustomerDetail(token.access_token, dossierId, applicantId)
                            addressId = detail.Addresses()(0).id

                        End If

                        If record.PartnerLastName.Length > 0 And entry.achternaam = record.PartnerLastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.PartnerBirthDate.ToString(StringCatalog.GetString(937904516)) Then
                            partnerId = entry.id

                        End If
                    Next

                    ' dossierId comes from the remarks, so this guard mainly checks that the
                    ' applicant and an address were found.
                    If dossierId > 0 And applicantId > 0 And addressId > 0 Then
                        ' As in the search path, the creation parameter set and a fresh token are
                        ' needed before the task and workflow posts.
                        apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))
                        token = GetAccessToken()

                        Dim taskRequest As New NameRequest()
                        taskRequest.naam = StringCatalog.GetString(937903810)
                        Dim taskItemId As Long = CreateTaskItem(token.access_token, dossierId, taskRequest)
                        Dim workflowItemId As Long
                        Dim loanRequest As LoanApplication = database.LoadLoanApplication(recordId, applicantId, partnerId, addressId, taskItemId)

                        workflowItemId = CreateWorkflowItem(token.access_token, dossierId, loanRequest)
                        If workflowItemId > 0 Then
                            reportText &= StringCatalog.GetString(937903786)

                            ' Without a WorkflowId setting above 0, a value read from the database
                            ' through ReadScalarValue is used instead.
                            If My.Settings.WorkflowId > 0 Then
                                CloseCase(token.access_token, dossierId, workflowItemId, My.Settings.WorkflowId)
                            Else
                                ' Nothing, or a value that converts to 0 or less, skips CloseCase.
                                Dim defaultWorkflowId As Object = database.ReadScalarValue(StringCatalog.GetString(937904029), StringCatalog.GetString(937904012))
                                If Not defaultWorkflowId Is Nothing Then
                                    If CInt(defaultWorkflowId) > 0 Then
                                        CloseCase(token.access_token, dossierId, workflowItemId, CLng(defaultWorkflowId))
                                    End If
                                End If
                            End If

                        Else
                            reportText &= StringCatalog.GetString(937903747)
                        End If
                    Else
                        ' Failing the applicant-or-address guard in remarks mode writes a line
                        ' different from the one used in search mode.
                        reportText &= StringCatalog.GetString(937904006)
                    End If
                End If


            Else
                ' Remarks that do not match the pattern only write a report line.
                reportText &= StringCatalog.GetString(937903900)
            End If
        End If

        database.CloseConnection()

        ' The report file is created here even when reportText is empty, since AppendAllText
        ' creates a missing file.
        IO.File.AppendAllText(reportPath, reportText)
    End Sub

    ''' <summary>
    ''' Imports every record of a batch in one loop, writing a report file and a result row for
    ''' each. Compared with ProcessDossier it pauses once per record, does not call
    ''' UpdateCaseStatus, SetCaseSubject, CloseCase or ReplaceAssignment, does not add a partner to
    ''' a found dossier, and restores the constructor's account after a record that switched to the
    ''' second one.
    ''' </summary>
    Public Sub ProcessBatch(batchId As Long)
        ' One token serves the first record; later records reuse the last token fetched, since the
        ' per-record reset of the parameter set below fetches no new one.
        Dim token As TokenResponse = GetAccessToken()

        Dim dossierId As Long = Nothing,
            applicantId As Long = Nothing,
            partnerId As Long = Nothing,
            addressId As Long = Nothing

        Dim record As CustomerRecord
        Dim database As New DatabaseConnection

        Dim person As PersonDetails, batch As New DataSet
        ' FillDataSet loads the batch rows and returns their count; with 0 the loop body never
        ' runs, and only the connection is closed and the final clipboard text set.
        Dim recordCount As Long = database.FillDataSet(batch, batchId)
        Dim index As Long
        Dim recordId As Long
        Dim resultCode As String, resultMessage As String
        Dim progress As Decimal
        ' The constructor's account is saved so that records whose remarks switch to the second
        ' account can be undone afterwards.
        Dim firstLoginName As String = apiConnection.LoginName, firstLoginPassword As String = apiConnection.LoginPassword, firstBaseUrl As String = apiConnection.BaseUrl
        For index = 1 To recordCount
            Pause(1)

            ' The loop counts from 1 for the progress figure, so the row index is one less; the
            ' cell value converts to Long implicitly.
            recordId = batch.Tables(StringCatalog.GetString(937903310)).Rows(index - 1).Item(StringCatalog.GetString(937903298))

            ' index and recordCount are Long, so / gives a Double, and Math.Round uses banker's
            ' rounding: with 8 records, record 1 gives 12.5 and rounds to 12, record 4 gives 50,
            ' record 8 gives 100.
            progress = Math.Round(100 * index / recordCount)
            ' Progress is published as clipboard text, a catalog prefix followed by the
            ' percentage.
            Clipboard.SetText(StringCatalog.GetString(937903281) & progress.ToString)

            ' resultCode is a String, so 0 is stored as "0". Every path below sets it.
            resultCode = 0
            resultMessage = String.Empty

            ' reportText, the ids and the parameter set are reset per record so that nothing found
            ' for one record carries into the next.
            reportText = String.Empty

            dossierId = 0
            applicantId = 0
            partnerId = 0
            addressId = 0

            apiConnection.SetConnectionParameters(StringCatalog.GetString(937904182), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))

            reportPath = GetParentDirectory(System.AppDomain.CurrentDomain.BaseDirectory) & StringCatalog.GetString(937904628) & recordId.ToString & StringCatalog.GetString(937904618)

            If IO.File.Exists(reportPath) Then
                IO.File.Delete(reportPath)
            End If


            If My.Settings.SearchContractNr Then
                record = database.LoadCustomerRecord(recordId)

                If record.ContractNumber.Length > 0 Then
                    ' No pause follows this search here, unlike in ProcessDossier.
                    Dim contractSearch As CustomerSearchResponse = SearchCustomers(token.access_token, record.ContractNumber)
                    ' A failed search has written its status to the report.
                    If contractSearch Is Nothing Then
                        ' A failed contract search sets the catalog failure code but no message;
                        ' the status text is already in the report.
                        resultCode = StringCatalog.GetString(937903273)
                    ElseIf contractSearch._embedded Is Nothing Then
                        Dim nameSearch As CustomerSearchResponse = SearchCustomersByBirthDate(token.access_token, record.LastName, record.BirthDate)

                        ' Nothing here leaves dossierId at 0, so the guard below sets the failure
                        ' code and message.
                        If nameSearch Is Nothing Then
                            ' The failed search has written its status to the report.
                        ElseIf nameSearch._embedded Is Nothing Then
                            apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))

                            token = GetAccessToken()

                            Dim dossierRequest As NewCase = database.LoadNewCase(recordId)

                            dossierId = CreateDossier(token.access_token, dossierRequest)
                            If dossierId > 0 Then
                                person = database.LoadPersonDetails(record.ClientNumber)

                                ' The applicant role catalog value matches the one ProcessDossier
                                ' uses.
                                applicantId = AddCustomer(token.access_token, dossierId, person, StringCatalog.GetString(937904583))

                                If applicantId > 0 Then
                                    Dim address As AddressDetails = database.LoadAddressDetails(record.ClientNumber)

                                    addressId = AddAddress(token.access_token, dossierId, applicantId, address)

                                    ' Unlike ProcessDossier, no status is set on the new dossier
                                    ' before phone, contact and note are posted.
                                    If addressId > 0 Then
                                        Dim phone As ContactInfo = database.LoadPhoneContact(record.ClientNumber)
                                        If Not phone Is Nothing Then
                                            AddPhone(token.access_token, dossierId, applicantId, phone)
                                        End If

                                        Dim contact As ContactInfo = database.LoadContactInfo(record.ClientNumber)
                                        If Not contact Is Nothing Then
                                            AddContact(token.access_token, dossierId, applicantId, contact)
                                        End If

                                        Dim note As NoteRequest = database.LoadNote(record.ClientNumber)
                                        If Not note Is Nothing Then
                                            AddNote(token.access_token, dossierId, applicantId, note)
                                        End If

                                        If record.PartnerLastName.Length > 0 Then
                                            person = database.LoadPersonDetails(record.PartnerClientNumber)
                                            partnerId = AddCustomer(token.access_token, dossierId, person, StringCatalog.GetString(937904534))

                                            If partnerId > 0 Then
                                                phone = database.LoadPhoneContact(record.PartnerClientNumber)
                                                If Not phone Is Nothing Then
                                                    AddPhone(token.access_token, dossierId, partnerId, phone)
                                                End If

                                                contact = database.LoadContactInfo(record.PartnerClientNumber)
                                                If Not contact Is Nothing Then
                                                    AddContact(token.access_token, dossierId, partnerId, contact)
                                                End If

                                                note = database.LoadNote(record.PartnerClientNumber)
                                                If Not note Is Nothing Then
                                                    AddNote(token.access_token, dossierId, partnerId, note)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' With exactly one dossier found, only ids are gathered; a partner
                            ' missing from that dossier is not added in batch mode.
                            If nameSearch._embedded.klantdossiers.Count = 1 Then
                                dossierId = nameSearch._embedded.klantdossiers(0).id

                                Dim customerList As CustomerListResponse = GetCustomerEntries(token.access_token, CInt(dossierId))

                                For Each entry In customerList.Applicants
                                    If record.LastName.Length > 0 And entry.achternaam = record.LastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.BirthDate.ToString(StringCatalog.GetString(937904516)) Then
                                        applicantId = entry.id

                                        Dim detail As CustomerDetail = GetCustomerDetail(token.access_token, dossierId, applicantId)
                                        addressId = detail.Addresses()(0).id
                                    End If

                                    If record.PartnerLastName.Length > 0 And entry.achternaam = record.PartnerLastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.PartnerBirthDate.ToString(StringCatalog.GetString(937904516)) Then
                                        partnerId = entry.id
                                    End If
                                Next
                            Else
                                ' No or several dossiers set the failure code and a message; the
                                ' guard below then overwrites the message with its own.
                                reportText &= StringCatalog.GetString(937904472)
                                resultCode = StringCatalog.GetString(937903273)
                                resultMessage = StringCatalog.GetString(937903261)
                            End If
                        End If

                        ' Task and workflow items need all three ids; partnerId may be 0.
                        If dossierId > 0 And applicantId > 0 And addressId > 0 Then

                            apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))
                            token = GetAccessToken()

                            Dim taskRequest As New NameRequest()
                            taskRequest.naam = StringCatalog.GetString(937903810)
                            Dim taskItemId As Long = CreateTaskItem(token.access_token, dossierId, taskRequest)
                            Dim loanRequest As LoanApplication = database.LoadLoanApplication(recordId, applicantId, partnerId, addressId, taskItemId)

                            ' The workflow item id is only tested, not kept; batch mode neither
                            ' closes it nor stores it.
                            If CreateWorkflowItem(token.access_token, dossierId, loanRequest) > 0 Then
                                reportText &= StringCatalog.GetString(937903786)

                                ' InsertRecord stores whichever code and message the branches
                                ' left, here the catalog success pair.
                                resultCode = StringCatalog.GetString(937903147)
                                resultMessage = StringCatalog.GetString(937903132)
                            Else
                                reportText &= StringCatalog.GetString(937903747)

                                resultCode = StringCatalog.GetString(937903273)
                                resultMessage = StringCatalog.GetString(937903611)
                            End If
                        Else
                            reportText &= StringCatalog.GetString(937903747)

                            resultCode = StringCatalog.GetString(937903273)
                            resultMessage = StringCatalog.GetString(937903611)

                        End If
                    Else
                        ' A contract-number hit counts as a failure in batch mode, with its own
                        ' message.
                        reportText &= StringCatalog.GetString(937903694)

                        resultCode = StringCatalog.GetString(937903273)
                        resultMessage = StringCatalog.GetString(937903556)
                    End If
                Else
                    ' An empty contract number also counts as a failure.
                    reportText &= StringCatalog.GetString(937903645)

                    resultCode = StringCatalog.GetString(937903273)
                    resultMessage = StringCatalog.GetString(937903513)

                End If
            Else
                ' Remarks mode works as in ProcessDossier, except that failures also set the
                ' result code.
                record = database.LoadCustomerRecord(recordId)

                Dim remarks As String = record.Remarks
                Dim suffix As String = String.Empty

                Dim remarksPattern As New System.Text.RegularExpressions.Regex(StringCatalog.GetString(937904115))
                If remarksPattern.Match(remarks).Success Then
                    dossierId = remarks.Substring(0, remarks.Length - 2)
                    suffix = remarks.Substring(remarks.Length - 1)

                    If suffix = StringCatalog.GetString(937904093) Then
                        apiConnection.LoginName = My.Settings.Username2
                        apiConnection.LoginPassword = IniFileHelper.ShiftAsciiHalf(My.Settings.Password2)
                        apiConnection.BaseUrl = My.Settings.ApiBaseUrl2
                        token = GetAccessToken()
                    End If

                    Dim existingCase As CaseResponse = GetCase(token.access_token, CInt(dossierId))
                    If existingCase Is Nothing OrElse existingCase.id = 0 Then
                        reportText &= StringCatalog.GetString(937904085) & dossierId.ToString() & StringCatalog.GetString(937904066)
                        ' A dossier that is not found keeps an empty result message.
                        resultCode = StringCatalog.GetString(937903273)

                    Else
                        Dim customerList As CustomerListResponse = GetCustomerEntries(token.access_token, CInt(dossierId))

                        For Each entry In customerList.Applicants
                            If record.LastName.Length > 0 And entry.achternaam = record.LastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.BirthDate.ToString(StringCatalog.GetString(937904516)) Then
                                applicantId = entry.id

                                Dim detail As CustomerDetail = GetCustomerDetail(token.access_token, dossierId, applicantId)
                                addressId = detail.Addresses()(0).id

                            End If

                            If record.PartnerLastName.Length > 0 And entry.achternaam = record.PartnerLastName And entry.geboortedatum.ToString(StringCatalog.GetString(937904516)) = record.PartnerBirthDate.ToString(StringCatalog.GetString(937904516)) Then
                                partnerId = entry.id

                            End If
                        Next

                        If dossierId > 0 And applicantId > 0 And addressId > 0 Then
                            apiConnection.SetConnectionParameters(StringCatalog.GetString(937904605), StringCatalog.GetString(937904158), StringCatalog.GetString(937904145), StringCatalog.GetString(937904137))
                            token = GetAccessToken()

                            Dim taskRequest As New NameRequest()
                            taskRequest.naam = StringCatalog.GetString(937903810)
                            Dim taskItemId As Long = CreateTaskItem(token.access_token, dossierId, taskRequest)
                            Dim loanRequest As LoanApplication = database.LoadLoanApplication(recordId, applicantId, partnerId, addressId, taskItemId)

                            If CreateWorkflowItem(token.access_token, dossierId, loanRequest) > 0 Then
                                reportText &= StringCatalog.GetString(937903786)

                                resultCode = StringCatalog.GetString(937903147)
                                resultMessage = StringCatalog.GetString(937903132)
                            Else
                                reportText &= StringCatalog.GetString(937903747)

                                resultCode = StringCatalog.GetString(937903273)
                                resultMessage = StringCatalog.GetString(937903611)
                            End If
                        Else
                            ' Failing this guard writes a report line of its own and leaves the
                            ' result message empty.
                            reportText &= StringCatalog.GetString(937903469)
                            resultCode = StringCatalog.GetString(937903273)

                        End If
                    End If

                    ' The next record goes back to the constructor's account.
                    If suffix = StringCatalog.GetString(937904093) Then
                        apiConnection.LoginName = firstLoginName
                        apiConnection.LoginPassword = firstLoginPassword
                        apiConnection.BaseUrl = firstBaseUrl
                        ' The token is fetched again so the next record's requests run under the
                        ' restored account.
                        token = GetAccessToken()
                    End If
                Else
                    reportText &= StringCatalog.GetString(937903900)
                    resultCode = StringCatalog.GetString(937903273)
                End If
            End If

            ' One result row per record, written whether it succeeded or failed, with the batch id
            ' and a fixed catalog value.
            database.InsertRecord(recordId, resultCode, resultMessage, batchId, StringCatalog.GetString(937903365))

            ' Appended after the row is stored; the file was deleted at the top of this iteration.
            IO.File.AppendAllText(reportPath, reportText)
        Next

        ' The database connection stays open across all records and closes once after the loop.
        database.CloseConnection()

        ' A final catalog message replaces the progress text on the clipboard.
        Clipboard.SetText(StringCatalog.GetString(937902846))
    End Sub

    ''' <summary>
    ''' Lists dossiers with a GET on the path CreateDossier posts to. The status is not checked, so
    ''' any body is handed to the deserializer; ShowConsoleReport calls it.
    ''' </summary>
    Public Function GetCases(token As String) As CustomerSearchResponse
        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902833), Method.GET)

        ' Every helper sets TLS 1.2 process-wide before it sends; the setting affects all
        ' ServicePointManager connections in the process.
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        ' The token travels as a query parameter whose name is the same catalog value in every
        ' helper.
        request.AddQueryParameter(StringCatalog.GetString(937902807), token)

        Dim response As IRestResponse = client.Execute(request)
        Return JsonConvert.DeserializeObject(Of CustomerSearchResponse)(response.Content)
    End Function

    ''' <summary>
    ''' Fetches one dossier by appending its id to the shared dossier base path; like GetCases it
    ''' returns whatever the body deserializes to, without a status check.
    ''' </summary>
    Public Function GetCase(token As String, dossierId As Integer) As CaseResponse
        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString(), Method.GET)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)

        Dim response As IRestResponse = client.Execute(request)
        Return JsonConvert.DeserializeObject(Of CaseResponse)(response.Content)
    End Function

    ''' <summary>
    ''' Lists the customers of a dossier; AddCustomer posts to this same path.
    ''' </summary>
    Public Function GetCustomerEntries(token As String, dossierId As Integer) As CustomerListResponse
        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937902753), Method.GET)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)

        Dim response As IRestResponse = client.Execute(request)
        Return JsonConvert.DeserializeObject(Of CustomerListResponse)(response.Content)
    End Function

    ''' <summary>
    ''' Searches dossiers by contract number. A 200 body is deserialized, and an empty result shows
    ''' up as _embedded being Nothing, which callers treat as no match, while Nothing itself marks a
    ''' failed request.
    ''' </summary>
    Public Function SearchCustomers(token As String, contractNumber As String) As CustomerSearchResponse
        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786), Method.GET)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddQueryParameter(StringCatalog.GetString(937902724), contractNumber)

        Dim response As IRestResponse = client.Execute(request)

        Select Case response.StatusCode
            Case Net.HttpStatusCode.OK
                Return JsonConvert.DeserializeObject(Of CustomerSearchResponse)(response.Content)
            Case Else
                'error
                IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902705) + response.StatusCode.ToString() + StringCatalog.GetString(937902682) + response.Content + StringCatalog.GetString(937902652))
                ' & converts the status enum to its number while ToString in the log gives its
                ' name, so a 404 appears as NotFound in the log and as 404 in the report.
                reportText &= StringCatalog.GetString(937902647) & response.StatusCode & StringCatalog.GetString(937903099) & response.Content
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Same search path as SearchCustomers, filtered by last name and birth date instead of
    ''' contract number.
    ''' </summary>
    Public Function SearchCustomersByBirthDate(token As String, lastName As String, birthDate As DateTime) As CustomerSearchResponse
        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786), Method.GET)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddQueryParameter(StringCatalog.GetString(937903086), lastName)
        ' VB's Format applies the catalog date pattern, the one also used in the log file name.
        request.AddQueryParameter(StringCatalog.GetString(937903071), Format(birthDate, StringCatalog.GetString(937904197)))

        Dim response As IRestResponse = client.Execute(request)

        ' As in SearchCustomers, any status other than 200 is logged and Nothing is returned.
        Select Case response.StatusCode
            Case Net.HttpStatusCode.OK
                Return JsonConvert.DeserializeObject(Of CustomerSearchResponse)(response.Content)
            Case Else
                IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902705) + response.StatusCode.ToString() + StringCatalog.GetString(937902682) + response.Content + StringCatalog.GetString(937902652))
                reportText &= StringCatalog.GetString(937902647) & response.StatusCode & StringCatalog.GetString(937903099) & response.Content
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Reads one customer of a dossier from the path AddAddress and AssignDossierOwner post to; the
    ''' status is not checked.
    ''' </summary>
    Public Function GetCustomerDetail(token As String, dossierId As Long, customerId As Long) As CustomerDetail
        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937903051) & customerId.ToString() & StringCatalog.GetString(937903023), Method.GET)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)

        Dim response As IRestResponse = client.Execute(request)
        Return JsonConvert.DeserializeObject(Of CustomerDetail)(response.Content)
    End Function

    ''' <summary>
    ''' Creates a dossier by posting to the path GetCases reads. The steps here recur in every
    ''' create helper: send JSON without null properties, log three lines, and return the id parsed
    ''' from a response header on 201, or 0 with report text otherwise.
    ''' </summary>
    Public Function CreateDossier(token As String, dossier As NewCase) As Long
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902833), Method.POST)

        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        ' Null properties are left out of the JSON body, so an unset optional field is not sent at
        ' all.
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(dossier, jsonSettings), ParameterType.RequestBody)
        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902945))
        ' The body is serialized a second time for the log with the same settings, so the logged
        ' JSON matches the sent one.
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(dossier, jsonSettings) + StringCatalog.GetString(937902906))
        ' The status number and body of every response go to the log, successes included.
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        ' Only 201 Created yields an id: the first group of the catalog regex applied to the
        ' header with the catalog name, converted implicitly to Long, so a captured 1234 gives
        ' 1234. With no such header or no match, the result stays 0 despite the 201.
        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then
                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            ' A 400 passes the body to AppendError for its validation messages with an empty
            ' status; any other failure passes only the status number, so its body reaches the log
            ' but not the report.
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902327), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902327), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Adds a person to a dossier under the role given as a query parameter and returns the new
    ''' customer id, or 0, in the same way as CreateDossier.
    ''' </summary>
    Public Function AddCustomer(token As String, dossierId As Long, details As PersonDetails, role As String) As Long
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937902753), Method.POST)

        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        ' role is a catalog value chosen by the caller; applicant and partner use different ones.
        request.AddQueryParameter(StringCatalog.GetString(937902304), role)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(details, jsonSettings), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902298))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(details, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then
                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then

                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902278), String.Empty, response.Content)

            Else
                AppendError(StringCatalog.GetString(937902278), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts a phone entry under one customer and returns its id or 0; the callers here ignore the
    ''' result.
    ''' </summary>
    Public Function AddPhone(token As String, dossierId As Long, customerId As Long, phone As ContactInfo) As Long
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937903051) & customerId.ToString() & StringCatalog.GetString(937902261), Method.POST)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(phone, jsonSettings), ParameterType.RequestBody)
        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902236))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(phone, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then
                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902209), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902209), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts a contact entry under one customer; it takes the same ContactInfo type as AddPhone but
    ''' uses a different path suffix.
    ''' </summary>
    Public Function AddContact(token As String, dossierId As Long, customerId As Long, contact As ContactInfo) As Long
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937903051) & customerId.ToString() & StringCatalog.GetString(937902185), Method.POST)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(contact, jsonSettings), ParameterType.RequestBody)
        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902166))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(contact, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))


        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then
                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902143), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902143), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts a note under one customer and returns its id or 0; its failures are reported under
    ''' their own catalog action name.
    ''' </summary>
    Public Function AddNote(token As String, dossierId As Long, customerId As Long, note As NoteRequest) As Long
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937903051) & customerId.ToString() & StringCatalog.GetString(937902123), Method.POST)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(note, jsonSettings), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902098))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(note, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then

                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902583), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902583), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts an address under one customer and returns its id, or 0. ProcessDossier needs this id
    ''' before it creates task or workflow items.
    ''' </summary>
    Public Function AddAddress(token As String, dossierId As Long, customerId As Long, address As AddressDetails) As Long
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937903051) & customerId.ToString() & StringCatalog.GetString(937903023), Method.POST)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(address, jsonSettings), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902552))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(address, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then

                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902532), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902532), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts to the same path as AddAddress, with an OwnerAssignment body.
    ''' </summary>
    Public Function AssignDossierOwner(token As String, dossierId As Long, customerId As Long, assignment As OwnerAssignment) As Long
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937903051) & customerId.ToString() & StringCatalog.GetString(937903023), Method.POST)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(assignment, jsonSettings), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        ' Its own log marker tells these entries apart from AddAddress entries on the same path.
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902523))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(assignment, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then

                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902495), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902495), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts the workflow body to the dossier and returns its id or 0. createdId is Long but the
    ''' result is Integer, so an id above Integer.MaxValue throws on return.
    ''' </summary>
    Public Function CreateWorkflowItem(token As String, dossierId As Integer, loanRequest As LoanApplication) As Integer
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937902470), Method.POST)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(loanRequest, jsonSettings), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902442))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(loanRequest, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then

                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902416), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902416), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts a named task item and returns its id or 0, narrowed to Integer as in
    ''' CreateWorkflowItem.
    ''' </summary>
    Public Function CreateTaskItem(token As String, dossierId As Integer, taskRequest As NameRequest) As Integer
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937902401), Method.POST)
        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902961))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        ' The sent body is serialized without jsonSettings, so null properties are sent, while the
        ' logged copy below omits them.
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(taskRequest), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902380))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(taskRequest, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then

                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937902357), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937902357), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Posts to a path built from the dossier, a catalog segment, the item id and a catalog suffix,
    ''' with one extra fixed query parameter and a newly constructed ParameterSet as body.
    ''' </summary>
    Public Function CloseCase(token As String, dossierId As Integer, itemId As Long, workflowId As Long) As Integer
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim parameters As New ParameterSet

        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937902337) & itemId.ToString() & StringCatalog.GetString(937909990), Method.POST)

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddQueryParameter(StringCatalog.GetString(937909975), StringCatalog.GetString(937909949))
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902961))
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(parameters), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937909941))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(parameters, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        ' A 201 returns an id as in the other helpers; 204 No Content is accepted without a report
        ' line and returns 0; every other status reaches AppendError.
        If response.StatusCode = System.Net.HttpStatusCode.Created Then
            For Each header In response.Headers
                If header.Name = StringCatalog.GetString(937902865) Then

                    Dim idRegex As New Text.RegularExpressions.Regex(StringCatalog.GetString(937902848))
                    Dim idMatch As Text.RegularExpressions.Match = idRegex.Match(CType(header.Value, String))
                    If idMatch.Success Then
                        createdId = idMatch.Groups(1).Value
                    End If
                End If
            Next
        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937909916), String.Empty, response.Content)
            ElseIf response.StatusCode = System.Net.HttpStatusCode.NoContent Then
                'its ok
            Else
                AppendError(StringCatalog.GetString(937909916), response.StatusCode, String.Empty)
            End If

        End If

        Return createdId
    End Function

    ''' <summary>
    ''' PATCHes the dossier itself. The body is text built from catalog pieces around the status id
    ''' rather than a serialized object, and True is returned whatever the status.
    ''' </summary>
    Public Function UpdateCaseStatus(token As String, dossierId As Long, statusId As Long) As Boolean
        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString(), Method.PATCH)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902986))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        ' statusId is placed between a catalog prefix and suffix; ProcessDossier passes the new
        ' address id here.
        request.AddParameter(StringCatalog.GetString(937902961), StringCatalog.GetString(937909902) & statusId.ToString() & StringCatalog.GetString(937909853), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937909846))
        ' The log repeats the status id inside catalog text instead of the full body.
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937909809) & statusId.ToString() & StringCatalog.GetString(937910260))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        ' Only 200 counts as success; a 204 would reach AppendError with its status number.
        If response.StatusCode = System.Net.HttpStatusCode.OK Then

        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937910255), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937910255), response.StatusCode, String.Empty)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Posts the subject to a dossier sub-path and expects 200; the return value is always 0, since
    ''' createdId is never assigned.
    ''' </summary>
    Public Function SetCaseSubject(token As String, dossierId As Integer, subject As CaseSubject) As Integer
        Dim createdId As Long = 0

        Dim client As New RestClient(apiConnection.BaseUrl)
        Dim request As New RestRequest(StringCatalog.GetString(937902786) & dossierId.ToString() & StringCatalog.GetString(937910221), Method.POST)

        request.AddQueryParameter(StringCatalog.GetString(937902807), token)
        request.AddHeader(StringCatalog.GetString(937903007), StringCatalog.GetString(937902961))

        Dim jsonSettings As New JsonSerializerSettings()
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        ' As in CreateTaskItem, the sent body keeps null properties while the logged copy drops
        ' them.
        request.AddParameter(StringCatalog.GetString(937902961), JsonConvert.SerializeObject(subject), ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937910197))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902927) + JsonConvert.SerializeObject(subject, jsonSettings) + StringCatalog.GetString(937902906))
        IO.File.AppendAllText(apiLogPath, DateTime.Now.ToString() + StringCatalog.GetString(937902899) & response.StatusCode & StringCatalog.GetString(937902872) + response.Content + StringCatalog.GetString(937902652))

        If response.StatusCode = System.Net.HttpStatusCode.OK Then

        Else
            If response.StatusCode = System.Net.HttpStatusCode.BadRequest Then
                AppendError(StringCatalog.GetString(937910171), String.Empty, response.Content)
            Else
                AppendError(StringCatalog.GetString(937910171), response.StatusCode, String.Empty)
            End If
        End If

        Return createdId
    End Function

    ''' <summary>
    ''' Installs the certificate callback and the TLS settings process-wide, then posts the
    ''' connection values with Basic auth from LoginName and LoginPassword. The body is
    ''' deserialized without a status check.
    ''' </summary>
    Public Function GetAccessToken() As TokenResponse
        ' The callback is reinstalled on every token request, replacing any other process-wide
        ' validation callback.
        ConfigureCertificateCallback()

        ' Expect100Continue and TLS 1.2 are process-wide ServicePointManager settings.
        Net.ServicePointManager.Expect100Continue = True
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        Dim client As New RestClient(apiConnection.BaseUrl)
        ' Basic auth applies only to this client; the other helpers authenticate with the returned
        ' token.
        client.Authenticator = New HttpBasicAuthenticator(apiConnection.LoginName, apiConnection.LoginPassword)

        ' The four connection values are posted as request parameters under catalog names.
        Dim request As New RestRequest(StringCatalog.GetString(937910140), Method.POST)
        request.AddParameter(StringCatalog.GetString(937910118), apiConnection.Database)
        request.AddParameter(StringCatalog.GetString(937910103), apiConnection.Server)
        request.AddParameter(StringCatalog.GetString(937904137), apiConnection.UserName)
        request.AddParameter(StringCatalog.GetString(937910091), apiConnection.Password)
        Dim response As IRestResponse = client.Execute(request)

        Return JsonConvert.DeserializeObject(Of TokenResponse)(response.Content)
    End Function

#End Region

#Region "private methods"
    ''' <summary>
    ''' Adds an action header and a status line to reportText when statusCode is non-empty. Adds the
    ''' validation messages when content is non-empty. A non-empty content must be a validation
    ''' error body with _embedded.errors; any other JSON leaves _embedded as Nothing and throws.
    ''' </summary>
    Private Sub AppendError(action As String, statusCode As String, content As String)
        Dim validation As New ValidationErrorResponse()
        Dim messages As String = String.Empty

        ' For a non-400 failure, statusCode holds a number such as 500, so an action header and a
        ' status line are written; a 400 passes an empty status and only the validation part runs.
        If statusCode.Length > 0 Then
            reportText &= StringCatalog.GetString(937910068) & action & StringCatalog.GetString(937902906)
            reportText &= StringCatalog.GetString(937910041) & statusCode & StringCatalog.GetString(937902906)
        End If

        If content.Length > 0 Then
            validation = JsonConvert.DeserializeObject(Of ValidationErrorResponse)(content)

            ' A 400 whose body lists no errors adds nothing to the report.
            If validation._embedded.errors.Count > 0 Then
                For i As Integer = 0 To validation._embedded.errors.Count - 1
                    ' Each error becomes its path, a catalog separator and its message, then a
                    ' catalog terminator; two errors give two such entries under one header.
                    messages &= validation._embedded.errors(i).path & StringCatalog.GetString(937910030) & validation._embedded.errors(i).message & StringCatalog.GetString(937902906)
                Next

                reportText &= StringCatalog.GetString(937910017) & action & StringCatalog.GetString(937902906)
                reportText &= StringCatalog.GetString(937910041) & messages & StringCatalog.GetString(937902906)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Console diagnostic: prints the access token and one line per dossier from GetCases, then
    ''' waits for Enter. It writes nothing to the report or log.
    ''' </summary>
    Public Sub ShowConsoleReport()
        System.Console.WriteLine(StringCatalog.GetString(937909478))
        System.Console.WriteLine(StringCatalog.GetString(937909446))
        System.Console.WriteLine(String.Empty)

        Dim token As TokenResponse = GetAccessToken()

        System.Console.WriteLine(StringCatalog.GetString(937909410) & token.access_token)

        System.Console.WriteLine(StringCatalog.GetString(937909446))
        System.Console.WriteLine(String.Empty)

        Dim results As CustomerSearchResponse = GetCases(token.access_token)
        System.Console.WriteLine(StringCatalog.GetString(937909380))
        System.Console.WriteLine(StringCatalog.GetString(937909446))
        For Each found As CaseResponse In results.Cases
            System.Console.WriteLine(StringCatalog.GetString(937909344) & found.id.ToString() & StringCatalog.GetString(937909339) & found.omschrijving & StringCatalog.GetString(937909314) & found.aanmaakdatum)

        Next
        System.Console.WriteLine(String.Empty)

        System.Console.WriteLine(StringCatalog.GetString(937909289))
        System.Console.ReadLine()
    End Sub
#End Region

#Region "class methods"
    ''' <summary>
    ''' A trailing separator is stripped first, because Directory.GetParent on a path that ends in a
    ''' separator returns that same folder rather than its parent. An empty folder string throws on
    ''' the Substring.
    ''' </summary>
    Private Function GetParentDirectory(folder As String) As String
        ' For a base folder ending in the catalog separator, the last character is removed first,
        ' so GetParent returns the folder above the application folder; the report files therefore
        ' sit one level above it.
        If folder.Substring(folder.Length - 1) = StringCatalog.GetString(937909252) Then
            folder = folder.Substring(0, folder.Length - 1)
        End If

        folder = IO.Directory.GetParent(folder).FullName

        Return folder
    End Function

    Private Sub Pause(seconds As Integer)
        ' The loop bounds are inclusive, so there are seconds * 100 + 1 steps of 10 ms: Pause(1)
        ' runs 101 steps, about 1.01 seconds plus DoEvents time.
        For i As Integer = 0 To seconds * 100

            Threading.Thread.Sleep(10)
            ' DoEvents keeps the application's message loop responsive during the wait.
            Application.DoEvents()
        Next
    End Sub

    Public Sub ConfigureCertificateCallback()
        ' Replaces the process-wide callback, so the rule in ValidateServerCertificate applies to
        ' every later HTTPS request in the process.
        Net.ServicePointManager.ServerCertificateValidationCallback = New Net.Security.RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate)
    End Sub

    Private Function ValidateServerCertificate(sender As Object, certificate As Security.Cryptography.X509Certificates.X509Certificate, chain As Security.Cryptography.X509Certificates.X509Chain, policyErrors As Net.Security.SslPolicyErrors) As Boolean
        ' Accepts a server certificate only when the framework reported no SslPolicyErrors for it.
        Return policyErrors = Net.Security.SslPolicyErrors.None
    End Function
#End Region

End Class
