Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' Starts the site through ./start on a free loopback port, with a sign-in user who holds the
''' role "PS User Accounts" and one who does not, and stops it when the tests end.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    ''' <summary>
    ''' Written into htpasswd with the {PLAIN} scheme for both users, and sent by NewClient with
    ''' every request.
    ''' </summary>
    Public Const Password As String = "test-password"
    Public Const PageUrl As String = "/admin/users/importlocalaccounts.aspx"
    ''' <summary>
    ''' Nearest folder above the test output that holds the start script; the upload folder and
    ''' database are found under it.
    ''' </summary>
    Public ReadOnly Root As String
    Public ReadOnly BaseAddress As Uri
    Private ReadOnly _site As Process

    Public Sub New()
        Root = AppContext.BaseDirectory
        ' If no folder up to the root holds start, GetDirectoryName gives Nothing and Path.Combine
        ' then throws ArgumentNullException.
        While Not File.Exists(Path.Combine(Root, "start"))
            Root = Path.GetDirectoryName(Root)
        End While
        Dim htpasswd As String = Path.Combine(Root, "src", "App_Data", "htpasswd")
        Dim lines As String() = If(File.Exists(htpasswd), File.ReadAllLines(htpasswd), New String() {})
        For Each name In {"test-admin", "test-user"}
            ' A user already listed keeps its line untouched, so reruns add no duplicates, but
            ' such a line keeps whatever password it was written with.
            If Not lines.Any(Function(line) line.StartsWith(name & ":")) Then
                File.AppendAllText(htpasswd, name & ":{PLAIN}" & Password & vbLf)
            End If
        Next

        ' Port 0 lets the system pick a free port; the listener stops at once so the site can bind
        ' that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseAddress = New Uri("http://127.0.0.1:" & port)

        Dim start As New ProcessStartInfo("bash", Path.Combine(Root, "start")) With {.RedirectStandardOutput = True, .RedirectStandardError = True}
        start.Environment("PORT") = port.ToString()
        _site = Process.Start(start)
        ' Reading both redirected streams in the background keeps their pipes from filling and
        ' stalling the site.
        _site.BeginOutputReadLine()
        _site.BeginErrorReadLine()

        Using client As HttpClient = NewClient("test-admin")
            Dim deadline As Date = Date.Now.AddMinutes(3)
            ' Any HTTP answer, whatever its status, ends the wait; a refused connection surfaces
            ' from .Result as AggregateException and is retried every 500 ms.
            Do
                Try
                    client.GetAsync(PageUrl).Result.Dispose()
                    Exit Do
                Catch ex As AggregateException When Date.Now < deadline AndAlso Not _site.HasExited
                    Threading.Thread.Sleep(500)
                End Try
            Loop
        End Using
        Using connection As SqliteConnection = OpenDatabase(), command As SqliteCommand = connection.CreateCommand()
            ' OR IGNORE makes the insert do nothing when it would break a table constraint, so
            ' such a clash does not throw.
            command.CommandText = "INSERT OR IGNORE INTO SecurityAdminRoles (UserID, RoleName) VALUES (@UserID, @RoleName)"
            command.Parameters.AddWithValue("@UserID", "test-admin")
            command.Parameters.AddWithValue("@RoleName", "PS User Accounts")
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Function NewClient(userName As String) As HttpClient
        ' Redirects are not followed so tests can check the 302 and its Location; each client
        ' keeps its own cookies.
        Dim handler As New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()}
        Dim client As New HttpClient(handler) With {.BaseAddress = BaseAddress}
        client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic",
            Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(userName & ":" & Password)))
        Return client
    End Function

    ''' <summary>
    ''' Opens the page as a browser would, then posts it back as a click on eventTarget, with
    ''' file (name, content) in the upload field when given. The page is opened by formClient
    ''' when given, else by client.
    ''' </summary>
    Public Function PostBack(client As HttpClient, eventTarget As String, Optional fileName As String = Nothing, Optional fileContent As String = Nothing, Optional formClient As HttpClient = Nothing) As HttpResponseMessage
        ' Fetching the form with formClient lets a client that the page turns away still post a
        ' form carrying valid hidden fields.
        Dim page As String = If(formClient, client).GetStringAsync(PageUrl).Result
        Dim form As New MultipartFormDataContent()
        For Each field In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' ASP.NET renders these hidden inputs with id before value; a field not found gives an
            ' empty Groups(1).Value and is posted empty.
            form.Add(New StringContent(Regex.Match(page, "id=""" & field & """ value=""([^""]*)""").Groups(1).Value), field)
        Next
        form.Add(New StringContent(eventTarget), "__EVENTTARGET")
        form.Add(New StringContent(""), "__EVENTARGUMENT")
        If fileName IsNot Nothing Then
            Dim file As New StringContent(fileContent)
            file.Headers.ContentType = New MediaTypeHeaderValue(If(fileName.EndsWith(".csv"), "text/csv", "text/plain"))
            ' RadUpload1 must equal the upload control's UniqueID, the key its OnLoad looks for in
            ' the posted files.
            form.Add(file, "RadUpload1", fileName)
        End If
        Return client.PostAsync(PageUrl, form).Result
    End Function

    Public Function OpenDatabase() As SqliteConnection
        Dim connection As New SqliteConnection("Data Source=" & Path.Combine(Root, "src", "App_Data", "security.db"))
        connection.Open()
        Return connection
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' TERM first lets the start script stop the site itself; after 20 seconds Kill(True) ends
        ' the whole process tree.
        Process.Start("kill", "-TERM " & _site.Id).WaitForExit()
        If Not _site.WaitForExit(20000) Then _site.Kill(True)
    End Sub
End Class
