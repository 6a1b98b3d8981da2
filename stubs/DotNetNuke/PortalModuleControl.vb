' Stand-in for the portal's module base control: the user control that a module inherits, with
' its id, its settings, the portal settings and its actions, as the host page hands them on.
Imports System.Web
Imports System.Web.UI

Public Enum SecurityAccessLevel
    Edit
End Enum

Public Class ModuleAction

    Public Property Title As String
    Public Property Url As String
    Public Property Visible As Boolean

End Class

Public Class ModuleActionCollection
    Inherits List(Of ModuleAction)

    ' Only the title, link and visibility are kept: the stand-in portal has no sign-in and shows
    ' each visible action as a plain link.
    Public Overloads Function Add(ByVal ID As Integer, ByVal Title As String, ByVal CmdName As String, ByVal CmdArg As String, ByVal Icon As String, ByVal Url As String, ByVal UseActionEvent As Boolean, ByVal Secure As SecurityAccessLevel, ByVal Visible As Boolean, ByVal NewWindow As Boolean) As ModuleAction
        Dim objAction As New ModuleAction With {.Title = Title, .Url = Url, .Visible = Visible}
        MyBase.Add(objAction)
        Return objAction
    End Function

End Class

Public Class PortalModuleControl
    Inherits UserControl

    Public Property ModuleId As Integer
    Public ReadOnly Property Actions As New ModuleActionCollection

    Public ReadOnly Property Settings() As Hashtable
        Get
            Return PortalSettings.GetModuleSettings(ModuleId)
        End Get
    End Property

    Public ReadOnly Property PortalSettings() As PortalSettings
        Get
            Return CType(HttpContext.Current.Items("PortalSettings"), PortalSettings)
        End Get
    End Property

    Public Function GetNextActionID() As Integer
        Return Actions.Count + 1
    End Function

    ''' <summary>
    ''' A link to this page that opens the module's control under ControlKey.
    ''' </summary>
    Public Function EditURL(ByVal KeyName As String, ByVal KeyValue As String, ByVal ControlKey As String) As String
        Dim strURL As String = Request.Path & "?mid=" & ModuleId & "&ctl=" & HttpUtility.UrlEncode(ControlKey)
        If KeyName <> "" Then strURL &= "&" & HttpUtility.UrlEncode(KeyName) & "=" & HttpUtility.UrlEncode(KeyValue)
        Return strURL
    End Function

End Class
