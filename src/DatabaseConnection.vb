' Reads and writes client files, mutations, manual changes and folders through one ODBC
' connection, using settings from FWSettings.ini on the drive root of the program folder. Most
' methods first call openDatabase, which reuses Connection when it is already open, so calls run
' on one connection one after another. ReadScalarValue skips that call and needs the connection
' open already, and of the loaders only UpdateRecordStatus closes it afterwards. The single-row
' loaders get a reader on the first row from eersteRijOphalen, close it themselves, and turn each
' column into a field with BekijkKolomWaarde or ValidateEnFormatteerWaarde.
Imports System.Data.Odbc
Imports System.Text.RegularExpressions

Public NotInheritable Class DatabaseConnection
    ''' <summary>
    ''' Shared by every method; a reader still open on it blocks the next command, which is why the
    ''' methods close each reader before they run another statement.
    ''' </summary>
    Public Connection As New OdbcConnection
    Private _errException As New Exception
    ''' <summary>
    ''' The ini path is built from the drive of the program folder: for a base directory on drive C,
    ''' Substring(0, 2) gives "C:" and the path "C:\FWSettings.ini". The text read is converted to
    ''' Integer implicitly, so a non-numeric entry throws when the object is constructed.
    ''' </summary>
    Private _timeOut As Integer = IniFileHelper.ReadIniValue(System.AppDomain.CurrentDomain.BaseDirectory.Substring(0, 2) & "\FWSettings.ini", "Algemeen", "TimeoutWaarde", "10")
    Private _connectieProbeerTijd As Integer = IniFileHelper.ReadIniValue(System.AppDomain.CurrentDomain.BaseDirectory.Substring(0, 2) & "\FWSettings.ini", "Algemeen", "ConnectieProbeerTijd", "10")
    ''' <summary>
    ''' True only when the Voorbeeld entry reads "10"; with the default "Nee" it stays False and
    ''' openDatabase keeps the normal user.
    ''' </summary>
    Private _voorbeeld As Boolean = IniFileHelper.ReadIniValue(System.AppDomain.CurrentDomain.BaseDirectory.Substring(0, 2) & "\FWSettings.ini", "Algemeen", "Voorbeeld", "Nee") = "10"
#Region "Connectie"
    ''' <summary>
    ''' Returns True when Connection is open, either already or after a new attempt; otherwise it
    ''' builds the connection string and tries to open it.
    ''' </summary>
    Private Function openDatabase() As Boolean
        Dim dboServer_naam As String
        ' Str(1) gives " 1" and Trim drops the leading space, so TBEnum.user_id turns the data
        ' source name into FasterWeb1.
        Dim ConnectieTekst As String = "DSN=FasterWeb" & Trim(Str(TBEnum.user_id)) & ";"
        Dim mysqlUser As String = "fwbd"
        Dim connectGeluckt As Boolean = False
        Dim connect_cnt As Integer
        Dim err_foutmelding As String = String.Empty

        If Not Connection.State = ConnectionState.Open Then
            If _voorbeeld = True Then
                '-> Connectie string opbouwen (voorbeeld)
                mysqlUser = "fwbi"
            End If
            '-> Connectie string opbouwen
            dboServer_naam = IniFileHelper.ReadIniValue(System.AppDomain.CurrentDomain.BaseDirectory.Substring(0, 2) & "\FWSettings.ini", "Algemeen", "MySQLServerNaam", "fwbi")
            ' The server name comes from the ini file with fwbi as default; the braces around each
            ' value let it contain a semicolon without ending its key/value pair.
            Connection.ConnectionString = "SERVER={" & dboServer_naam & "};USER={" & mysqlUser & "};PASSWORD={<password>};" & ConnectieTekst

            ' Tries at most nine times: the counter runs 1 through 9 before connect_cnt <= 8
            ' fails, with no pause between tries. Each failure is caught, so it leads only to
            ' another try or to a False result.
            While connect_cnt <= 8 And connectGeluckt = False
                connect_cnt += 1
                Try
                    '-> Connectie openen
                    Connection.Open()
                    connectGeluckt = True
                Catch exErr As Exception
                    err_foutmelding = ("Er is geen verbinding voor FasterWeb. " & vbCr & vbCr) & exErr.Message
                    connectGeluckt = False
                End Try
            End While
        Else
            connectGeluckt = True
        End If

        Return connectGeluckt
    End Function

    Public Sub CloseConnection()
        ' Only an open connection is closed and disposed; a closed one is left alone.
        If Connection.State = ConnectionState.Open Then
            Connection.Close()
            Connection.Dispose()
        End If
    End Sub
#End Region

#Region "Algemene databasewaarden ophalen en bijwerken"
    ''' <summary>
    ''' Returns the client's phone number as naam, trying telefoonnummer first and mobielnummer only
    ''' after that; Nothing when the database fails, no row exists or neither gives a ten-character
    ''' number.
    ''' </summary>
    Public Function LoadPhoneContact(ByVal klantnummer As Int64) As ContactInfo
        Dim contact As ContactInfo = New ContactInfo
        Dim sqlString As String
        Dim daData As OdbcDataAdapter
        Dim aantal As Int64
        Dim myData As New DataSet

        If openDatabase() Then
            sqlString = "SELECT * FROM klantdossiers WHERE klantnummer = " & klantnummer.ToString
            daData = New OdbcDataAdapter(sqlString, Connection)
            daData.Fill(myData, "klantdossiers")
            aantal = myData.Tables("klantdossiers").Rows.Count

            If aantal > 0 Then
                Dim nummer As String
                If Not IsDBNull(myData.Tables("klantdossiers").Rows(0).Item("telefoonnummer")) Then
                    nummer = Regex.Replace(CStr(myData.Tables("klantdossiers").Rows(0).Item("telefoonnummer")), "", String.Empty)
                    ' A nine-digit number gets a leading zero, so 612345678 becomes 0612345678;
                    ' only a value of exactly ten characters is accepted.
                    If nummer.Length = 9 Then
                        nummer = "0" & nummer
                    End If
                    If nummer.Length = 10 Then
                        contact.naam = nummer
                        ' Setting type, even to empty text, is what marks success for the check at
                        ' the end.
                        contact.type = ""
                    End If
                End If

                ' The mobile number is only looked at when the phone number gave nothing usable.
                If contact.naam Is Nothing Then
                    If Not IsDBNull(myData.Tables("klantdossiers").Rows(0).Item("mobielnummer")) Then
                        nummer = Regex.Replace(CStr(myData.Tables("klantdossiers").Rows(0).Item("mobielnummer")), "", String.Empty)
                        If nummer.Length = 9 Then
                            nummer = "0" & nummer
                        End If
                        If nummer.Length = 10 Then
                            contact.naam = nummer
                            contact.type = ""
                        End If
                    End If
                End If
            End If
        End If

        ' type is still Nothing when no number was accepted, and the caller then gets Nothing
        ' instead of an empty object.
        If contact.type Is Nothing Then
            contact = Nothing
        End If

        Return contact
    End Function

    ''' <summary>
    ''' Haalt de laatste mutatie op.
    ''' </summary>
    ''' <param name="klantnummer">Het klantnummer waarop de query gebaseerd dient te zijn.</param>
    ''' <returns>De gegevens opgehaald vanuit de database.</returns>
    Public Function LoadCustomerRecord(ByVal klantnummer As Int64) As CustomerRecord
        Dim sqlString As String
        Dim reader As OdbcDataReader
        Dim gegevens As New CustomerRecord

        If openDatabase() Then
            Try
                ' Newest mutation first, so the first row read fills the main fields and a second
                ' row, if any, fills the partner fields.
                sqlString = "SELECT Meldcode, datumTijd, OpmerkingenInVolgwindown, soortMeldcode, Polisnummer, Gebruiker " & vbCrLf & "FROM mutatieklantdossiers " & vbCrLf & "WHERE Klantnummer =  " & klantnummer.ToString & vbCrLf & "order by datumTijd DESC "
                Dim cmdToExecute As OdbcCommand = New OdbcCommand(sqlString, Connection)
                reader = cmdToExecute.ExecuteReader()
                'Gegevens toekennen
                If reader.HasRows Then
                    If reader.Read Then
                        ' Column indexes follow the SELECT list: 0 is Meldcode, 1 datumTijd, 2
                        ' OpmerkingenInVolgwindown, 3 soortMeldcode, 4 Polisnummer, 5 Gebruiker.
                        If Not IsDBNull(reader.GetValue(0)) Then
                            ' Each value is converted implicitly to the field's type; a failed
                            ' conversion ends in the empty Catch, keeping the fields already set.
                            gegevens.LastName = reader.GetValue(0)
                        End If
                        If Not IsDBNull(reader.GetValue(1)) Then
                            gegevens.BirthDate = reader.GetValue(1)
                        End If
                        If Not IsDBNull(reader.GetValue(2)) Then
                            gegevens.ContractNumber = reader.GetValue(2)
                        End If
                        ' Column 3, soortMeldcode, is selected but not read.
                        If Not IsDBNull(reader.GetValue(4)) Then
                            gegevens.ClientNumber = reader.GetValue(4)
                        End If
                        If Not IsDBNull(reader.GetValue(5)) Then
                            gegevens.Remarks = reader.GetValue(5)
                        End If
                    End If
                    ' The second-newest mutation fills only the partner name, date and client
                    ' number; columns 2 and 5 are not used for it.
                    If reader.Read Then
                        If Not IsDBNull(reader.GetValue(0)) Then
                            gegevens.PartnerLastName = reader.GetValue(0)
                        End If
                        If Not IsDBNull(reader.GetValue(1)) Then
                            gegevens.PartnerBirthDate = reader.GetValue(1)
                        End If
                        If Not IsDBNull(reader.GetValue(4)) Then
                            gegevens.PartnerClientNumber = reader.GetValue(4)
                        End If
                    End If
                End If
                reader.Close()
                cmdToExecute.Dispose()
            Catch ex As Exception

            End Try
        End If

        ' Without a database or rows the constructor's empty strings, zero numbers and
        ' DateTime.MinValue dates come back.
        Return gegevens
    End Function

    ''' <summary>
    ''' Haalt de SVN nummer van een klant op zallevo.
    ''' </summary>
    ''' <param name="klantnummer">Het klantnummer waarop de query gebaseerd moet worden.</param>
    ''' <returns>De gegevens opgehaald vanuit de database.</returns>
    Public Function LoadAccountNumber(ByVal klantnummer As Int64) As String
        ' Stays empty when there is no row or the column is null.
        Dim SVN As String = String.Empty

        If openDatabase() Then
            Dim sqlString As String = "SELECT rekeningnummer FROM klantdossiers WHERE klantnummer = " & klantnummer.ToString
            Dim cmdToExecute As OdbcCommand = New OdbcCommand(sqlString, Connection)

            Dim reader As OdbcDataReader = cmdToExecute.ExecuteReader()
            If reader.HasRows Then
                ' Only the first row is read when several match the client number.
                reader.Read()
                If Not IsDBNull(reader.GetValue(0)) Then
                    SVN = reader.GetValue(0)
                End If
            End If
            reader.Close()
        End If

        Return SVN
    End Function

    ''' <summary>
    ''' Voert een mutatie uit voor een klant.
    ''' </summary>
    ''' <param name="klantnummer">Het klantnummer welke mutatie wordt uitgevoerd.</param>
    Public Sub UpdateRecordStatus(ByVal klantnummer As Int64)
        Dim sql As String
        Dim reader As OdbcDataReader
        ' Written to the Gebruiker column by the INSERT below.
        Dim volgwindown As String = "Rekening- of polisnummer aangepast"
        Dim polisnummer As Int64
        Dim opmerkingeninVolgWindow As Int64 = 0

        If openDatabase() Then
            Try
                Dim cmdToExecute As OdbcCommand = New OdbcCommand(String.Empty, Connection)

                sql = "SELECT VersaldeKredietnummer, opmerkingenInVolgwindow FROM klantdossiers WHERE klantnummer = " & klantnummer.ToString
                cmdToExecute.CommandText = sql

                reader = cmdToExecute.ExecuteReader()
                If reader.HasRows Then
                    reader.Read()

                    ' The mutation row is written only when VersaldeKredietnummer is filled; a
                    ' null leaves mutatieklantdossiers unchanged.
                    If Not IsDBNull(reader.GetValue(0)) Then
                        polisnummer = reader.GetValue(0)

                        If Not IsDBNull(reader.GetValue(1)) Then
                            ' Converted implicitly to Int64, so a non-numeric value throws and
                            ' ends in the message box below.
                            opmerkingeninVolgWindow = reader.GetValue(1)
                        End If

                        ' The reader must be closed before the same command and connection can run
                        ' the INSERT.
                        reader.Close()

                        sql = "INSERT INTO mutatieklantdossiers (Klantnummer, Polisnummer, Meldcode, soortMeldcode, Datumtijd, OpmerkingeninVolgwindown, Gebruiker) VALUES (?, ?, ?, ?, ?, ?, ?)"
                        cmdToExecute.CommandText = sql
                        ' ODBC binds the ? markers by position, not by name, so these values must
                        ' stay in the column order of the INSERT; the seventh goes to Gebruiker
                        ' although it is named DBUser.
                        cmdToExecute.Parameters.Clear()
                        cmdToExecute.Parameters.AddWithValue("Klantnummer", klantnummer)
                        cmdToExecute.Parameters.AddWithValue("Polisnummer", polisnummer)
                        ' Meldcode and soortMeldcode are fixed at 0 and 4, and datumtijd takes the
                        ' local time of this machine, unlike InsertRecord, which uses the server's
                        ' now().
                        cmdToExecute.Parameters.AddWithValue("Meldcode", 0)
                        cmdToExecute.Parameters.AddWithValue("soortmeldcode", 4)
                        cmdToExecute.Parameters.AddWithValue("datumtijd", Now)
                        cmdToExecute.Parameters.AddWithValue("Opmerkingeninvolgwindown", opmerkingeninVolgWindow)
                        cmdToExecute.Parameters.AddWithValue("DBUser", volgwindown)
                        cmdToExecute.ExecuteNonQuery()
                    End If
                End If

                cmdToExecute.Dispose()
            Catch ex As Exception
                ' Any failure is shown to the user in a message box, and the connection is still
                ' closed afterwards.
                MsgBox(ex.Message)
            End Try
            CloseConnection()
        End If
    End Sub

    ''' <summary>
    ''' LAST_INSERT_ID is kept per connection, so this gives the id of an auto-increment INSERT only
    ''' when run on the same open Connection right after it.
    ''' </summary>
    Private Function getLastInsertId() As Int64
        Dim cmd As OdbcCommand = New OdbcCommand(String.Empty, Connection)
        Dim returnWaarde As Int64
        Dim sqlString As String = "SELECT LAST_INSERT_ID()"

        cmd.CommandText = sqlString
        Dim reader As OdbcDataReader = cmd.ExecuteReader()

        reader.Read()
        returnWaarde = reader.GetValue(0)

        Return returnWaarde
    End Function

    ''' <summary>
    ''' Geeft de waarde terug van een kolom.
    ''' </summary>
    ''' <param name="kolom">De kolom waar waarde van dient te worden opgehaald.</param>
    ''' <param name="klantnummer">De waarde van het klantnummer.</param>
    Public Function ReadScalarValue(ByVal kolom As String, ByVal klantnummer As Object) As Object
        Dim sql As String = Nothing
        Dim reader As OdbcDataReader
        Dim waarde As Object = Nothing

        ' A null client number is sent as empty text so the parameter still has a value.
        If IsDBNull(klantnummer) Then
            klantnummer = ""
        End If

        ' There is no openDatabase call here: Connection must already be open, otherwise the
        ' exception is swallowed and Nothing is returned.
        Try
            ' The column name is lowercased and wrapped in backticks by QuoteIdentifier; the
            ' client number goes in as a parameter.
            sql = "SELECT " & QuoteIdentifier(kolom.ToLower) & " FROM klantdossiers WHERE klantnummer = ?;"
            Dim cmdToExecute As OdbcCommand = New OdbcCommand(sql, Connection)
            cmdToExecute.Parameters.AddWithValue("klantnummer", klantnummer)

            reader = cmdToExecute.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                ' The raw value is returned, so a null column comes back as DBNull rather than
                ' Nothing.
                waarde = reader.GetValue(0)
            Else
                reader.Close()
                ' When klantdossiers has no row, the same column is read from dossiers; the
                ' parameter added above stays on the command and is reused.
                sql = "SELECT " & QuoteIdentifier(kolom.ToLower) & " FROM dossiers WHERE klantnummer = ?;"
                cmdToExecute.CommandText = sql

                reader = cmdToExecute.ExecuteReader()
                If reader.HasRows Then
                    reader.Read()
                    waarde = reader.GetValue(0)
                Else
                    waarde = Nothing
                End If
            End If
            reader.Close()
            cmdToExecute.Dispose()
        Catch ex As Exception
        End Try

        Return waarde
    End Function

    ''' <summary>
    ''' Doubles every backtick inside the name and wraps the result in backticks, so a`b becomes
    ''' `a``b`.
    ''' </summary>
    Private Shared Function QuoteIdentifier(ByVal naam As String) As String
        Return "`" & naam.Replace("`", "``") & "`"
    End Function

    ''' <summary>
    ''' DBNull becomes Nothing, and CType(Nothing, T) then gives the default of T: Nothing for
    ''' String, 0 for Decimal or Integer.
    ''' </summary>
    Private Function BekijkKolomWaarde(Of T)(ByVal kolomWaarde As Object) As T
        If IsDBNull(kolomWaarde) Then
            kolomWaarde = Nothing
        End If

        Return CType(kolomWaarde, T)
    End Function

    ''' <summary>
    ''' For a null value, an onWaarde of "NULL" gives Nothing and any other onWaarde is returned in
    ''' its place; a non-null value goes through Format when formaat is not empty, so a date with
    ''' "yyyy-MM-dd" becomes text with a four-digit year and two-digit month and day.
    ''' </summary>
    Private Function ValidateEnFormatteerWaarde(Of T)(ByVal waarde As Object, ByVal onWaarde As T, ByVal formaat As String) As T
        If IsDBNull(waarde) Then
            If onWaarde.ToString = "NULL" Then
                waarde = Nothing
            Else
                waarde = onWaarde
            End If
        Else
            If waarde.GetType().ToString = "System.DateTime" Then
                If waarde.ToString.Length = 0 Then
                    waarde = Nothing
                End If
            End If

            If formaat.Length > 0 And Not waarde Is Nothing Then
                waarde = Format(waarde, formaat)
            End If
        End If

        Return CType(waarde, T)
    End Function

    ''' <summary>
    ''' Haalt de gegevens van de klantdossiers op.
    ''' </summary>
    ''' <param name="sData">De DataSet waar alles in opgesteld wordt.</param>
    ''' <param name="KlantNummer">Het klantnummer waarop de query gebaseerd wordt.</param>
    Public Function FillDataSet(ByRef sData As DataSet, ByVal KlantNummer As Int64) As Int64
        Dim sSQL As String
        Dim daData As OdbcDataAdapter
        Dim ret As Int64 = 0

        If openDatabase() Then
            sSQL = "SELECT * FROM klantdossiers WHERE klantnummer = " & KlantNummer.ToString
            daData = New OdbcDataAdapter(sSQL, Connection)

            ' Fill adds rows to an existing klantdossiers table in sData, so the count returned
            ' includes rows that were already there.
            daData.Fill(sData, "klantdossiers")
            ret = sData.Tables("klantdossiers").Rows.Count
        End If

        ' 0 also when the database could not be opened.
        Return ret
    End Function

    Public Sub InsertRecord(ByVal klantnummer As Int64, ByVal kolom As String, ByVal waarde As String, ByVal user_id As Int64, ByVal oudewaarde As String)
        If openDatabase() Then
            ' now() takes the database server's time; the column name, new value, old value and
            ' user id are stored with the positional parameters below.
            Dim sqlString As String = "INSERT INTO handmatigeaanpassingen (Klantnummer, aanpassing, waarde, datumTijd, userid, oudewaarde) Values(?,?,?,now(),?,?)"
            Dim cmdToExecute As OdbcCommand = New OdbcCommand(sqlString, Connection)

            cmdToExecute.Parameters.Clear()
            cmdToExecute.Parameters.AddWithValue("klantnummer", klantnummer)
            cmdToExecute.Parameters.AddWithValue("aanpassing", kolom)
            cmdToExecute.Parameters.AddWithValue("waarde", waarde)
            cmdToExecute.Parameters.AddWithValue("userid", user_id)
            cmdToExecute.Parameters.AddWithValue("oudewaarde", oudewaarde)
            cmdToExecute.ExecuteNonQuery()
        End If
    End Sub

    ''' <summary>
    ''' Adds the folder to dossiermappen for the client, unless the check below finds one already
    ''' set; in that case the client's Hoofdfolder is renamed instead.
    ''' </summary>
    Public Function ReplaceAssignment(ByVal klantnummer As Int64, ByVal klantFolderOmschrijving As String) As Boolean
        Dim sqlString As String
        ' The command is bound to Connection before openDatabase runs, which works because
        ' openDatabase opens this same object.
        Dim cmd As OdbcCommand = New OdbcCommand(String.Empty, Connection)
        Dim reader As OdbcDataReader
        Dim returnWaarde As Boolean = True

        If openDatabase() Then
            ' The first folderId of the whole dossiermappen table is compared with "10"; an empty
            ' table or a null value gives "Nee", and the code goes straight to the insert.
            If enkeleWaardeMeerdereResultatenZoeken("folderId", "dossiermappen", "Nee") = "10" Then
                sqlString = "SELECT folderId FROM dossiermappen WHERE klantnummer = ?"
                cmd.CommandText = sqlString
                cmd.Parameters.AddWithValue("klantnummer", klantnummer)
                reader = cmd.ExecuteReader()
                If reader.HasRows Then
                    reader.Read()
                    ' A filled folderId for this client means it already has one: the Hoofdfolder
                    ' is renamed and the insert below is skipped.
                    If Not (IsDBNull(reader.GetValue(0)) OrElse reader.GetValue(0).ToString.Length = 0) Then
                        VoegDefaultFolderToeAanDosierAls(klantnummer, "" & klantFolderOmschrijving)
                        returnWaarde = False
                    End If
                End If
                reader.Close()
            End If

            If returnWaarde Then
                ' The table is qualified with the welvoto schema here, unlike the other queries.
                sqlString = "INSERT INTO welvoto.dossiermappen (klantnummer, folderId) VALUES (?, ?)"
                cmd.CommandText = sqlString
                ' Removes the klantnummer parameter left from the SELECT before adding the two for
                ' the INSERT.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("klantnummer", klantnummer)
                cmd.Parameters.AddWithValue("folderId", klantFolderOmschrijving)
                cmd.ExecuteNonQuery()
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or standaardWaarde when the connection fails, no
    ''' row exists or the value is null.
    ''' </summary>
    Private Function enkeleWaardeMeerdereResultatenZoeken(ByVal kolom As String, ByVal tabel As String, ByVal standaardWaarde As String) As String
        Dim reader_result As String = standaardWaarde

        If openDatabase() Then
            ' Column and table are lowercased and pasted into the SQL without a WHERE, so the
            ' value comes from whichever row the database returns first.
            Dim sql As String = "SELECT " & kolom.ToLower & " FROM " & tabel.ToLower & ";"
            Dim reader As OdbcDataReader
            Dim cmdToExecute As OdbcCommand = New OdbcCommand(sql, Connection)

            reader = cmdToExecute.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                If Not IsDBNull(reader.GetValue(0)) Then
                    reader_result = reader.GetValue(0)
                End If
            End If
            reader.Close()
        End If

        Return reader_result
    End Function

    Private Sub VoegDefaultFolderToeAanDosierAls(ByVal klantnummer As Int64, ByVal klantFolderOmschrijving As String)
        Dim sqlString As String
        Dim reader As OdbcDataReader
        Dim folderId As Int64

        If openDatabase() Then
            ' Looks up the row id of the client's folder described as Hoofdfolder.
            sqlString = "SELECT id AS folderId FROM dossiermappen WHERE klantnummer = " & klantnummer.ToString & " AND omschrijving ='Hoofdfolder'"
            Dim cmdToExecute As OdbcCommand = New OdbcCommand(sqlString, Connection)
            reader = cmdToExecute.ExecuteReader
            If reader.HasRows Then
                reader.Read()
                If Not IsDBNull(reader.GetValue(0)) Then
                    folderId = CLng(reader.GetValue(0))
                End If
            End If
            reader.Close()

            ' folderId holds the row id, so it is 0 and the update is skipped when the client has no
            ' folder described as Hoofdfolder.
            If folderId > 0 Then
                sqlString = "Update dossiermappen SET omschrijving = ? WHERE id = ?"
                ' The command is reused for the UPDATE only after its reader has been closed.
                cmdToExecute.CommandText = sqlString
                cmdToExecute.Parameters.Clear()
                cmdToExecute.Parameters.AddWithValue("omschrijving", klantFolderOmschrijving)
                cmdToExecute.Parameters.AddWithValue("id", folderId)
                cmdToExecute.ExecuteNonQuery()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs a query with one ? for the client number and returns its reader on the first row, or
    ''' Nothing when the database cannot be opened or no row exists. The caller closes the reader.
    ''' </summary>
    Private Function eersteRijOphalen(ByVal sqlString As String, ByVal klantnummer As Int64) As OdbcDataReader
        If openDatabase() Then
            Dim cmdToExecute As OdbcCommand = New OdbcCommand(sqlString, Connection)
            cmdToExecute.Parameters.AddWithValue("klantnummer", klantnummer)

            Dim reader As OdbcDataReader = cmdToExecute.ExecuteReader()
            ' Read moves to the first row; the open reader is handed to the caller, who must close
            ' it before the connection runs another command.
            If reader.Read() Then
                Return reader
            End If
            reader.Close()
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Haalt de gegevens voor een nieuw dossier op. Without a row in dossiers the omschrijving stays
    ''' Nothing.
    ''' </summary>
    Public Function LoadNewCase(ByVal klantnummer As Int64) As NewCase
        Dim dossier As New NewCase
        Dim reader As OdbcDataReader = eersteRijOphalen("SELECT omschrijving FROM dossiers WHERE klantnummer = ?", klantnummer)

        If Not reader Is Nothing Then
            ' Nothing when there is no dossier row or the column is null.
            dossier.omschrijving = BekijkKolomWaarde(Of String)(reader.GetValue(0))
            reader.Close()
        End If

        Return dossier
    End Function

    ''' <summary>
    ''' Haalt de persoonsgegevens van een klant op; the birth date as yyyy-MM-dd.
    ''' </summary>
    Public Function LoadPersonDetails(ByVal klantnummer As Int64) As PersonDetails
        Dim persoon As New PersonDetails
        Dim reader As OdbcDataReader = eersteRijOphalen("SELECT geslacht, initialen, titel, voornaam, tussenvoegsel, achternaam, bsn, geboortedatum, burgerlijkestaat FROM klantdossiers WHERE klantnummer = ?", klantnummer)

        If Not reader Is Nothing Then
            persoon.geslacht = BekijkKolomWaarde(Of String)(reader.GetValue(0))
            persoon.initialen = BekijkKolomWaarde(Of String)(reader.GetValue(1))
            persoon.titel = BekijkKolomWaarde(Of String)(reader.GetValue(2))
            persoon.voornaam = BekijkKolomWaarde(Of String)(reader.GetValue(3))
            persoon.tussenvoegsel = BekijkKolomWaarde(Of String)(reader.GetValue(4))
            persoon.achternaam = BekijkKolomWaarde(Of String)(reader.GetValue(5))
            persoon.bsn = BekijkKolomWaarde(Of String)(reader.GetValue(6))
            ' The "NULL" value makes a null birth date Nothing instead of text.
            persoon.geboortedatum = ValidateEnFormatteerWaarde(Of String)(reader.GetValue(7), "NULL", "yyyy-MM-dd")
            persoon.burgerlijkestaat = BekijkKolomWaarde(Of String)(reader.GetValue(8))
            reader.Close()
        End If

        Return persoon
    End Function

    ''' <summary>
    ''' Haalt het adres van een klant op.
    ''' </summary>
    Public Function LoadAddressDetails(ByVal klantnummer As Int64) As AddressDetails
        Dim adres As New AddressDetails
        Dim reader As OdbcDataReader = eersteRijOphalen("SELECT straat, huisnummer, postcode, woonplaats FROM klantdossiers WHERE klantnummer = ?", klantnummer)

        If Not reader Is Nothing Then
            adres.straat = BekijkKolomWaarde(Of String)(reader.GetValue(0))
            adres.huisnummer = BekijkKolomWaarde(Of String)(reader.GetValue(1))
            adres.postcode = BekijkKolomWaarde(Of String)(reader.GetValue(2))
            adres.woonplaats = BekijkKolomWaarde(Of String)(reader.GetValue(3))
            reader.Close()
        End If

        Return adres
    End Function

    ''' <summary>
    ''' The text of the first column of the first row, or an empty string when there is none.
    ''' </summary>
    Private Function tekstOphalen(ByVal sqlString As String, ByVal klantnummer As Int64) As String
        Dim tekst As String = String.Empty
        Dim reader As OdbcDataReader = eersteRijOphalen(sqlString, klantnummer)

        If Not reader Is Nothing Then
            ' With empty text as the null value and no format, a null column gives "" and any
            ' other value is converted to text by CType.
            tekst = ValidateEnFormatteerWaarde(Of String)(reader.GetValue(0), String.Empty, String.Empty)
            reader.Close()
        End If

        Return tekst
    End Function

    ''' <summary>
    ''' Haalt het e-mailadres van een klant op; Nothing when the client has none.
    ''' </summary>
    Public Function LoadContactInfo(ByVal klantnummer As Int64) As ContactInfo
        Dim email As String = tekstOphalen("SELECT email FROM klantdossiers WHERE klantnummer = ?", klantnummer)

        ' An empty result covers a missing row, a null column and an empty column alike.
        If email.Length = 0 Then
            Return Nothing
        End If
        ' The type "email" tells this contact apart from the one built by LoadPhoneContact, whose
        ' type is empty.
        Return New ContactInfo With {.naam = email, .type = "email"}
    End Function

    ''' <summary>
    ''' Haalt de notitie van een klant op; Nothing when the client has none.
    ''' </summary>
    Public Function LoadNote(ByVal klantnummer As Int64) As NoteRequest
        Dim tekst As String = tekstOphalen("SELECT notitie FROM klantdossiers WHERE klantnummer = ?", klantnummer)

        If tekst.Length = 0 Then
            Return Nothing
        End If
        Return New NoteRequest With {.tekst = tekst}
    End Function

    ''' <summary>
    ''' Haalt de aanvraag van een dossier op and links the applicant and partner (a partner id of 0
    ''' is left out), the address as correspondence address and the task item as existing proposal.
    ''' </summary>
    Public Function LoadLoanApplication(ByVal klantnummer As Int64, ByVal aanvragerId As Int64, ByVal partnerId As Int64, ByVal adresId As Int64, ByVal propositieId As Int64) As LoanApplication
        Dim aanvraag As New LoanApplication
        Dim reader As OdbcDataReader = eersteRijOphalen("SELECT omschrijving, contractnummer, leenbedrag, termijnbedrag, theoretischeLooptijd, aanvraagVerzonden FROM dossiers WHERE klantnummer = ?", klantnummer)

        If Not reader Is Nothing Then
            aanvraag.omschrijving = BekijkKolomWaarde(Of String)(reader.GetValue(0))
            aanvraag.contractnummer = BekijkKolomWaarde(Of String)(reader.GetValue(1))
            ' Null amounts and a null term become 0 through BekijkKolomWaarde.
            aanvraag.leenbedrag = BekijkKolomWaarde(Of Decimal)(reader.GetValue(2))
            aanvraag.termijnbedrag = BekijkKolomWaarde(Of Decimal)(reader.GetValue(3))
            aanvraag.theoretischeLooptijd = BekijkKolomWaarde(Of Integer)(reader.GetValue(4))
            aanvraag.aanvraagVerzonden = ValidateEnFormatteerWaarde(Of String)(reader.GetValue(5), "NULL", "yyyy-MM-dd")
            reader.Close()
        End If

        ' The references are built even when dossiers has no row, so in that case only the dossier
        ' fields stay at their defaults.
        aanvraag.aanvragersParticulier = New List(Of ApplicantReference)
        ' The applicant always comes first in the list and is also the eersteAanvrager.
        aanvraag.aanvragersParticulier.Add(New ApplicantReference With {.id = aanvragerId})
        If partnerId > 0 Then
            aanvraag.aanvragersParticulier.Add(New ApplicantReference With {.id = partnerId})
        End If
        aanvraag.eersteAanvrager = New PrimaryApplicant With {.id = aanvragerId}
        aanvraag.correspondentieadres = New AddressReference With {.id = adresId}
        aanvraag.bestaandePropositie = New ExistingProposalReference With {.id = propositieId}

        Return aanvraag
    End Function
#End Region
End Class
