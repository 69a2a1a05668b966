Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports Mono.Data.Sqlite
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The stack that ./test starts: the page's URL, its database and the mail folder.</summary>
Public Module Site

    Public ReadOnly Url As String = Environment.GetEnvironmentVariable("TEST_URL")

    ''' <summary>Runs SQL against the site's database, with the test's number as @N.</summary>
    Public Function Sql(query As String, n As Integer) As DataTable
        Using connection As New SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("TEST_DB")), command As New SqliteCommand(query, connection)
            connection.Open()
            command.Parameters.AddWithValue("@N", n)
            Dim table As New DataTable
            table.Load(command.ExecuteReader())
            Return table
        End Using
    End Function

    ''' <summary>List N with entries: Admin N (A), User N (V, expiring, with notes), External N (V, another site),
    ''' Local N (V, a local group with User N in it) and AD N (M, an Active Directory group).</summary>
    Public Sub Seed(n As Integer, Optional inheritsPermissions As Boolean = False)
        Sql("INSERT INTO PasswordLists VALUES (@N, 'List ' || @N, 'list.png', " & If(inheritsPermissions, 1, 0) & ");
             INSERT INTO Users VALUES ('admin' || @N, 'Admin ' || @N, 'admin' || @N || '@test', 0), ('user' || @N, 'User ' || @N, 'user' || @N || '@test', 0), ('ext' || @N, 'External ' || @N, '', 2);
             INSERT INTO SecurityGroups VALUES (@N * 10 + 1, 'Local ' || @N, 0, 0), (@N * 10 + 2, 'AD ' || @N, 1, 0);
             INSERT INTO SecurityGroupMembership VALUES (@N * 10 + 1, 'user' || @N);
             INSERT INTO PasswordListACL (PasswordListID, UserID, SecurityGroupID, Permissions, AccessExpiresAt, Notes) VALUES
                 (@N, 'admin' || @N, NULL, 'A', NULL, ''), (@N, 'user' || @N, NULL, 'V', '2027-06-30 17:00:00', 'Temporary'), (@N, 'ext' || @N, NULL, 'V', NULL, ''),
                 (@N, NULL, @N * 10 + 1, 'V', NULL, ''), (@N, NULL, @N * 10 + 2, 'M', NULL, '');", n)
    End Sub

    ''' <summary>The sign-in stand-in's query for a user of list N.</summary>
    Public Function SignIn(n As Integer, Optional user As String = "admin") As String
        Return $"UserID={user}{n}&PasswordListID={n}&ScreenResolution=1920x1080&CultureInfo=en-US&UserCultureInfo="
    End Function

    Public Function MailsTo(address As String) As String()
        Return Directory.GetFiles(Path.Combine(Environment.GetEnvironmentVariable("TEST_MAIL"), "new")).Select(AddressOf File.ReadAllText).Where(Function(mail) mail.Contains("To: " & address)).ToArray()
    End Function

End Module

''' <summary>A browser with a cookie jar on the page: it signs in, opens the page and posts back as the page's links do.</summary>
Public Class Browser

    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
    Private PageUrl As String
    Public Html As String
    Public Body As String
    Public Location As String

    Public Sub New(session As String, Optional query As String = "")
        Send(New HttpRequestMessage(HttpMethod.Get, Url & "/signin.axd?" & session))
        Open(query)
    End Sub

    Public Sub Open(Optional query As String = "")
        PageUrl = Url & "/viewpasswordlistpermissions.aspx" & query
        Send(New HttpRequestMessage(HttpMethod.Get, PageUrl))
    End Sub

    ''' <summary>Posts the form with the page's hidden fields, the event and the fields given as name, value pairs.</summary>
    Public Sub PostBack(target As String, argument As String, ParamArray fields As String())
        Dim form As New Dictionary(Of String, String)
        For Each hidden As Match In Regex.Matches(Html, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(hidden.Groups(1).Value) = HttpUtility.HtmlDecode(hidden.Groups(2).Value)
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Send(New HttpRequestMessage(HttpMethod.Post, PageUrl) With {.Content = New FormUrlEncodedContent(form)})
    End Sub

    ''' <summary>Clicks an item of the menu in the row of this user or group; fails when the item is not an enabled link.</summary>
    Public Sub Click(name As String, itemText As String)
        Dim link As Match = Regex.Match(Row(name), "__doPostBack\('([^']+)','(\d+)'\)"">" & Regex.Escape(itemText) & "<")
        Assert.True(link.Success, itemText & " is not enabled for " & name)
        PostBack(link.Groups(1).Value, link.Groups(2).Value)
    End Sub

    ''' <summary>The grid row of this user or group, HTML-decoded.</summary>
    Public Function Row(name As String) As String
        Return HttpUtility.HtmlDecode(Regex.Match(Html, "<tr id=""RadGrid1_i\d+"">(?:(?!</tr>).)*<td>" & Regex.Escape(name) & "</td>.*?</tr>", RegexOptions.Singleline).Value)
    End Function

    Public ReadOnly Property RowCount As Integer
        Get
            Return Regex.Matches(Html, "<tr id=""RadGrid1_i").Count
        End Get
    End Property

    ''' <summary>Keeps the last page's HTML across redirects, the redirect's target and the last response's body.</summary>
    Private Sub Send(request As HttpRequestMessage)
        Dim response As HttpResponseMessage = Client.SendAsync(request).Result
        Location = If(response.Headers.Location?.OriginalString, "")
        Body = response.Content.ReadAsStringAsync().Result
        If response.StatusCode = HttpStatusCode.OK Then Html = Body
    End Sub

End Class
