Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Microsoft.Data.Sqlite
Imports Xunit

Public Class ImportPageTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub SecurityAdminGetsThePage()
        Using client As HttpClient = _site.NewClient("test-admin"), response As HttpResponseMessage = client.GetAsync(SiteFixture.PageUrl).Result
            Assert.Equal(HttpStatusCode.OK, response.StatusCode)
            Dim page As String = response.Content.ReadAsStringAsync().Result
            Assert.Contains("CSV File Format", page)
            Assert.Matches("<input type=""file""[^>]*name=""RadUpload1""", page)
            Assert.Matches(">Submit</a>", page)
            Assert.Matches(">Cancel</a>", page)
            Assert.Matches("(?s)<head.*<style type=""text/css"">.*\.outerPageContainer.*</style>.*</head>", page)
        End Using
    End Sub

    <Fact>
    Public Sub UserWithoutTheRoleIsSentToTheErrorPage()
        Using client As HttpClient = _site.NewClient("test-user"), response As HttpResponseMessage = client.GetAsync(SiteFixture.PageUrl).Result
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
            Assert.Equal("/error/nonsecurityadmin.aspx", response.Headers.Location.OriginalString)
        End Using
    End Sub

    <Fact>
    Public Sub CancelGoesToTheDefaultPage()
        Using client As HttpClient = _site.NewClient("test-admin"), response As HttpResponseMessage = _site.PostBack(client, "CancelButton")
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
            Assert.EndsWith("/default.aspx", response.Headers.Location.OriginalString)
        End Using
    End Sub
End Class
