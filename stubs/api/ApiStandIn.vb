''' <summary>
''' Stand-in for the remote dossier REST API that DossierImporter calls, which can't be had here.
''' An HttpListener on the settings' ApiBaseUrl and ApiBaseUrl2 with an in-memory store, serving
''' what the importer calls and nothing more. Every path, query and header name comes from
''' StringCatalog.GetString with the numbers the importer uses, so the two meet whatever the
''' catalog holds. Started with the path of App.exe.config, whose accounts it accepts.
''' </summary>
Module ApiStandIn
    ''' <summary>
    ''' Each collection as the importer writes its path; the dossiers under G(937902833).
    ''' </summary>
    Private ReadOnly store As New Dictionary(Of String, List(Of JObject))
    Private ReadOnly tokens As New HashSet(Of String)
    Private ReadOnly accounts As New Dictionary(Of String, String)
    Private lastId As Integer
    ''' <summary>
    ''' A path under a dossier: the shortest dossier id after which the rest is one the importer
    ''' writes.
    ''' </summary>
    Private ReadOnly dossierRoute As New Regex("^" & Escaped(937902786) & "(?<d>\d+?)(?<rest>|" & Escaped(937902753) & "|" & Escaped(937903051) & "(?<c>\d+?)(?:" & Escaped(937903023) & "|" & Escaped(937902261) & "|" & Escaped(937902185) & "|" & Escaped(937902123) & ")|" & Escaped(937902470) & "|" & Escaped(937902401) & "|" & Escaped(937910221) & "|" & Escaped(937902337) & "(?<i>\d+?)" & Escaped(937909990) & ")$")

    Private Class Reply
        Public Status As HttpStatusCode
        Public Body As JObject
        Public Location As String
    End Class

    Private Function G(ByVal number As Integer) As String
        Return StringCatalog.GetString(number)
    End Function

    Sub Main(ByVal args As String())
        Dim settings As New Dictionary(Of String, String)
        For Each setting In XDocument.Load(args(0)).Descendants("setting")
            settings(setting.Attribute("name").Value) = setting.Element("value").Value
        Next
        accounts(settings("Username")) = IniFileHelper.ShiftAsciiHalf(settings("Password"))
        accounts(settings("Username2")) = IniFileHelper.ShiftAsciiHalf(settings("Password2"))

        Dim listener As New HttpListener
        For Each url In {settings("ApiBaseUrl"), settings("ApiBaseUrl2")}.Distinct()
            listener.Prefixes.Add(url)
        Next
        listener.Start()
        Console.WriteLine("Listening on " & String.Join(" ", listener.Prefixes))

        Dim basePath As String = New Uri(settings("ApiBaseUrl")).AbsolutePath
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Dim reply As Reply = Answer(context.Request, context.Request.Url.AbsolutePath.Substring(basePath.Length))
                context.Response.StatusCode = reply.Status
                If reply.Location IsNot Nothing Then
                    context.Response.Headers.Add(G(937902865), reply.Location)
                End If
                If reply.Body IsNot Nothing Then
                    Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(reply.Body.ToString(Newtonsoft.Json.Formatting.None))
                    context.Response.ContentType = "application/json; charset=utf-8"
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                End If
                context.Response.Close()
            Catch ex As Exception
                Console.WriteLine(ex)
                context.Response.Abort()
            End Try
        Loop
    End Sub

    Private Function Answer(ByVal request As HttpListenerRequest, ByVal path As String) As Reply
        Dim body As String = New IO.StreamReader(request.InputStream).ReadToEnd()
        Console.WriteLine(request.HttpMethod & " " & request.Url.PathAndQuery & " " & body)

        If request.HttpMethod = "POST" AndAlso path = G(937910140) Then
            Return IssueToken(request.Headers("Authorization"))
        ElseIf Not tokens.Contains(If(request.QueryString(G(937902807)), String.Empty)) Then
            Return New Reply With {.Status = HttpStatusCode.Unauthorized}
        End If

        Dim dossiers As String = G(937902833), dossier As String = G(937902786), customers As String = G(937902753), loans As String = G(937902470)
        Dim query As Specialized.NameValueCollection = request.QueryString
        Dim m As Match = dossierRoute.Match(path)
        Dim found As JObject = If(m.Success, Find(dossiers, m.Groups("d").Value), Nothing)
        Dim dossierPath As String = dossier & m.Groups("d").Value
        Dim rest As String = m.Groups("rest").Value

        If path = dossiers Then
            If request.HttpMethod = "POST" Then
                Dim reply As Reply = Create(dossiers, body, "omschrijving", dossier)
                If reply.Status = HttpStatusCode.Created Then
                    Items(dossiers).Last()("aanmaakdatum") = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                End If
                Return reply
            End If
            Return Embedded("klantdossiers", Items(dossiers))
        ElseIf path = dossier Then
            Return Search(query)
        ElseIf found Is Nothing Then
            Return New Reply With {.Status = HttpStatusCode.NotFound}
        ElseIf rest.Length = 0 Then
            If request.HttpMethod = "PATCH" Then
                Dim changes As JObject = Parse(body)
                If changes Is Nothing Then
                    Return Invalid(String.Empty, "geen JSON-object")
                End If
                found.Merge(changes)
            End If
            Return New Reply With {.Status = HttpStatusCode.OK, .Body = found}
        ElseIf rest = customers Then
            If request.HttpMethod = "POST" Then
                Dim reply As Reply = Create(path, body, "achternaam", dossierPath & G(937903051))
                If reply.Status = HttpStatusCode.Created Then
                    Items(path).Last()("rol") = query(G(937902304))
                End If
                Return reply
            End If
            Return Embedded("particulier", Items(path))
        ElseIf m.Groups("c").Success Then
            If Find(dossierPath & customers, m.Groups("c").Value) Is Nothing Then
                Return New Reply With {.Status = HttpStatusCode.NotFound}
            ElseIf request.HttpMethod = "GET" Then
                Return Embedded("adressen", Items(path))
            End If
            Return Create(path, body, Nothing, path)
        ElseIf rest = loans Then
            Return Create(path, body, Nothing, dossierPath & G(937902337))
        ElseIf rest = G(937910221) Then
            Dim reply As Reply = Create(path, body, Nothing, path)
            Return If(reply.Status = HttpStatusCode.Created, New Reply With {.Status = HttpStatusCode.OK}, reply)
        ElseIf m.Groups("i").Success Then
            Dim loan As JObject = Find(dossierPath & loans, m.Groups("i").Value)
            If loan Is Nothing Then
                Return New Reply With {.Status = HttpStatusCode.NotFound}
            End If
            loan("actie") = query(G(937909975))
            Return New Reply With {.Status = HttpStatusCode.NoContent}
        End If

        ' The task items.
        Return Create(path, body, Nothing, path)
    End Function

    Private Function Escaped(ByVal number As Integer) As String
        Return Regex.Escape(G(number))
    End Function

    Private Function IssueToken(ByVal authorization As String) As Reply
        If authorization IsNot Nothing AndAlso authorization.StartsWith("Basic ") Then
            Dim pair As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(authorization.Substring(6)))
            Dim user As String = pair.Split(":"c)(0)
            If accounts.ContainsKey(user) AndAlso accounts(user) = pair.Substring(user.Length + 1) Then
                Dim token As String = Guid.NewGuid().ToString("N")
                tokens.Add(token)
                Return New Reply With {.Status = HttpStatusCode.OK, .Body = New JObject(New JProperty("access_token", token))}
            End If
        End If
        Return New Reply With {.Status = HttpStatusCode.Unauthorized}
    End Function

    ''' <summary>
    ''' By contract number: the dossiers whose loan applications carry it. Else by last name and
    ''' birth date: the dossiers holding such a customer, the date put through Format as the
    ''' importer does.
    ''' </summary>
    Private Function Search(ByVal query As Specialized.NameValueCollection) As Reply
        Dim contract As String = query(G(937902724))
        Dim found As New List(Of JObject)

        For Each dossier In Items(G(937902833))
            Dim dossierPath As String = G(937902786) & dossier.Value(Of Integer)("id")
            If contract IsNot Nothing Then
                If Items(dossierPath & G(937902470)).Any(Function(loan) loan.Value(Of String)("contractnummer") = contract) Then
                    found.Add(dossier)
                End If
            ElseIf Items(dossierPath & G(937902753)).Any(Function(person) person.Value(Of String)("achternaam") = query(G(937903086)) AndAlso FormatBirthDate(person) = query(G(937903071))) Then
                found.Add(dossier)
            End If
        Next

        Return Embedded("klantdossiers", found)
    End Function

    Private Function FormatBirthDate(ByVal person As JObject) As String
        Dim birthDate As DateTime
        If DateTime.TryParse(person.Value(Of String)("geboortedatum"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, birthDate) Then
            Return Format(birthDate, G(937904197))
        End If
        Return Nothing
    End Function

    Private Function Items(ByVal collection As String) As List(Of JObject)
        If Not store.ContainsKey(collection) Then
            store(collection) = New List(Of JObject)
        End If
        Return store(collection)
    End Function

    Private Function Find(ByVal collection As String, ByVal id As String) As JObject
        Return Items(collection).FirstOrDefault(Function(entry) entry.Value(Of Integer)("id").ToString() = id)
    End Function

    ''' <summary>
    ''' A collection with nothing in it has no _embedded.
    ''' </summary>
    Private Function Embedded(ByVal name As String, ByVal entries As List(Of JObject)) As Reply
        Dim body As New JObject
        If entries.Count > 0 Then
            body("_embedded") = New JObject(New JProperty(name, New JArray(entries)))
        End If
        Return New Reply With {.Status = HttpStatusCode.OK, .Body = body}
    End Function

    Private Function Parse(ByVal body As String) As JObject
        Try
            Return TryCast(JsonConvert.DeserializeObject(body, New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None}), JObject)
        Catch ex As JsonException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the body to the collection with a new id, answering 201 and the new item's path;
    ''' 400 with the errors when the body is no JSON object or lacks the required field.
    ''' </summary>
    Private Function Create(ByVal collection As String, ByVal body As String, ByVal required As String, ByVal itemPath As String) As Reply
        Dim entry As JObject = Parse(body)
        If entry Is Nothing Then
            Return Invalid(String.Empty, "geen JSON-object")
        ElseIf required IsNot Nothing AndAlso String.IsNullOrEmpty(entry.Value(Of String)(required)) Then
            Return Invalid(required, "is verplicht")
        End If

        lastId += 1
        entry("id") = lastId
        Items(collection).Add(entry)
        Return New Reply With {.Status = HttpStatusCode.Created, .Location = itemPath & lastId}
    End Function

    Private Function Invalid(ByVal field As String, ByVal message As String) As Reply
        Dim errorDetail As New JObject(New JProperty("path", field), New JProperty("message", message))
        Return New Reply With {.Status = HttpStatusCode.BadRequest, .Body = New JObject(New JProperty("_embedded", New JObject(New JProperty("errors", New JArray(errorDetail)))))}
    End Function
End Module
