Imports System.Configuration
Imports System.Web
Imports Mono.Data.Sqlite

Namespace Passwordstate
    Public Class Common
        ''' <summary>
        ''' Sends a visitor who is not signed in to the sign-in page, which comes back to path
        ''' afterwards, and ends the response.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(path As String)
            If SignedInUserID() = "" Then
                HttpContext.Current.Response.Redirect("/logon.aspx?ReturnUrl=" & HttpUtility.UrlEncode(path), True)
            End If
        End Sub

        ''' <summary>
        ''' A style element for the classes that the pages' markup uses.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & vbCrLf &
                "body { font-family: Arial, Helvetica, sans-serif; font-size: 12px; color: #494949; }" & vbCrLf &
                ".outerPageContainer { width: 100%; }" & vbCrLf &
                ".innerPageContainer { margin: 0 auto; }" & vbCrLf &
                ".paddingContainer { padding: 10px; }" & vbCrLf &
                ".title { font-size: 14px; font-weight: bold; color: #494949; }" & vbCrLf &
                ".line { height: 1px; margin: 4px 0; background-color: #b5b5b5; }" & vbCrLf &
                ".stLink2 { margin-right: 8px; color: #2a6ebb; font-weight: bold; text-decoration: none; }" & vbCrLf &
                "</style>"
        End Function

        ''' <summary>
        ''' The name that the web server signed the user in with, or "" when nobody is signed in.
        ''' </summary>
        Friend Shared Function SignedInUserID() As String
            Return If(HttpContext.Current.Request.ServerVariables("REMOTE_USER"), "")
        End Function

        Friend Shared Function OpenDatabase() As SqliteConnection
            Dim connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
            connection.Open()
            Return connection
        End Function
    End Class
End Namespace
