' Stand-in for Telerik's commercial RadUpload: one file input. On postback it sorts the posted files
' by extension into UploadedFiles, which it saves into TargetFolder, and InvalidFiles.
Imports System.Collections.Generic
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI
    Public Enum ControlObjectsVisibility
        None
    End Enum

    Public Class RadUpload
        Inherits WebControl

        Public Property ControlObjectsVisibility As ControlObjectsVisibility
        Public Property OverwriteExistingFiles As Boolean
        Public Property Skin As String
        Public Property TargetFolder As String
        Public Property AllowedFileExtensions As String() = New String() {}
        Public ReadOnly Property UploadedFiles As New List(Of UploadedFile)
        Public ReadOnly Property InvalidFiles As New List(Of UploadedFile)

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Not Page.IsPostBack Then Return
            Dim files = Page.Request.Files
            For i As Integer = 0 To files.Count - 1
                If files.AllKeys(i) <> UniqueID OrElse files(i).FileName = "" Then Continue For
                Dim file As New UploadedFile(files(i))
                ' With AllowedFileExtensions left empty, every file lands in InvalidFiles here,
                ' whereas Telerik's RadUpload accepts any extension when none are set.
                If Array.Exists(AllowedFileExtensions, Function(ext) String.Equals(ext, file.GetExtension(), StringComparison.OrdinalIgnoreCase)) Then
                    Dim filePath As String = Path.Combine(Page.Server.MapPath(TargetFolder), file.FileName)
                    If OverwriteExistingFiles OrElse Not IO.File.Exists(filePath) Then file.SaveAs(filePath)
                    UploadedFiles.Add(file)
                Else
                    InvalidFiles.Add(file)
                End If
            Next
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.Form.Enctype = "multipart/form-data"
        End Sub

        ''' <summary>
        ''' Only one bare file input is drawn and ControlObjectsVisibility and Skin are ignored,
        ''' whereas Telerik's control draws the add, remove and clear buttons that setting asks for.
        ''' </summary>
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "file")
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
        End Sub
    End Class

    Public Class UploadedFile
        Private ReadOnly _postedFile As HttpPostedFile

        Public Sub New(postedFile As HttpPostedFile)
            _postedFile = postedFile
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return Path.GetFileName(_postedFile.FileName)
            End Get
        End Property

        Public ReadOnly Property ContentLength As Integer
            Get
                Return _postedFile.ContentLength
            End Get
        End Property

        Public ReadOnly Property ContentType As String
            Get
                Return _postedFile.ContentType
            End Get
        End Property

        Public Function GetName() As String
            Return FileName
        End Function

        Public Function GetNameWithoutExtension() As String
            Return Path.GetFileNameWithoutExtension(FileName)
        End Function

        Public Function GetExtension() As String
            Return Path.GetExtension(FileName)
        End Function

        Public Sub SaveAs(fileName As String)
            _postedFile.SaveAs(fileName)
        End Sub
    End Class

    Public Class UploadedFileEventArgs
        Inherits EventArgs

        Public Sub New(file As UploadedFile)
            UploadedFile = file
        End Sub

        Public ReadOnly Property UploadedFile As UploadedFile
    End Class
End Namespace
