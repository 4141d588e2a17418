' Assembles the whole control tree for a two-tab page where a user first reviews and then starts a
' conversion of a folder's permission model. FrameworkInitialize calls BuildControlTree, which
' builds the head and then the form; each Build function creates one control, stores it in the
' page field of the same name, sets its properties and appends literal markup and child controls
' in document order. In the browser, the StartCloning script asks for confirmation and then
' reveals the hidden status label and loading image. The Ajax manager's settings let the convert
' button's postback refresh those same controls. Two shared fields compute the file dependency
' list once and reuse it for every later instance.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope>
Partial Public Class passwords_shared_convertpermissionmodel2_aspx
    Inherits Global.passwords_shared_convertpermissionmodel2
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared by every instance of the page, so the dependency list is built only by the first
    ''' constructor that finds it False.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Holds the wrapped dependency list from GetWrappedFileDependencies, which FrameworkInitialize
    ''' re-registers on every request through AddWrappedFileDependencies.
    ''' </summary>
    Private Shared __fileDependencies As Object

    ''' <summary>
    ''' Sets the app-relative path before anything else, then fills the shared dependency cache on
    ''' the first construction only, covering both the markup file and its code file.
    ''' </summary>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/passwords/shared/convertpermissionmodel2.aspx"
        If Not __initialized Then
            Dim dependencies(1) As String
            dependencies(0) = "~/passwords/shared/convertpermissionmodel2.aspx"
            dependencies(1) = "~/passwords/shared/convertpermissionmodel2.aspx.vb"
            __fileDependencies = GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' ScriptTimeout is in seconds, so a long-running conversion request is given a very large
        ' time allowance.
        Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False turns off wiring of handlers by method name, so a method such as Page_Load
    ''' runs only if it is attached explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The "~" in Href is app-relative and is resolved against the application root when the link
    ''' renders.
    ''' </summary>
    Private Function BuildStyleSheetLink() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "~/App_Themes/stylesheet-8000.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    ''' <summary>
    ''' Adds an empty title element to the head, so the page has no title text unless code sets it
    ''' later.
    ''' </summary>
    Private Function BuildTitle() As HtmlTitle
        Return New HtmlTitle()
    End Function

    ''' <summary>
    ''' Stores the literal in litHead and places it in the head, giving server code a spot where it
    ''' can write extra head markup at run time.
    ''' </summary>
    Private Function BuildlitHead() As Literal
        Dim literalControl As New Literal()
        litHead = literalControl
        literalControl.ID = "litHead"
        Return literalControl
    End Function

    ''' <summary>
    ''' Holds the page's client functions. StartCloning returns false when the user cancels the
    ''' confirm dialog, which blocks the postback through the button's "return StartCloning();". On
    ''' confirm it shows the elements with ids 'loadingImage' and 'StatusLabel' and returns true.
    ''' SaveComplete shows a popup message and, after 3000 ms, sends the top window to the site
    ''' root.
    ''' </summary>
    Private Function BuildRadCodeBlock2() As RadCodeBlock
        Dim codeBlock As New RadCodeBlock()
        RadCodeBlock2 = codeBlock
        codeBlock.ID = "RadCodeBlock2"
        Dim parser As IParserAccessor = codeBlock
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<script type=""text/javascript"">" & vbCrLf &
            "    " & vbCrLf &
            "    function StartCloning() {" & vbCrLf &
            "        var alertMessage = ""Please confirm you wish to perform this action - permissions on nested Password Lists will not change, but you will be required to manage permissions at the Password List Level instead of at the Folder level? "";" & vbCrLf &
            "        var proceed = confirm(alertMessage);" & vbCrLf &
            "        if (!proceed) {" & vbCrLf &
            "            return false;" & vbCrLf &
            "        }" & vbCrLf &
            "        else {" & vbCrLf &
            "            document.getElementById('loadingImage').style.display = 'block';" & vbCrLf &
            "            document.getElementById('StatusLabel').style.display = 'block';" & vbCrLf &
            "            return true;" & vbCrLf &
            "        }       " & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    function SaveComplete() {" & vbCrLf &
            "        displayPopupMessage(""Conversion completed. Redirecting...."");" & vbCrLf &
            "        " & vbCrLf &
            "        setTimeout(function () {" & vbCrLf &
            "            top.document.location.href = '/';" & vbCrLf &
            "        }, 3000);" & vbCrLf &
            vbCrLf &
            "    }" & vbCrLf &
            "</script>" & vbCrLf &
            "    "))
        Return codeBlock
    End Function

    ''' <summary>
    ''' The head keeps a fixed order: stylesheet, jQuery and the shared script library, title,
    ''' litHead, then the code block. That way the included scripts load before the inline functions
    ''' that call into them, such as displayPopupMessage.
    ''' </summary>
    Private Function BuildHead1() As HtmlHead
        Dim head As New HtmlHead("head")
        Head1 = head
        head.ID = "Head1"
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(BuildStyleSheetLink())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf &
            "<script type=""text/javascript"" src=""/App_JScript/cs_library-8000.min.js""></script>" & vbCrLf &
            "    "))
        parser.AddParsedSubObject(BuildTitle())
        parser.AddParsedSubObject(BuildlitHead())
        parser.AddParsedSubObject(BuildRadCodeBlock2())
        Return head
    End Function

    ''' <summary>
    ''' AsyncPostBackTimeout is in seconds, so a partial postback may take up to one hour (3600 s)
    ''' before the client gives up.
    ''' </summary>
    Private Function BuildRadScriptManager1() As RadScriptManager
        Dim scriptManager As New RadScriptManager()
        RadScriptManager1 = scriptManager
        scriptManager.ID = "RadScriptManager1"
        scriptManager.AsyncPostBackTimeout = 3600
        Return scriptManager
    End Function

    ''' <summary>
    ''' Requests raised through RadAjaxManager1 itself refresh the control with ID RadGrid1,
    ''' rendered inline rather than as a block.
    ''' </summary>
    Private Function BuildGridAjaxSetting() As AjaxSetting
        Dim setting As New AjaxSetting()
        setting.AjaxControlID = "RadAjaxManager1"
        Dim updated As New AjaxUpdatedControl()
        updated.ControlID = "RadGrid1"
        updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
        setting.UpdatedControls.Add(updated)
        Return setting
    End Function

    ''' <summary>
    ''' Postbacks started by RadGrid1 update only RadGrid1 itself.
    ''' </summary>
    Private Function BuildGridSelfAjaxSetting() As AjaxSetting
        Dim setting As New AjaxSetting()
        setting.AjaxControlID = "RadGrid1"
        Dim updated As New AjaxUpdatedControl()
        updated.ControlID = "RadGrid1"
        setting.UpdatedControls.Add(updated)
        Return setting
    End Function

    ''' <summary>
    ''' A click on ConvertPermissionsButton becomes a partial postback that refreshes the button,
    ''' StatusLabel and loadingImage, so server code can change all three after the conversion
    ''' without a full page reload.
    ''' </summary>
    Private Function BuildConvertAjaxSetting() As AjaxSetting
        Dim setting As New AjaxSetting()
        setting.AjaxControlID = "ConvertPermissionsButton"
        Dim updatedButton As New AjaxUpdatedControl()
        updatedButton.ControlID = "ConvertPermissionsButton"
        setting.UpdatedControls.Add(updatedButton)
        Dim updatedLabel As New AjaxUpdatedControl()
        updatedLabel.ControlID = "StatusLabel"
        setting.UpdatedControls.Add(updatedLabel)
        Dim updatedImage As New AjaxUpdatedControl()
        updatedImage.ControlID = "loadingImage"
        setting.UpdatedControls.Add(updatedImage)
        Return setting
    End Function

    ''' <summary>
    ''' Stores the manager in RadAjaxManager1 and writes the one-hour timeout as an attribute. It
    ''' then registers the three Ajax settings, which map each initiating control ID to the controls
    ''' it refreshes.
    ''' </summary>
    Private Function BuildRadAjaxManager1() As RadAjaxManager
        Dim ajaxManager As New RadAjaxManager()
        RadAjaxManager1 = ajaxManager
        ajaxManager.ApplyStyleSheetSkin(Me)
        ajaxManager.ID = "RadAjaxManager1"
        CType(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
        ajaxManager.AjaxSettings.Add(BuildGridAjaxSetting())
        ajaxManager.AjaxSettings.Add(BuildGridSelfAjaxSetting())
        ajaxManager.AjaxSettings.Add(BuildConvertAjaxSetting())
        Return ajaxManager
    End Function

    Private Function BuildImage2() As Image
        Dim titleImage As New Image()
        Image2 = titleImage
        titleImage.ApplyStyleSheetSkin(Me)
        titleImage.ID = "Image2"
        titleImage.ImageUrl = "~/images/black-change-access-16.png"
        titleImage.ImageAlign = ImageAlign.Baseline
        Return titleImage
    End Function

    ''' <summary>
    ''' Wraps the introductory text explaining that the review step should come before the
    ''' conversion step.
    ''' </summary>
    Private Function BuildRadCodeBlock1() As RadCodeBlock
        Dim codeBlock As New RadCodeBlock()
        RadCodeBlock1 = codeBlock
        codeBlock.ID = "RadCodeBlock1"
        Dim parser As IParserAccessor = codeBlock
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            Converting the Permission Model for this Folder is 2-step process. Please review what changes will occur in Step 1, before proceeding to Step 2." & vbCrLf &
            "            <br /><br /><br />" & vbCrLf &
            "        "))
        Return codeBlock
    End Function

    ''' <summary>
    ''' This is the first tab, at index 0, so it shows the first page view in RadMultiPage1.
    ''' </summary>
    Private Function BuildReviewTab() As RadTab
        Dim tab As New RadTab()
        tab.ApplyStyleSheetSkin(Me)
        tab.Text = "Step 1 - Review Changes"
        Return tab
    End Function

    ''' <summary>
    ''' This is the second tab, at index 1, so it shows the second page view, Step3PageView.
    ''' </summary>
    Private Function BuildConvertTab() As RadTab
        Dim tab As New RadTab()
        tab.ApplyStyleSheetSkin(Me)
        tab.Text = "Step 2 - Convert Permission Model"
        Return tab
    End Function

    ''' <summary>
    ''' MultiPageID links the strip to RadMultiPage1, so choosing a tab shows the page view at the
    ''' same index. For example, clicking "Step 2" at index 1 shows Step3PageView. SelectedIndex 0
    ''' here and on the multipage keeps both on the review step at first load. The tabs must be
    ''' added in the same order as the page views.
    ''' </summary>
    Private Function BuildRadTabStrip1() As RadTabStrip
        Dim tabStrip As New RadTabStrip()
        RadTabStrip1 = tabStrip
        tabStrip.ApplyStyleSheetSkin(Me)
        tabStrip.ID = "RadTabStrip1"
        tabStrip.Orientation = TabStripOrientation.HorizontalTop
        tabStrip.Width = New Unit(977.0R, UnitType.Pixel)
        tabStrip.SelectedIndex = 0
        tabStrip.MultiPageID = "RadMultiPage1"
        tabStrip.Skin = "Metro"
        tabStrip.CausesValidation = False
        tabStrip.Tabs.Add(BuildReviewTab())
        tabStrip.Tabs.Add(BuildConvertTab())
        Return tabStrip
    End Function

    ''' <summary>
    ''' Static text only, listing what the conversion will and will not change; it has no server
    ''' controls.
    ''' </summary>
    Private Function BuildStep1PageView() As RadPageView
        Dim pageView As New RadPageView()
        Step1PageView = pageView
        pageView.ApplyStyleSheetSkin(Me)
        pageView.ID = "Step1PageView"
        Dim parser As IParserAccessor = pageView
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                " & vbCrLf &
            "                 <div style=""padding: 20px;"">" & vbCrLf &
            "                    Please consider the points below as to what will happen when you perform this conversion:" & vbCrLf &
            "                    <br />" & vbCrLf &
            "                     <ul style=""padding-left: 10px;"">" & vbCrLf &
            "                         <li>No permissions on nested Password Lists or Folders will change</li>" & vbCrLf &
            "                         <li>All Folders in this structure will now be configured to inherit permissions from any nested Password Lists beneath them</li>" & vbCrLf &
            "                     </ul>" & vbCrLf &
            "                    <br />" & vbCrLf &
            "                 </div>" & vbCrLf &
            "            "))
        Return pageView
    End Function

    ''' <summary>
    ''' OnClientClick runs StartCloning first, and its return value decides whether the postback
    ''' happens. CausesValidation False means no validators can block the click.
    ''' </summary>
    Private Function BuildConvertPermissionsButton() As LinkButton
        Dim button As New LinkButton()
        ConvertPermissionsButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "ConvertPermissionsButton"
        button.CssClass = "stLink2"
        button.CausesValidation = False
        button.OnClientClick = "return StartCloning();"
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl("Convert Permission Model"))
        Return button
    End Function

    ''' <summary>
    ''' Starts hidden through an inline display:none style. StartCloning reveals it by its id once
    ''' the user confirms, so the text is visible while the request runs.
    ''' </summary>
    Private Function BuildStatusLabel() As Label
        Dim label As New Label()
        StatusLabel = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "StatusLabel"
        label.Text = "Converting, please wait..."
        CType(label, IAttributeAccessor).SetAttribute("style", "margin-right: 7px; display: none;")
        Return label
    End Function

    ''' <summary>
    ''' Also hidden with display:none until StartCloning shows it. AbsMiddle centres the gif against
    ''' the label text in the next cell.
    ''' </summary>
    Private Function BuildloadingImage() As Image
        Dim loading As New Image()
        loadingImage = loading
        loading.ApplyStyleSheetSkin(Me)
        loading.ID = "loadingImage"
        loading.ImageUrl = "~/images/loading.gif"
        loading.CssClass = "loadingImage"
        loading.ImageAlign = ImageAlign.AbsMiddle
        CType(loading, IAttributeAccessor).SetAttribute("style", "display: none;")
        Return loading
    End Function

    ''' <summary>
    ''' Despite its ID, this is the second page view, which the "Step 2" tab shows. It lays out a
    ''' one-row table with the convert button, the status label and the loading image in three
    ''' cells.
    ''' </summary>
    Private Function BuildStep3PageView() As RadPageView
        Dim pageView As New RadPageView()
        Step3PageView = pageView
        pageView.ApplyStyleSheetSkin(Me)
        pageView.ID = "Step3PageView"
        Dim parser As IParserAccessor = pageView
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf &
            "             <div style=""padding: 20px;"">" & vbCrLf &
            "             If you are satisfied the changes which will occur on tab 'Step 1', please click the <strong>'Convert Permission Model'</strong> button below." & vbCrLf &
            "             <br /><br />" & vbCrLf &
            "             <table style=""border: 0px; padding: 0px;"">" & vbCrLf &
            "                 <tr>" & vbCrLf &
            "                     <td style=""vertical-align:top; width: 180px;"">"))
        parser.AddParsedSubObject(BuildConvertPermissionsButton())
        parser.AddParsedSubObject(New LiteralControl("&nbsp;</td>" & vbCrLf &
            "                     <td style=""vertical-align:top;"">"))
        parser.AddParsedSubObject(BuildStatusLabel())
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf &
            "                     <td style=""vertical-align:top;"">"))
        parser.AddParsedSubObject(BuildloadingImage())
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf &
            "                 </tr>" & vbCrLf &
            "             </table>             " & vbCrLf &
            "             " & vbCrLf &
            "                 <br /><br /><br />" & vbCrLf &
            "                 " & vbCrLf &
            "             </div>" & vbCrLf &
            vbCrLf &
            "            "))
        Return pageView
    End Function

    ''' <summary>
    ''' Holds the two page views in the same order as the tabs. The HTML comments between them are
    ''' plain literals and are not tied to any tab.
    ''' </summary>
    Private Function BuildRadMultiPage1() As RadMultiPage
        Dim multiPage As New RadMultiPage()
        RadMultiPage1 = multiPage
        multiPage.ApplyStyleSheetSkin(Me)
        multiPage.ID = "RadMultiPage1"
        multiPage.SelectedIndex = 0
        multiPage.Width = New Unit(975.0R, UnitType.Pixel)
        multiPage.CssClass = "multiPage"
        Dim parser As IParserAccessor = multiPage
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <!-- Beginning of Step 1 Tab -->" & vbCrLf & vbCrLf & "            "))
        parser.AddParsedSubObject(BuildStep1PageView())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf &
            "            <!-- End of Step 1 Tab -->" & vbCrLf &
            vbCrLf &
            "            <!-- Beginning of Step 2 Tab -->" & vbCrLf &
            vbCrLf &
            "            "))
        parser.AddParsedSubObject(BuildStep3PageView())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "            <!-- End of Step 2 Tab -->" & vbCrLf & vbCrLf & "            "))
        Return multiPage
    End Function

    ''' <summary>
    ''' Plain postback link with no client script; CausesValidation False means validators never
    ''' block it.
    ''' </summary>
    Private Function BuildCancelButton() As LinkButton
        Dim button As New LinkButton()
        CancelButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "CancelButton"
        button.CssClass = "stLink2"
        button.CausesValidation = False
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl("Cancel"))
        Return button
    End Function

    ''' <summary>
    ''' Adds the script manager first, ahead of the Ajax manager, which depends on it for partial
    ''' postbacks. It then adds the title, intro text, tab strip, multipage and a right-aligned
    ''' cancel cell, all wrapped in the page container divs.
    ''' </summary>
    Private Function Buildform1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        parser.AddParsedSubObject(BuildRadScriptManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "     "))
        parser.AddParsedSubObject(BuildRadAjaxManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    " & vbCrLf &
            "    <div id=""outerPageContainer"" class=""outerPageContainer"" style=""overflow: auto;"">" & vbCrLf &
            "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf &
            "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf &
            "         <div class=""title"">"))
        parser.AddParsedSubObject(BuildImage2())
        parser.AddParsedSubObject(New LiteralControl("&nbsp;Convert Folder Permission Model</div> " & vbCrLf &
            "    <div class=""line"" style=""width: 300px;""></div>  " & vbCrLf &
            "        <br />" & vbCrLf &
            "        "))
        parser.AddParsedSubObject(BuildRadCodeBlock1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "        "))
        parser.AddParsedSubObject(BuildRadTabStrip1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "        "))
        parser.AddParsedSubObject(BuildRadMultiPage1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf &
            "             <table cellpadding=""0"" cellspacing=""0"" border=""0"" style=""padding-top: 10px;"">" & vbCrLf &
            "                <tr>" & vbCrLf &
            "                    <td style=""width: 917px;"">&nbsp;</td>" & vbCrLf &
            "                    <td style=""width: 50px;"">" & vbCrLf &
            "                        "))
        parser.AddParsedSubObject(BuildCancelButton())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </td>" & vbCrLf &
            "                </tr>" & vbCrLf &
            "            </table>" & vbCrLf &
            "        </div>" & vbCrLf &
            "</div>" & vbCrLf &
            "        </div>" & vbCrLf &
            vbCrLf &
            "        <!-- popupmessage is used to display a message from the bottom of the screen informing the user of certain progress to their actions -->" & vbCrLf &
            vbTab & vbTab & vbCrLf &
            "    "))
        Return form
    End Function

    ''' <summary>
    ''' Turns on view state encryption and calls InitializeCulture before any child control is
    ''' created. It then appends the doctype, html start, head, body with the form, and closing tags
    ''' in the order they render.
    ''' </summary>
    Private Sub BuildControlTree(ByVal page As passwords_shared_convertpermissionmodel2_aspx)
        page.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
        InitializeCulture()
        Dim parser As IParserAccessor = page
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        parser.AddParsedSubObject(BuildHead1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        parser.AddParsedSubObject(Buildform1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf & vbCrLf))
    End Sub

    ''' <summary>
    ''' The base call must come first. The control tree is built next, and the cached dependencies
    ''' are registered on every request. ValidateInput then enables request validation, which runs
    ''' when form, query string or cookie values are read.
    ''' </summary>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
        AddWrappedFileDependencies(__fileDependencies)
        Request.ValidateInput()
    End Sub

    ''' <summary>
    ''' Returns a fixed constant that identifies this page type.
    ''' </summary>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -222212548
    End Function

    ''' <summary>
    ''' Passes the request straight to the base page's processing.
    ''' </summary>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
