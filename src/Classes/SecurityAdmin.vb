Imports Mono.Data.Sqlite

Namespace Passwordstate
    Public Class SecurityAdmin
        ''' <summary>
        ''' Whether the signed-in user holds the security admin role roleName.
        ''' </summary>
        Public Shared Function QueryIfSecurityAdminRole(roleName As String) As Boolean
            ' Each call opens its own connection through Common.OpenDatabase, and the Using block
            ' closes both it and the command once the count is read.
            Using connection As SqliteConnection = Common.OpenDatabase(),
                  command As New SqliteCommand("SELECT COUNT(*) FROM SecurityAdminRoles WHERE UserID = @UserID AND RoleName = @RoleName", connection)
                command.Parameters.AddWithValue("@UserID", Common.SignedInUserID())
                command.Parameters.AddWithValue("@RoleName", roleName)
                ' SQLite hands back COUNT(*) as a 64-bit integer, hence CLng; one matching row or
                ' several both give True.
                Return CLng(command.ExecuteScalar()) > 0
            End Using
        End Function
    End Class
End Namespace
