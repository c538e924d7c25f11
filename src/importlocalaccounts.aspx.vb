' Lets a security admin import local user accounts from uploaded CSV files. Page_Load checks the
' session and the "PS User Accounts" admin role, and adds CSS on the first request. The upload
' handler saves each file under a numbered name, and the submit handler lists invalid or uploaded
' files before passing one uploaded file name to the CSV import.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Upload
Imports System.IO
Imports Passwordstate
Partial Class admin_users_importlocalaccounts
    Inherits System.Web.UI.Page

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
        If Not Page.IsPostBack Then
            litHead.Text = System.Environment.NewLine & Common.ReturnCSSStyling()
        End If

        ' The role check runs on every request, postbacks included, and passing True ends the
        ' response so no later handler runs.
        If Not SecurityAdmin.QueryIfSecurityAdminRole("PS User Accounts") Then
            Response.Redirect("/error/nonsecurityadmin.aspx", True)
        End If
    End Sub

    Protected Sub RadUpload1_FileExists1(ByVal sender As Object, ByVal e As UploadedFileEventArgs)
        ' The suffix starts at 1, so "users.csv" is saved as "users1.csv", or as "users2.csv" if
        ' that name already exists.
        Dim index As Integer = 1
        Dim file As UploadedFile = e.UploadedFile
        Dim FolderPath As String = Server.MapPath(RadUpload1.TargetFolder)
        Dim filePath As String = Path.Combine(FolderPath, file.GetNameWithoutExtension() + index.ToString() + file.GetExtension())

        While (IO.File.Exists(filePath))
            index += 1
            filePath = Path.Combine(FolderPath, file.GetNameWithoutExtension() + index.ToString() + file.GetExtension())
        End While

        file.SaveAs(filePath)

    End Sub

    Protected Sub SubmitButton_Click(sender As Object, e As EventArgs) Handles SubmitButton.Click

        Dim csvFileToImport As String
        Dim csvFileToImportFullPath As String = ""
        csvFileToImport = ""

        ' If any file is invalid, nothing is imported, not even the valid uploads.
        If RadUpload1.InvalidFiles.Count > 0 Then
            labelNoInvalidResults1.Visible = False
            repeaterInvalidResults1.Visible = True
            repeaterInvalidResults1.DataSource = RadUpload1.InvalidFiles
            repeaterInvalidResults1.DataBind()
        ElseIf RadUpload1.UploadedFiles.Count > 0 Then
            labelNoInvalidResults1.Visible = True
            repeaterResults.Visible = True
            repeaterResults.DataSource = RadUpload1.UploadedFiles
            repeaterResults.DataBind()

            Dim file As UploadedFile
            ' Each pass overwrites csvFileToImport, so only the last uploaded file's bare name
            ' reaches the import call.
            For Each file In RadUpload1.UploadedFiles
                csvFileToImportFullPath = Server.MapPath("~/Upload")
                csvFileToImport = file.GetName()

            Next

            Call Passwordstate.User.AddNewUserViaCSVForms(csvFileToImport)
        End If

    End Sub

    Protected Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click

        ' The relative URL resolves against the current folder.
        Response.Redirect("default.aspx")

    End Sub


End Class
