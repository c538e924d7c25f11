Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Security.Cryptography
Imports Microsoft.Data.Sqlite
Imports Xunit

''' <summary>
''' xUnit shares one SiteFixture among all tests of the class, so they hit the same running site and
''' database; test-admin holds the role "PS User Accounts" and test-user does not.
''' </summary>
Public Class ImportPageTests
    Implements IClassFixture(Of SiteFixture)

    ''' <summary>
    ''' Equals the template the site serves, and is the row the importer reads past before adding
    ''' accounts.
    ''' </summary>
    Private Const Header As String = "UserID,FirstName,Surname,EmailAddress,Password,SiteID" & vbLf
    Private ReadOnly _site As SiteFixture
    ' Starts the user ids and file names of this run, so that a later run finds none of them.
    Private ReadOnly _prefix As String = "t" & Guid.NewGuid().ToString("N").Substring(0, 12)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test also gets its own _prefix and
    ''' ReadAccounts sees only that test's rows.
    ''' </summary>
    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub SecurityAdminGetsThePage()
        Using client As HttpClient = _site.NewClient("test-admin"), response As HttpResponseMessage = client.GetAsync(SiteFixture.PageUrl).Result
            Assert.Equal(HttpStatusCode.OK, response.StatusCode)
            Dim page As String = response.Content.ReadAsStringAsync().Result
            Assert.Contains("CSV File Format", page)
            ' The upload control only takes a posted file whose form key equals its UniqueID, and
            ' PostBack posts files under RadUpload1.
            Assert.Matches("<input type=""file""[^>]*name=""RadUpload1""", page)
            ' Submit and Cancel are links rather than buttons; PostBack clicks them by naming them
            ' in __EVENTTARGET.
            Assert.Matches(">Submit</a>", page)
            Assert.Matches(">Cancel</a>", page)
            ' (?s) lets . cross line breaks, so the style element, like the one
            ' Common.ReturnCSSStyling returns, need only lie somewhere between <head and </head>.
            Assert.Matches("(?s)<head.*<style type=""text/css"">.*\.outerPageContainer.*</style>.*</head>", page)
        End Using
    End Sub

    <Fact>
    Public Sub UserWithoutTheRoleIsSentToTheErrorPage()
        Using client As HttpClient = _site.NewClient("test-user"), response As HttpResponseMessage = client.GetAsync(SiteFixture.PageUrl).Result
            ' NewClient turns off automatic redirects, so the 302 and its Location reach the test.
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
            Assert.Equal("/error/nonsecurityadmin.aspx", response.Headers.Location.OriginalString)
        End Using

        ' A postback of Submit, on a form that a security admin opened, is sent away and imports nothing.
        Dim csv As String = Header & _prefix & "a,Ann,Lee,,pass-a,1" & vbLf
        ' The admin's GET supplies the view state and event validation, so test-user posts the
        ' same form an admin would.
        Using admin As HttpClient = _site.NewClient("test-admin"), client As HttpClient = _site.NewClient("test-user"),
              response As HttpResponseMessage = _site.PostBack(client, "SubmitButton", _prefix & ".csv", csv, admin)
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
            Assert.Equal("/error/nonsecurityadmin.aspx", response.Headers.Location.OriginalString)
        End Using
        ' File.Delete does nothing when the file is missing, so this clears the upload whether or
        ' not it was saved before the redirect.
        File.Delete(Path.Combine(_site.Root, "src", "upload", _prefix & ".csv"))
        Assert.Empty(ReadAccounts(_prefix))
    End Sub

    <Fact>
    Public Sub CancelGoesToTheDefaultPage()
        Using client As HttpClient = _site.NewClient("test-admin"), response As HttpResponseMessage = _site.PostBack(client, "CancelButton")
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
            Assert.EndsWith("/default.aspx", response.Headers.Location.OriginalString)
        End Using
    End Sub

    <Fact>
    Public Sub GenerateButtonOpensTheTemplate()
        Using client As HttpClient = _site.NewClient("test-admin")
            Dim page As String = client.GetStringAsync(SiteFixture.PageUrl).Result
            ' The stub RadButton writes onclick as OnClientClicking followed by "(this,
            ' {set_cancel: ...});", so an OnClientClicking of openTemplate gives an onclick
            ' starting "openTemplate(".
            Assert.Matches("<button id=""GenerateButton""[^>]*onclick=""openTemplate\(", page)
            Assert.Contains("document.location.href = 'useraccountlocalloginstemplate.csv';", page)
            ' Dropping carriage returns lets a template saved with CRLF line ends still equal
            ' Header, which ends in a bare LF.
            Assert.Equal(Header, client.GetStringAsync("/admin/users/useraccountlocalloginstemplate.csv").Result.Replace(vbCr, ""))
        End Using
    End Sub

    <Fact>
    Public Sub SubmitOfACsvFileImportsItsRows()
        Dim csv As String = Header &
            _prefix & "a,Ann,Lee," & _prefix & "a@example.com,pass-a,1" & vbLf &
            _prefix & "b,Bob,Ray,,pass-b,2" & vbLf
        Dim uploaded As String = Path.Combine(_site.Root, "src", "upload", _prefix & ".csv")
        Using client As HttpClient = _site.NewClient("test-admin"), response As HttpResponseMessage = _site.PostBack(client, "SubmitButton", _prefix & ".csv", csv)
            Dim page As String = response.Content.ReadAsStringAsync().Result
            ' csv.Length serves as the byte count because every character is ASCII, one byte each
            ' in UTF-8; the header alone is 54 bytes, 53 characters plus the LF.
            Assert.Matches("(?s)Uploaded files in the target folder:</div>\s*" & _prefix & "\.csv\s*" & csv.Length & " bytes", page)
            Assert.Contains("No invalid files", page)
        End Using
        ' StringContent sends UTF-8 and ReadAllText reads UTF-8, so equal strings mean the upload
        ' was saved unchanged into src/upload.
        Assert.Equal(csv, File.ReadAllText(uploaded))
        File.Delete(uploaded)

        Dim rows As List(Of String()) = ReadAccounts(_prefix)
        Assert.Equal({_prefix & "a", _prefix & "b"}, rows.Select(Function(row) row(0)))
        Assert.Equal({"Ann", "Lee", _prefix & "a@example.com", "1"}, {rows(0)(1), rows(0)(2), rows(0)(3), rows(0)(6)})
        ' Rebuilds the hash from the stored salt as User.AddNewUserViaCSVForms makes it, PBKDF2
        ' with SHA-1, 10000 rounds and 32 bytes, and compares it with the stored hash.
        Assert.Equal(rows(0)(4), Convert.ToBase64String(Rfc2898DeriveBytes.Pbkdf2("pass-a", Convert.FromBase64String(rows(0)(5)), 10000, HashAlgorithmName.SHA1, 32)))
        ' Each row's Rfc2898DeriveBytes draws its own random 16-byte salt, so the two salts
        ' differ.
        Assert.NotEqual(rows(0)(5), rows(1)(5))
        ' No account starts with "UserID", showing the header row was read past rather than
        ' imported.
        Assert.Empty(ReadAccounts("UserID"))
    End Sub

    <Fact>
    Public Sub SubmitOfAnotherFileTypeListsItAsInvalid()
        Dim text As String = Header & _prefix & "a,Ann,Lee,,pass-a,1" & vbLf
        Using client As HttpClient = _site.NewClient("test-admin"), response As HttpResponseMessage = _site.PostBack(client, "SubmitButton", _prefix & ".txt", text)
            Dim page As String = response.Content.ReadAsStringAsync().Result
            ' PostBack labels a non-.csv file text/plain, and the page reports its name, its size
            ' in bytes and that type.
            Assert.Matches("(?s)Invalid files:<br>\s*File:\s*" & _prefix & "\.txt\s*<br />\s*File Size:\s*" & text.Length & " bytes\s*<br />\s*Mime-type:\s*text/plain", page)
        End Using
        Assert.False(File.Exists(Path.Combine(_site.Root, "src", "upload", _prefix & ".txt")))
        Assert.Empty(ReadAccounts(_prefix))
    End Sub

    <Fact>
    Public Sub ImportSkipsRowsThatBreakTheFormatRules()
        ' Kept: the first row and the last, whose quoted FirstName holds a comma. Skipped: an empty
        ' FirstName, an empty Password, a UserID over 100 characters, a repeated UserID, a repeated
        ' EmailAddress and a SiteID that is not a number.
        Dim csv As String = Header &
            _prefix & "a,Ann,Lee," & _prefix & "a@example.com,pass-a,1" & vbLf &
            _prefix & "b,,Lee,,pass-b,1" & vbLf &
            _prefix & "c,Ann,Lee,,,1" & vbLf &
            _prefix & New String("d"c, 100) & ",Ann,Lee,,pass-d,1" & vbLf &
            _prefix & "a,Other,Lee,,pass-a,1" & vbLf &
            _prefix & "e,Ann,Lee," & _prefix & "a@example.com,pass-e,1" & vbLf &
            _prefix & "f,Ann,Lee,,pass-f,one" & vbLf &
            _prefix & "g,""Lee, Ann"",Lee,,pass-g,1" & vbLf
        Using client As HttpClient = _site.NewClient("test-admin")
            _site.PostBack(client, "SubmitButton", _prefix & ".csv", csv).Dispose()
        End Using
        File.Delete(Path.Combine(_site.Root, "src", "upload", _prefix & ".csv"))

        Dim rows As List(Of String()) = ReadAccounts(_prefix)
        ' Only the empty Password is dropped by the importer's own check; the other skipped rows
        ' depend on UserAccounts refusing the insert, whose SqliteException the importer swallows.
        Assert.Equal({_prefix & "a", _prefix & "g"}, rows.Select(Function(row) row(0)))
        ' "Ann" shows the first prefix-a row stayed and the repeat with "Other" did not replace
        ' it; TextFieldParser keeps the quoted comma inside "Lee, Ann".
        Assert.Equal({"Ann", "Lee, Ann"}, rows.Select(Function(row) row(1)))
    End Sub

    ''' <summary>
    ''' The accounts whose UserID starts with prefix, in order of UserID, each as its columns.
    ''' </summary>
    Private Function ReadAccounts(prefix As String) As List(Of String())
        Dim rows As New List(Of String())
        Using connection As SqliteConnection = _site.OpenDatabase(), command As SqliteCommand = connection.CreateCommand()
            ' substr against length compares the prefix literally, where LIKE would read % and _
            ' in it as wildcards.
            command.CommandText = "SELECT UserID, FirstName, Surname, EmailAddress, PasswordHash, PasswordSalt, SiteID FROM UserAccounts WHERE substr(UserID, 1, length(@Prefix)) = @Prefix ORDER BY UserID"
            command.Parameters.AddWithValue("@Prefix", prefix)
            Using reader As SqliteDataReader = command.ExecuteReader()
                While reader.Read()
                    ' An EmailAddress stored as NULL reads back as DBNull, which Convert.ToString
                    ' turns into "".
                    rows.Add(Enumerable.Range(0, reader.FieldCount).Select(Function(i) Convert.ToString(reader.GetValue(i))).ToArray())
                End While
            End Using
        End Using
        Return rows
    End Function
End Class
