<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Uses the running site as a browser does: keeps the cookies, reads the form of the last page and posts it back
''' with __VIEWSTATE, __EVENTVALIDATION and the control values.
''' </summary>
Public Class Browser
    Public Const Base As String = "http://127.0.0.1:8080/"
    Private ReadOnly client As HttpClient
    Public Property Html As String = ""
    Public Property Url As Uri

    Public Sub New()
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = True}) With {
            .Timeout = TimeSpan.FromMinutes(5)}
    End Sub

    Public Function [Get](path As String) As String
        Return Send(client.GetAsync(Base & path).Result)
    End Function

    ''' <summary>Logs in and returns the page the login lands on.</summary>
    Public Function Login(biocode As String, password As String) As String
        [Get]("Login.aspx")
        Return Post("btnLogin", New Dictionary(Of String, String) From {{"txtBiocode", biocode}, {"txtPassword", password}})
    End Function

    ''' <summary>Posts the current form back. submit: a button's name (its value is sent), or "" for none.</summary>
    Public Function Post(submit As String, Optional values As Dictionary(Of String, String) = Nothing,
                         Optional eventTarget As String = "", Optional eventArgument As String = "") As String
        Dim form = FormValues()
        If values IsNot Nothing Then
            For Each kv In values
                Dim key = FullName(kv.Key)
                If kv.Value Is Nothing Then form.Remove(key) Else form(key) = kv.Value
            Next
        End If
        form("__EVENTTARGET") = If(eventTarget = "", "", FullName(eventTarget))
        form("__EVENTARGUMENT") = eventArgument
        If submit <> "" Then
            Dim name = FullName(submit)
            Dim m = Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>", RegexOptions.IgnoreCase)
            form(name) = If(m.Success, Attr(m.Value, "value"), "")
        End If
        Dim action = Regex.Match(Html, "<form[^>]*action=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
        Dim target = If(action = "", Url, New Uri(Url, WebUtility.HtmlDecode(action)))
        Return Send(client.PostAsync(target, New FormUrlEncodedContent(form)).Result)
    End Function

    ''' <summary>Posts the form as multipart/form-data, as a browser does: every file input goes, those with no file
    ''' chosen as an empty part. files: field name to (file name, bytes).</summary>
    Public Function PostFiles(submit As String, files As Dictionary(Of String, Tuple(Of String, Byte())),
                              Optional values As Dictionary(Of String, String) = Nothing) As String
        Dim form = FormValues()
        If values IsNot Nothing Then
            For Each kv In values
                form(FullName(kv.Key)) = kv.Value
            Next
        End If
        form("__EVENTTARGET") = "" : form("__EVENTARGUMENT") = ""
        If submit <> "" Then form(FullName(submit)) = "x"
        Dim content As New MultipartFormDataContent
        For Each kv In form
            content.Add(New StringContent(kv.Value), kv.Key)
        Next
        Dim chosen = files.ToDictionary(Function(kv) FullName(kv.Key), Function(kv) kv.Value)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*type=""file""[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(m.Value, "name"), f As Tuple(Of String, Byte()) = Nothing
            If name = "" Then Continue For
            If Not chosen.TryGetValue(name, f) Then f = Tuple.Create("", Array.Empty(Of Byte)())
            Dim part As New ByteArrayContent(f.Item2)
            part.Headers.ContentDisposition = New Headers.ContentDispositionHeaderValue("form-data") With {.Name = """" & name & """", .FileName = """" & f.Item1 & """"}
            part.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/octet-stream")
            content.Add(part)
        Next
        Return Send(client.PostAsync(Url, content).Result)
    End Function

    ''' <summary>The name attribute of the control whose id ends in the given ID (or the name itself).</summary>
    Public Function FullName(id As String) As String
        If Regex.IsMatch(Html, "name=""" & Regex.Escape(id) & """") Then Return id
        Dim m = Regex.Match(Html, "name=""([^""]*\$" & Regex.Escape(id) & ")""")
        Return If(m.Success, m.Groups(1).Value, id)
    End Function

    ''' <summary>The values a browser would send for the form's inputs, selects and text areas.</summary>
    Public Function FormValues() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(m.Value, "name"), type = Attr(m.Value, "type").ToLower()
            If name = "" OrElse type = "submit" OrElse type = "button" OrElse type = "image" OrElse type = "file" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(m.Value, "\bchecked\b") Then Continue For
            form(name) = If(type = "checkbox" AndAlso Not m.Value.Contains("value="), "on", Attr(m.Value, "value"))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name")
            Dim opts = Regex.Matches(m.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            If name = "" OrElse opts.Count = 0 Then Continue For
            Dim chosen = opts.Cast(Of Match).FirstOrDefault(Function(o) o.Value.Contains("selected"))
            form(name) = Attr(If(chosen, opts(0)).Value, "value")
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name")
            If name <> "" Then form(name) = WebUtility.HtmlDecode(m.Groups(2).Value.TrimStart(ChrW(13), ChrW(10)))
        Next
        Return form
    End Function

    ''' <summary>Text of the element with the given id, tags stripped.</summary>
    Public Function Text(id As String) As String
        Dim m = Regex.Match(Html, "<(\w+)[^>]*id=""(?:[^""]*_)?" & Regex.Escape(id) & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        Return If(m.Success, WebUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "<[^>]+>", "")).Trim(), Nothing)
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, "\b" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), "")
    End Function

    Private Function Send(response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function
End Class

''' <summary>The database behind the stand-in, to put test data in and to check what the site wrote.</summary>
Public Module Db
    Public Const ConnectionString As String = "Host=127.0.0.1;Port=54320;Username=postgres;Database=eleave"

    Public Function Scalar(sql As String, ParamArray args() As Object) As Object
        Using cn As New NpgsqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New NpgsqlCommand(sql, cn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("p" & (i + 1), args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Module

''' <summary>The messages the mail server kept (.run/mail, one file each).</summary>
Public Module Mail
    Public ReadOnly Folder As String = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../.run/mail/new"))

    Public Function Messages() As List(Of String)
        If Not IO.Directory.Exists(Folder) Then Return New List(Of String)
        Return IO.Directory.GetFiles(Folder).Select(Function(f) IO.File.ReadAllText(f)).ToList()
    End Function
End Module
