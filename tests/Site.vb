' Drives the running site over HTTP as a browser does (SITE_URL, default http://127.0.0.1:8080),
' and puts test data into its database.
Public Class Site

    ''' <summary>
    ''' SITE_URL, when set, replaces the default address.
    ''' </summary>
    Public Shared ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' Resolved from the test binaries' folder, four levels up, to the same database file the site
    ''' uses.
    ''' </summary>
    Private Shared ReadOnly Database As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/NursingNotes.db")

    ' Runs the SQL with its values bound to @p0, @p1, ...; returns the first value it selects.
    Public Shared Function Query(sql As String, ParamArray values() As Object) As Object
        ' Each call opens its own connection, separate from the site's connections to the same
        ' file.
        Using connection As New SqliteConnection("Data Source=" & Database), command As New SqliteCommand(sql, connection)
            connection.Open()
            For i As Integer = 0 To values.Length - 1
                ' Values are bound as given, with no conversion of Nothing.
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ' Returns the first column of the first row, or Nothing. SQLite integers come back as
            ' Long, so counts are compared with 0L.
            Return command.ExecuteScalar()
        End Using
    End Function

    ' The text inside the element with that id.
    Public Shared Function Text(html As String, id As String) As String
        ' Only the text up to the element's first inner tag is taken. A missing id gives an empty
        ' string.
        Return Regex.Match(html, "id=""" & id & """[^>]*>([^<]*)<").Groups(1).Value.Trim()
    End Function

End Class

Public Class Browser

    ''' <summary>
    ''' Each Browser has its own cookie container, so each one holds a separate session.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    ''' <summary>
    ''' The page last opened, to which PostBack posts.
    ''' </summary>
    Private pageUrl As String
    Public Property Html As String
    Public Property Address As String

    Public Sub SignIn(userCode As String, outletCode As String)
        ' Every sign-in posts head office code H1.
        Send(HttpMethod.Post, Site.Url & "/Host/SignIn.aspx", New Dictionary(Of String, String) From {
             {"UserCode", userCode}, {"HoCode", "H1"}, {"OutletCode", outletCode}})
    End Sub

    Public Function Open(query As String) As String
        pageUrl = Site.Url & "/NS/NursingNotes.aspx?" & query
        Return Send(HttpMethod.Get, pageUrl, Nothing)
    End Function

    ' Posts the page's form back with its inputs and textareas as they stand, changed by the name/value pairs given.
    Public Function PostBack(ParamArray changes() As String) As String
        Dim fields As New Dictionary(Of String, String)
        ' Works as a browser's form submit: buttons are left out unless named in changes, and so
        ' are unchecked checkboxes.
        For Each input As Match In Regex.Matches(Html, "<input ([^>]*)>")
            Dim name As String = Attribute(input.Value, "name"), type As String = Attribute(input.Value, "type")
            If name = "" OrElse {"submit", "button", "image"}.Contains(type) OrElse
               (type = "checkbox" AndAlso Not input.Value.Contains("checked=")) Then Continue For
            ' A checked box without a value attribute is posted with an empty value.
            fields(name) = Attribute(input.Value, "value")
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea [^>]*name=""([^""]*)""[^>]*>([^<]*)</textarea>")
            ' The page encodes textarea content, so it is decoded to post back what the user would
            ' see.
            fields(area.Groups(1).Value) = HttpUtility.HtmlDecode(area.Groups(2).Value)
        Next
        ' Changes come in name/value pairs. A Nothing value removes that field from the post.
        For i As Integer = 0 To changes.Length - 1 Step 2
            If changes(i + 1) Is Nothing Then fields.Remove(changes(i)) Else fields(changes(i)) = changes(i + 1)
        Next
        Return Send(HttpMethod.Post, pageUrl, fields)
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        ' Matches only double-quoted attributes preceded by whitespace. A missing attribute gives
        ' an empty string.
        Return HttpUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    Private Function Send(method As HttpMethod, url As String, fields As Dictionary(Of String, String)) As String
        Dim request As New HttpRequestMessage(method, url)
        If fields IsNot Nothing Then request.Content = New FormUrlEncodedContent(fields)
        ' The call blocks until the response arrives. Redirects are followed, so the request URI
        ' is the final page.
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Address = response.RequestMessage.RequestUri.ToString()
        ' Html keeps the last page, which is the form the next PostBack reads.
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

End Class
