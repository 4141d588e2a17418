' Stand-in for the commercial Telerik.Web.UI controls: only the members the page uses, rendered as plain HTML.

''' <summary>A container that renders its children as they are.</summary>
Public Class RadCodeBlock
    Inherits Control
End Class

Public Class RadScriptManager
    Inherits ScriptManager
End Class

''' <summary>Keeps its settings and attributes and renders nothing; postbacks stay full-page.</summary>
Public Class RadAjaxManager
    Inherits WebControl

    Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
    End Sub
End Class

Public Class AjaxSetting
    Public Property AjaxControlID As String
    Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
End Class

Public Class AjaxUpdatedControl
    Public Property ControlID As String
    Public Property UpdatePanelRenderMode As UpdatePanelRenderMode
End Class

Public Enum TabStripOrientation
    HorizontalTop
End Enum

Public Class RadTab
    Inherits Control

    Public Property Text As String
End Class

''' <summary>Renders its tabs; a click shows the page view at the same index of the multi-page named by MultiPageID, in the browser.</summary>
Public Class RadTabStrip
    Inherits WebControl

    Public Property Orientation As TabStripOrientation
    Public Property SelectedIndex As Integer
    Public Property MultiPageID As String
    Public Property Skin As String
    Public Property CausesValidation As Boolean
    Public ReadOnly Property Tabs As New List(Of RadTab)

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        Dim multiPageClientID As String = NamingContainer.FindControl(MultiPageID).ClientID
        For index As Integer = 0 To Tabs.Count - 1
            writer.AddAttribute(HtmlTextWriterAttribute.Href, "#")
            If index = SelectedIndex Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "rtsSelected")
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, String.Format(
                "var t = this.parentNode.children, v = document.getElementById('{0}').children; " &
                "for (var i = 0; i < t.length; i++) {{ t[i].className = i == {1} ? 'rtsSelected' : ''; v[i].style.display = i == {1} ? '' : 'none'; }} return false;",
                multiPageClientID, index))
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            writer.WriteEncodedText(Tabs(index).Text)
            writer.RenderEndTag()
        Next
    End Sub
End Class

''' <summary>Renders its page views, only the one at SelectedIndex visible at first.</summary>
Public Class RadMultiPage
    Inherits WebControl

    Public Property SelectedIndex As Integer

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        Dim pageViews As List(Of RadPageView) = Controls.OfType(Of RadPageView)().ToList()
        For index As Integer = 0 To pageViews.Count - 1
            If index <> SelectedIndex Then pageViews(index).Style("display") = "none"
        Next
        MyBase.RenderContents(writer)
    End Sub
End Class

Public Class RadPageView
    Inherits WebControl

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub
End Class
