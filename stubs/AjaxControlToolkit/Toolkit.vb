' Stands in for the AjaxControlToolkit, which NuGet does not serve here. Only what the eLeave code
' and markup use: ToolkitScriptManager (a plain ScriptManager) and ModalPopupExtender.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class ToolkitScriptManager
    Inherits ScriptManager
End Class

' Shows its popup control (PopupControlID) as a fixed, centred panel over a background of
' BackgroundCssClass, or keeps it display:none. The panel is always rendered, so its inputs post
' back. Show() and Hide() set the state on the server; TargetControlID shows it and
' OkControlID/CancelControlID hide it in the browser. The state travels in a hidden field
' (as the toolkit's client state does), so a popup the user closed stays closed on the next postback.
Public Class ModalPopupExtender
    Inherits Control
    Implements IPostBackDataHandler

    Public Property TargetControlID As String = ""
    Public Property PopupControlID As String = ""
    Public Property BackgroundCssClass As String = ""
    Public Property OkControlID As String = ""
    Public Property CancelControlID As String = ""
    Public Property DropShadow As Boolean

    Private shown As Boolean

    Public Sub Show()
        shown = True
    End Sub

    Public Sub Hide()
        shown = False
    End Sub

    Protected Overrides Sub OnInit(e As EventArgs)
        MyBase.OnInit(e)
        Page.RegisterRequiresPostBack(Me)
    End Sub

    Public Function LoadPostData(postDataKey As String, postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        shown = postCollection(UniqueID) = "1"
        Return False
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub

    Private Function Find(id As String) As Control
        If String.IsNullOrEmpty(id) Then Return Nothing
        Dim c As Control = NamingContainer.FindControl(id)
        Return If(c, Page.FindControl(id))
    End Function

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        Dim popup As Control = Find(PopupControlID)
        Dim style As CssStyleCollection = Nothing
        If TypeOf popup Is WebControl Then style = DirectCast(popup, WebControl).Style
        If TypeOf popup Is HtmlControl Then style = DirectCast(popup, HtmlControl).Style
        If style Is Nothing Then Return
        style("display") = If(shown, "block", "none")
        style("position") = "fixed"
        style("z-index") = "10001"
        style("left") = "50%"
        style("top") = "50%"
        style("transform") = "translate(-50%,-50%)"
    End Sub

    Private Function ClientIdOf(id As String) As String
        Dim c As Control = Find(id)
        Return If(c Is Nothing, "", c.ClientID)
    End Function

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        Dim shownText As String = If(shown, "1", "")
        writer.Write("<input type=""hidden"" id=""" & ClientID & """ name=""" & UniqueID & """ value=""" & shownText & """ />")
        writer.Write("<div id=""" & ClientID & "_bg"" class=""" & HttpUtility.HtmlAttributeEncode(BackgroundCssClass) &
                     """ style=""display:" & If(shown, "block", "none") & ";position:fixed;left:0;top:0;width:100%;height:100%;z-index:10000""></div>")
        writer.Write("<script type=""text/javascript"">window.addEventListener('load',function(){" &
                     "var h=document.getElementById('" & ClientID & "'),b=document.getElementById('" & ClientID & "_bg'),p=document.getElementById('" & ClientIdOf(PopupControlID) & "');" &
                     "function s(v){h.value=v?'1':'';b.style.display=v?'block':'none';if(p)p.style.display=v?'block':'none';}" &
                     "function on(id,v){var c=id&&document.getElementById(id);if(c)c.addEventListener('click',function(e){s(v);e.preventDefault();});}" &
                     "on('" & ClientIdOf(TargetControlID) & "',true);on('" & ClientIdOf(OkControlID) & "',false);on('" & ClientIdOf(CancelControlID) & "',false);});</script>")
    End Sub
End Class
