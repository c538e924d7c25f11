Imports System.Security.Cryptography
Imports System.Web
Imports Microsoft.VisualBasic.FileIO
Imports Mono.Data.Sqlite

Namespace Passwordstate
    Public Class User
        ''' <summary>
        ''' Adds each row of the CSV file fileName in ~/upload, after its header row, as a local
        ''' login account. Columns by position: UserID, FirstName, Surname, EmailAddress, Password,
        ''' SiteID. A row that breaks a rule of the UserAccounts table is skipped.
        ''' </summary>
        Public Shared Sub AddNewUserViaCSVForms(fileName As String)
            Using parser As New TextFieldParser(HttpContext.Current.Server.MapPath("~/upload/" & fileName)),
                  connection As SqliteConnection = Common.OpenDatabase()
                parser.SetDelimiters(",")
                parser.ReadFields()
                While Not parser.EndOfData
                    Dim fields As String() = parser.ReadFields()
                    If fields.Length < 6 OrElse fields(4) = "" Then Continue While

                    ' The password is kept only as a salted hash.
                    Dim hash As New Rfc2898DeriveBytes(fields(4), 16, 10000)
                    Using command As New SqliteCommand("INSERT INTO UserAccounts (UserID, FirstName, Surname, EmailAddress, PasswordHash, PasswordSalt, SiteID) " &
                                                       "VALUES (@UserID, @FirstName, @Surname, @EmailAddress, @PasswordHash, @PasswordSalt, @SiteID)", connection)
                        command.Parameters.AddWithValue("@UserID", fields(0))
                        command.Parameters.AddWithValue("@FirstName", fields(1))
                        command.Parameters.AddWithValue("@Surname", fields(2))
                        command.Parameters.AddWithValue("@EmailAddress", If(fields(3) = "", CObj(DBNull.Value), fields(3)))
                        command.Parameters.AddWithValue("@PasswordHash", Convert.ToBase64String(hash.GetBytes(32)))
                        command.Parameters.AddWithValue("@PasswordSalt", Convert.ToBase64String(hash.Salt))
                        command.Parameters.AddWithValue("@SiteID", fields(5))
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As SqliteException
                            ' The row breaks a rule of the table, so it is left out.
                        End Try
                    End Using
                End While
            End Using
        End Sub
    End Class
End Namespace
