' Stand-in for the portal's page: it does for one module what the portal does for each module on
' a page, and shows the module's visible actions as links.
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class DefaultPage
    Inherits Page

    Protected ActionsPane As PlaceHolder
    Protected ModulePane As PlaceHolder

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Context.Items("PortalSettings") = New PortalSettings

        ' The control key "Settings" opens the module's settings screen, none its view.
        Dim objModule As PortalModuleControl
        If Request.QueryString("ctl") = "Settings" Then
            objModule = CType(LoadControl("~/DesktopModules/SimpleFeedback/Options.ascx"), PortalModuleControl)
        Else
            objModule = CType(LoadControl("~/DesktopModules/SimpleFeedback/SimpleFeedback.ascx"), PortalModuleControl)
        End If
        objModule.ID = "ModuleControl"
        objModule.ModuleId = CInt(If(Request.QueryString("mid"), ConfigurationManager.AppSettings("ModuleId")))

        ' Added here, so that the module gets its posted values before its Load; its Init, which
        ' registers its actions, runs as it is added.
        ModulePane.Controls.Add(objModule)
        For Each objAction As ModuleAction In objModule.Actions
            If objAction.Visible Then
                ActionsPane.Controls.Add(New HyperLink With {.Text = objAction.Title, .NavigateUrl = objAction.Url})
            End If
        Next
    End Sub

End Class
