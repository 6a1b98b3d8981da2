' Stand-in for the portal's shared functions, which modules call unqualified through
' Imports DotNetNuke. Mail goes to the pickup folder named by the appSettings key
' "MailPickupDirectory" (relative to the site) in place of a mail server.
Imports System.Configuration
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports System.Web
Imports System.Web.UI

Public Module Globals

    ''' <summary>
    ''' The current page, for the module in the query's mid where one is given, without a control
    ''' key.
    ''' </summary>
    Public Function NavigateURL() As String
        Dim objRequest As HttpRequest = HttpContext.Current.Request
        If objRequest.QueryString("mid") Is Nothing Then Return objRequest.Path
        Return objRequest.Path & "?mid=" & HttpUtility.UrlEncode(objRequest.QueryString("mid"))
    End Function

    ''' <summary>
    ''' Shows the error inside the module. A redirect that ends the request is no error.
    ''' </summary>
    Public Sub ProcessModuleLoadException(ByVal ctrl As Control, ByVal exc As Exception)
        If TypeOf exc Is ThreadAbortException Then Return
        ctrl.Controls.Add(New LiteralControl("<div class=""NormalRed"">" & HttpUtility.HtmlEncode(exc.Message) & "</div>"))
    End Sub

    Public Sub SendNotification(ByVal MailFrom As String, ByVal MailTo As String, ByVal Bcc As String, ByVal Subject As String, ByVal Body As String, ByVal Attachment As String, ByVal BodyType As String, ByVal SmtpServer As String)
        Dim objMail As New MailMessage(MailFrom, MailTo, Subject, Body)
        If Bcc <> "" Then objMail.Bcc.Add(Bcc)
        If Attachment <> "" Then objMail.Attachments.Add(New Attachment(Attachment))
        objMail.IsBodyHtml = String.Equals(BodyType, "Html", StringComparison.OrdinalIgnoreCase)

        Dim objSmtp As New SmtpClient
        If SmtpServer <> "" Then objSmtp.Host = SmtpServer
        Dim strPickup As String = ConfigurationManager.AppSettings("MailPickupDirectory")
        If strPickup <> "" Then
            ' Mono's SmtpClient ignores deliveryMethod in the configuration file.
            objSmtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
            objSmtp.PickupDirectoryLocation = Path.Combine(HttpRuntime.AppDomainAppPath, strPickup)
        End If
        objSmtp.Send(objMail)
    End Sub

End Module
