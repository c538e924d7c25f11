' Builds the user-account CSV import page entirely in code. FrameworkInitialize calls
' BuildControlTree, which adds a doctype literal, the head, the body opener, the form and a
' closing literal to the page in that order. Each Build function creates one control, stores named
' ones in inherited fields and returns it for its parent to attach. The form carries a format
' guide, a client-side template download button, an upload control limited to .csv files, Submit
' and Cancel link buttons, and two initially hidden repeaters whose item text is filled in
' DataBinding handlers. Shared fields hold the file dependency list, built once by the first
' instance.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
    ''' <summary>
    ''' Assigns the control fields of the inherited admin_users_importlocalaccounts class and
    ''' handles only the repeaters' DataBinding events. It attaches no click or upload handlers.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope>
    Public Class admin_users_importlocalaccounts_aspx
        Inherits Global.admin_users_importlocalaccounts

        ''' <summary>
        ''' Set after the first instance builds s_fileDependencies, so later instances reuse the
        ''' shared list instead of rebuilding it.
        ''' </summary>
        Private Shared s_initialized As Boolean
        ''' <summary>
        ''' Dependency object returned by GetWrappedFileDependencies, shared by all instances and
        ''' handed to AddWrappedFileDependencies on every request.
        ''' </summary>
        Private Shared s_fileDependencies As Object

        <DebuggerNonUserCode>
        Public Sub New()
            MyBase.New()
            ' Virtual path the framework uses to resolve ~ URLs and relative paths for this page.
            Me.AppRelativeVirtualPath = "~/admin/users/importlocalaccounts.aspx"
            ' Only the first construction computes the dependency list; later instances skip
            ' straight to the timeout setting.
            If Not s_initialized Then
                ' Dim dependencies(1) declares an upper bound of 1, so the array holds exactly two
                ' entries: the markup file and its code file.
                Dim dependencies(1) As String
                dependencies(0) = "~/admin/users/importlocalaccounts.aspx"
                dependencies(1) = "~/admin/users/importlocalaccounts.aspx.vb"
                s_fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                s_initialized = True
            End If
            ' ScriptTimeout is in seconds; this very large value keeps long-running requests from
            ' being cut off by the execution time limit. It is set on every construction, so it
            ' applies to each request.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops the framework from binding handlers by method name, such as
        ''' Page_Load, so page events must be attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode>
        Private Function BuildDoctypeLiteral() As LiteralControl
            ' First child of the page, so everything else renders after this doctype and the
            ' opening html tag.
            Return New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
        End Function

        <DebuggerNonUserCode>
        Private Function BuildStylesheetLink() As HtmlLink
            Dim link As New HtmlLink()
            ' The ~ prefix is resolved against the application root when the head renders.
            link.Href = "~/App_Themes/stylesheet-8000.css"
            ' HtmlLink has no typed properties for rel and type, so they are written as raw
            ' attributes through IAttributeAccessor.
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode>
        Private Function BuildScriptIncludesLiteral() As LiteralControl
            ' These script paths are root-absolute rather than ~-relative, so they resolve from
            ' the site root whatever the application's virtual directory is.
            Return New LiteralControl(vbCrLf &
                "<script type=""text/javascript"" src=""/App_JScript/jquery-1.12.4.min.js""></script>" & vbCrLf &
                "<script type=""text/javascript"" src=""/App_JScript/cs_library-8537.min.js""></script>" & vbCrLf &
                "    ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildTitle() As HtmlTitle
            ' Added empty so the head always renders a title element, which page code can fill
            ' through the page title.
            Return New HtmlTitle()
        End Function

        <DebuggerNonUserCode>
        Private Function BuildLitHead() As Literal
            Dim headLiteral As New Literal()
            ' Stored in the inherited litHead field so page code can set its text at run time.
            Me.litHead = headLiteral
            headLiteral.ID = "litHead"
            Return headLiteral
        End Function

        <DebuggerNonUserCode>
        Private Function BuildTemplateScriptLiteral() As LiteralControl
            ' openTemplate is the client handler named by GenerateButton.OnClientClicking. It
            ' sends the browser to the template CSV, a path relative to the current page URL, and
            ' cancels the button's own click processing.
            Return New LiteralControl(vbCrLf &
                "    <script type=""text/javascript"" language=""javascript"">" & vbCrLf &
                "        function openTemplate(sender, args) {" & vbCrLf &
                vbCrLf &
                "            document.location.href = 'useraccountlocalloginstemplate.csv';" & vbCrLf &
                "            args.set_cancel(true);" & vbCrLf &
                "        }" & vbCrLf &
                vbCrLf &
                "</script>" & vbCrLf)
        End Function

        <DebuggerNonUserCode>
        Private Function BuildHead1() As HtmlHead
            ' The string argument is the tag name the head element renders with.
            Dim head As New HtmlHead("head")
            Me.Head1 = head
            head.ID = "Head1"
            ' Children render in the order added: stylesheet, script includes, title, litHead,
            ' then the openTemplate script.
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildStylesheetLink())
            parser.AddParsedSubObject(BuildScriptIncludesLiteral())
            parser.AddParsedSubObject(BuildTitle())
            parser.AddParsedSubObject(BuildLitHead())
            parser.AddParsedSubObject(BuildTemplateScriptLiteral())
            Return head
        End Function

        <DebuggerNonUserCode>
        Private Function BuildBodyOpenLiteral() As LiteralControl
            ' Opens the body; BuildDocumentCloseLiteral supplies the matching close, and
            ' BuildControlTree adds it after the form.
            Return New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildFormOpenLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "    ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildRadScriptManager1() As RadScriptManager
            ' Telerik controls such as RadButton and RadUpload need a script manager in the form,
            ' which is why BuildForm1 adds this one before them.
            Dim scriptManager As New RadScriptManager()
            Me.RadScriptManager1 = scriptManager
            scriptManager.ID = "RadScriptManager1"
            ' Timeout for partial-page postbacks in seconds; 3600 is one hour, matching the long
            ' server timeout set in the constructor.
            scriptManager.AsyncPostBackTimeout = 3600
            Return scriptManager
        End Function

        <DebuggerNonUserCode>
        Private Function BuildContainersLiteral() As LiteralControl
            ' Opens three nested container divs and a title div. BuildIntroLiteral closes the
            ' title div and BuildFormCloseLiteral closes the containers, so edits here must stay
            ' balanced with both.
            Return New LiteralControl(vbCrLf &
                "    <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf &
                "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf &
                "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf &
                "         <div class=""title"">")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildImage2() As Image
            Dim titleImage As New Image()
            Me.Image2 = titleImage
            ' The skin is applied before the explicit properties, so the values set below override
            ' anything the theme supplies.
            titleImage.ApplyStyleSheetSkin(Me)
            titleImage.ID = "Image2"
            titleImage.ImageUrl = "~/images/black-user-accounts-16.png"
            titleImage.ImageAlign = ImageAlign.Baseline
            Return titleImage
        End Function

        <DebuggerNonUserCode>
        Private Function BuildIntroLiteral() As LiteralControl
            ' Closes the title div from BuildContainersLiteral and opens the outer table and its
            ' first cell, which BuildFormatTableLiteral closes.
            Return New LiteralControl("&nbsp;Import User Accounts from a CSV file</div> " & vbCrLf &
                "    <div class=""line"" style=""width: 340px;""></div>  " & vbCrLf &
                "        <br />" & vbCrLf &
                "        <table width=""100%"" border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf &
                "      <tr>" & vbCrLf &
                "        <td>To import multiple users via the use of a 'csv' file, please use the table below as a guide to the expected data format." & vbCrLf &
                "            <br /><br />" & vbCrLf &
                "            ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildInfoImage() As Image
            ' Has no ID and is not stored in a field, so page code cannot reach it; it only
            ' decorates the note text that follows.
            Dim infoImage As New Image()
            infoImage.ApplyStyleSheetSkin(Me)
            infoImage.ImageUrl = "~/images/red-info-16.png"
            infoImage.ImageAlign = ImageAlign.TextTop
            Return infoImage
        End Function

        <DebuggerNonUserCode>
        Private Function BuildFormatTableLiteral() As LiteralControl
            ' Static table describing the CSV columns with their maximum sizes, required flags and
            ' uniqueness; nothing in this class reads it, so changes to the accepted columns must
            ' be mirrored here by hand. The string ends mid-cell so the Generate button renders
            ' inline after the sentence.
            Return New LiteralControl("&nbsp;Note: Local Login Accounts are generally not used when using the Active Directory Integrated version of Passwordstate, as it requires the authentication for the Passwordstate web site in IIS to be set to 'Anonymous'. By doing this certain authentication options will not be available to you - please refer to the Security Administrator's Manual for more information." & vbCrLf &
                "            <br /><br />" & vbCrLf &
                "        </td>" & vbCrLf &
                "      </tr>" & vbCrLf &
                "       <tr>" & vbCrLf &
                "        <td><div style=""font-weight: bold; color: #494949"">CSV File Format</div></td>" & vbCrLf &
                "      </tr>" & vbCrLf &
                "       <tr>" & vbCrLf &
                "        <td>" & vbCrLf &
                "        <table style=""background-color: #b5b5b5;"" cellspacing=""1px"">" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #686e70; color: #ffffff;"">Field</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #686e70; text-align: center; color: #ffffff;"">Size (max)</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #686e70; text-align: center; color: #ffffff;"">Required</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #686e70; text-align: center; color: #ffffff;"">Unique</td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #f5f6f7; color: #494949"">UserID</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">100</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">Yes</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">Yes</td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #f5f6f7; color: #494949"">FirstName</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">50</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">Yes</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">No</td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #f5f6f7; color: #494949"">Surname</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">50</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">Yes</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">No</td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #f5f6f7; color: #494949"">EmailAddress</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">100</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">No</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">Yes</td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #f5f6f7; color: #494949"">Password</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">NA</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">Yes</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">No</td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #f5f6f7; color: #494949"">SiteID</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">NA</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">Yes</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949"">No</td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "            <tr>" & vbCrLf &
                "              <td style=""width: 150px; background-color: #f5f6f7; color: #494949"">&nbsp;</td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949""></td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949""></td>" & vbCrLf &
                "              <td style=""width: 80px; background-color: #f5f6f7; text-align: center; color: #494949""></td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "        </table>" & vbCrLf &
                "        </td>" & vbCrLf &
                "      </tr>" & vbCrLf &
                "      <tr>" & vbCrLf &
                "        <td>&nbsp;</td>" & vbCrLf &
                "      </tr>" & vbCrLf &
                "      <tr>" & vbCrLf &
                "        <td>&nbsp;</td>" & vbCrLf &
                "      </tr>" & vbCrLf &
                "      <tr>" & vbCrLf &
                "        <td>" & vbCrLf &
                "         Please click on the following button to generate a CSV template file (please note a maximum file size of 100MB is allowed) - ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildGenerateButton() As RadButton
            Dim button As New RadButton()
            Me.GenerateButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "GenerateButton"
            ' Theme skin for the Telerik control, applied on top of any page stylesheet skin set
            ' just above.
            button.Skin = "Metro"
            button.Text = "Generate CSV Template"
            ' With AutoPostBack off and openTemplate cancelling the click, pressing the button
            ' does not post back; the download happens entirely in the browser.
            button.AutoPostBack = False
            button.CausesValidation = False
            ' Must match the JavaScript function name emitted by BuildTemplateScriptLiteral;
            ' renaming one requires renaming the other.
            button.OnClientClicking = "openTemplate"
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildBreaksLiteral() As LiteralControl
            Return New LiteralControl("<br /><br />" & vbCrLf & "        ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildRadUpload1() As RadUpload
            Dim upload As New RadUpload()
            Me.RadUpload1 = upload
            upload.ApplyStyleSheetSkin(Me)
            upload.ID = "RadUpload1"
            ' None hides the add, remove and select extras, leaving a single file input.
            upload.ControlObjectsVisibility = ControlObjectsVisibility.None
            ' An upload with the same name replaces the earlier file in the target folder instead
            ' of failing.
            upload.OverwriteExistingFiles = True
            upload.Skin = "Metro"
            ' Resolved from the application root; files that pass the extension check are saved
            ' here.
            upload.TargetFolder = "~/upload"
            ' One-element array, so .csv is the only accepted extension and files with any other
            ' extension are rejected by the upload control.
            Dim extensions(0) As String
            extensions(0) = ".csv"
            upload.AllowedFileExtensions = extensions
            Return upload
        End Function

        <DebuggerNonUserCode>
        Private Function BuildIndentLiteral() As LiteralControl
            ' BuildForm1 calls this twice because a control can have only one parent; each call
            ' returns a new instance.
            Return New LiteralControl(vbCrLf & "            ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildSubmitButton() As LinkButton
            Dim button As New LinkButton()
            Me.SubmitButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "SubmitButton"
            button.CssClass = "stLink2"
            ' Both link buttons skip validation, so a click posts back even when validators on the
            ' page would fail.
            button.CausesValidation = False
            Dim parser As IParserAccessor = button
            ' The literal child becomes the link's visible text.
            parser.AddParsedSubObject(New LiteralControl("Submit"))
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildCancelButton() As LinkButton
            Dim button As New LinkButton()
            Me.CancelButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "CancelButton"
            button.CssClass = "stLink2"
            button.CausesValidation = False
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Cancel"))
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function BuildResultsRowLiteral() As LiteralControl
            ' Closes the upload cell and row, then opens the results cell where the repeaters and
            ' label render.
            Return New LiteralControl(vbCrLf & "          </td>" & vbCrLf & "      </tr>" & vbCrLf & "      <tr>" & vbCrLf & "        <td>" & vbCrLf & "          ")
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildResultsHeader(container As Control)
            Dim headerLiteral As New LiteralControl(vbCrLf & "                <div class=""title"">Uploaded files in the target folder:</div>" & vbCrLf & "            ")
            ' Ties the template literal to this page so that relative references inside it resolve
            ' against the page.
            headerLiteral.TemplateControl = Me
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(headerLiteral)
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildResultsItem(container As Control)
            ' Three static strings interleave with two bound strings as static0, bound0, static1,
            ' bound1, static2. For a file a.csv of 1200 bytes, the item renders a.csv, a new line,
            ' then 1200 bytes followed by a br tag.
            Dim itemLiteral As New DataBoundLiteralControl(3, 2)
            itemLiteral.TemplateControl = Me
            itemLiteral.SetStaticString(0, vbCrLf & "                ")
            itemLiteral.SetStaticString(1, vbCrLf & "                ")
            itemLiteral.SetStaticString(2, " " & vbCrLf & "                <br />" & vbCrLf & "            ")
            ' The bound slots are empty until the item is data-bound; DataBindResultsItem fills
            ' them then.
            AddHandler itemLiteral.DataBinding, AddressOf DataBindResultsItem
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(itemLiteral)
        End Sub

        ''' <summary>
        ''' Runs once per repeater item during DataBind. BindingContainer is the RepeaterItem for
        ''' the bound record, and its DataItem must expose FileName and ContentLength, or Eval
        ''' throws.
        ''' </summary>
        Public Sub DataBindResultsItem(sender As Object, e As EventArgs)
            Dim itemLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(itemLiteral.BindingContainer, RepeaterItem)
            ' The file name is HTML-encoded, so characters such as < in it render as text; the
            ' numeric length is written without encoding.
            itemLiteral.SetDataBoundString(0, HttpUtility.HtmlEncode(DataBinder.Eval(item.DataItem, "FileName")))
            itemLiteral.SetDataBoundString(1, DataBinder.Eval(item.DataItem, "ContentLength").ToString() & " bytes")
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildRepeaterResults() As Repeater
            Dim resultsRepeater As New Repeater()
            Me.repeaterResults = resultsRepeater
            ' Templates are instantiated per item only when the repeater is data-bound, so none of
            ' their controls exist until page code binds a data source.
            resultsRepeater.HeaderTemplate = New CompiledTemplateBuilder(AddressOf BuildResultsHeader)
            resultsRepeater.ItemTemplate = New CompiledTemplateBuilder(AddressOf BuildResultsItem)
            resultsRepeater.ID = "repeaterResults"
            ' Starts hidden, and nothing in this class makes it visible, so page code must set
            ' Visible for the list to render.
            resultsRepeater.Visible = False
            Return resultsRepeater
        End Function

        <DebuggerNonUserCode>
        Private Function BuildAfterResultsLiteral() As LiteralControl
            Return New LiteralControl("   " & vbCrLf & "         ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildLabelNoInvalidResults1() As Label
            Dim noInvalidLabel As New Label()
            Me.labelNoInvalidResults1 = noInvalidLabel
            noInvalidLabel.ApplyStyleSheetSkin(Me)
            noInvalidLabel.ID = "labelNoInvalidResults1"
            ' Hidden at first, like the repeaters; page code decides when to show it.
            noInvalidLabel.Visible = False
            ' Inline style attribute keeps the text green regardless of the Label's own style
            ' properties.
            CType(noInvalidLabel, IAttributeAccessor).SetAttribute("style", "color:green;")
            Dim parser As IParserAccessor = noInvalidLabel
            parser.AddParsedSubObject(New LiteralControl("No invalid files"))
            Return noInvalidLabel
        End Function

        <DebuggerNonUserCode>
        Private Function BuildAfterLabelLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "        ")
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildInvalidResultsHeader(container As Control)
            Dim headerLiteral As New LiteralControl(vbCrLf & "                                    Invalid files:<br>" & vbCrLf & "                                ")
            headerLiteral.TemplateControl = Me
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(headerLiteral)
        End Sub

        <DebuggerNonUserCode>
        Private Sub BuildInvalidResultsItem(container As Control)
            ' Four static strings around three bound ones: the file name, size and MIME type, in
            ' that order.
            Dim itemLiteral As New DataBoundLiteralControl(4, 3)
            itemLiteral.TemplateControl = Me
            itemLiteral.SetStaticString(0, vbCrLf & "                                    File:" & vbCrLf & "                                    ")
            itemLiteral.SetStaticString(1, vbCrLf & "                                    <br />" & vbCrLf & "                                    File Size:" & vbCrLf & "                                    ")
            itemLiteral.SetStaticString(2, vbCrLf & "                                    <br />" & vbCrLf & "                                    Mime-type:" & vbCrLf & "                                    ")
            itemLiteral.SetStaticString(3, vbCrLf & "                                    <br /><br />" & vbCrLf & "                                ")
            AddHandler itemLiteral.DataBinding, AddressOf DataBindInvalidResultsItem
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(itemLiteral)
        End Sub

        ''' <summary>
        ''' Same pattern as DataBindResultsItem, with ContentType added. ToString is called on
        ''' ContentLength and ContentType directly, so every bound item must supply non-null values
        ''' for both.
        ''' </summary>
        Public Sub DataBindInvalidResultsItem(sender As Object, e As EventArgs)
            Dim itemLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(itemLiteral.BindingContainer, RepeaterItem)
            itemLiteral.SetDataBoundString(0, HttpUtility.HtmlEncode(DataBinder.Eval(item.DataItem, "FileName")))
            itemLiteral.SetDataBoundString(1, DataBinder.Eval(item.DataItem, "ContentLength").ToString() & " bytes")
            itemLiteral.SetDataBoundString(2, HttpUtility.HtmlEncode(DataBinder.Eval(item.DataItem, "ContentType").ToString()))
        End Sub

        <DebuggerNonUserCode>
        Private Function BuildRepeaterInvalidResults1() As Repeater
            Dim invalidRepeater As New Repeater()
            Me.repeaterInvalidResults1 = invalidRepeater
            invalidRepeater.HeaderTemplate = New CompiledTemplateBuilder(AddressOf BuildInvalidResultsHeader)
            invalidRepeater.ItemTemplate = New CompiledTemplateBuilder(AddressOf BuildInvalidResultsItem)
            invalidRepeater.ID = "repeaterInvalidResults1"
            ' Hidden at first; page code must make it visible before its rejected-file list
            ' renders.
            invalidRepeater.Visible = False
            Return invalidRepeater
        End Function

        <DebuggerNonUserCode>
        Private Function BuildFormCloseLiteral() As LiteralControl
            ' Closes the cell, row and table opened in BuildIntroLiteral, then the three container
            ' divs opened in BuildContainersLiteral.
            Return New LiteralControl(vbCrLf &
                "                             " & vbCrLf &
                "        </td>" & vbCrLf &
                "      </tr>" & vbCrLf &
                "    </table>" & vbCrLf &
                "        </div>" & vbCrLf &
                "        </div>" & vbCrLf &
                "        </div>" & vbCrLf &
                "    ")
        End Function

        <DebuggerNonUserCode>
        Private Function BuildForm1() As HtmlForm
            ' Every interactive control lives inside this form, and the order of
            ' AddParsedSubObject calls below is the render order.
            Dim form As New HtmlForm()
            Me.form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(BuildFormOpenLiteral())
            ' The script manager goes in before any Telerik control that depends on it.
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(BuildContainersLiteral())
            parser.AddParsedSubObject(BuildImage2())
            parser.AddParsedSubObject(BuildIntroLiteral())
            parser.AddParsedSubObject(BuildInfoImage())
            parser.AddParsedSubObject(BuildFormatTableLiteral())
            parser.AddParsedSubObject(BuildGenerateButton())
            parser.AddParsedSubObject(BuildBreaksLiteral())
            parser.AddParsedSubObject(BuildRadUpload1())
            parser.AddParsedSubObject(BuildIndentLiteral())
            parser.AddParsedSubObject(BuildSubmitButton())
            parser.AddParsedSubObject(BuildIndentLiteral())
            parser.AddParsedSubObject(BuildCancelButton())
            parser.AddParsedSubObject(BuildResultsRowLiteral())
            parser.AddParsedSubObject(BuildRepeaterResults())
            parser.AddParsedSubObject(BuildAfterResultsLiteral())
            parser.AddParsedSubObject(BuildLabelNoInvalidResults1())
            parser.AddParsedSubObject(BuildAfterLabelLiteral())
            parser.AddParsedSubObject(BuildRepeaterInvalidResults1())
            parser.AddParsedSubObject(BuildFormCloseLiteral())
            Return form
        End Function

        <DebuggerNonUserCode>
        Private Function BuildDocumentCloseLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
        End Function

        <DebuggerNonUserCode>
        Private Sub BuildControlTree(page As admin_users_importlocalaccounts_aspx)
            ' Encrypts view state on every request, whatever the individual controls request.
            page.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            ' Culture is set before any child control is created, so the controls built below see
            ' the request's culture.
            InitializeCulture()
            Dim parser As IParserAccessor = page
            parser.AddParsedSubObject(BuildDoctypeLiteral())
            parser.AddParsedSubObject(BuildHead1())
            parser.AddParsedSubObject(BuildBodyOpenLiteral())
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(BuildDocumentCloseLiteral())
        End Sub

        <DebuggerNonUserCode>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            ' Ties the markup file and code file to this response, so cached output depends on
            ' them.
            AddWrappedFileDependencies(s_fileDependencies)
            ' Turns on request validation, so later reads of form, query string and cookie values
            ' are checked for markup-like input.
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 881494019
        End Function

        <DebuggerNonUserCode>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
