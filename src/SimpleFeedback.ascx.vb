' A DotNetNuke module control that shows a feedback form and emails what the visitor types. On
' every request the recipient and subject drop-downs are rebuilt from the module's
' semicolon-separated settings, and any posted selection is put back afterwards so that rebinding
' keeps the visitor's choice. The Send handler checks the sender address, passes the form to
' SendNotification and clears the message box. Cancel only clears the message box. Init adds a
' settings link for editors.
Imports System
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports DotNetNuke

Public Class SimpleFeedback
    Inherits PortalModuleControl

    Protected WithEvents EmailSenderName As System.Web.UI.WebControls.TextBox
    Protected WithEvents EmailSenderEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents EmailSubject As System.Web.UI.WebControls.DropDownList
    Protected WithEvents EmailMessage As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents EmailRecipient As System.Web.UI.WebControls.DropDownList
    Protected WithEvents EmailTable As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents SendButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents CancelButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents UpdateButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' These hold the posted selections between reading them and rebinding, because DataBind
    ''' replaces the list items.
    ''' </summary>
    Private CurrentRecipient As String
    Private CurrentSubject As String

#Region " Web Form Designer Generated Code "

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' This registers a "View Options" menu action that opens the module's Settings control for
        ' users with edit access.
        Actions.Add(GetNextActionID(), "View Options", "", "", "", EditURL("", "", "Settings"), False, SecurityAccessLevel.Edit, True, False)

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Store the currently posted values
            If Page.IsPostBack = True Then
                ' These values are read before DataBind, because DataBind would otherwise reset
                ' the selection to the first item.
                CurrentRecipient = EmailRecipient.SelectedValue
                CurrentSubject = EmailSubject.SelectedValue
            End If
            ' Bind Data
            EmailRecipient.DataSource = GetRecipients()
            EmailRecipient.DataBind()
            If Not (CurrentRecipient Is Nothing) Then
                ' If the posted value is no longer among the rebound items, the list control
                ' raises an exception, and the Catch below handles it.
                EmailRecipient.SelectedValue = CurrentRecipient
            End If
            EmailSubject.DataSource = GetSubjects()
            EmailSubject.DataBind()
            If Not (CurrentSubject Is Nothing) Then
                EmailSubject.SelectedValue = CurrentSubject
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Function GetEmailSettingsDomain() As String
        ' This takes the text after the first "@" of the portal email, so "x@y" gives "y".
        Return PortalSettings.Email.Split("@"c)(1)
    End Function

    Private Function GetRecipients() As ArrayList
        Dim RecipientArray As New ArrayList
        Dim CurrentRecipient As String
        Dim AllRecipients As String = CStr(Settings("EmailRecipients"))
        Dim portalDomain As String = CStr(Settings("EmailDomain"))
        ' A missing EmailDomain setting and an empty one both fall back to the domain of the
        ' portal email.
        If portalDomain Is Nothing Then
            portalDomain = GetEmailSettingsDomain()
        Else
            If portalDomain.Length = 0 Then
                portalDomain = GetEmailSettingsDomain()
            End If
        End If
        If Not AllRecipients Is Nothing Then
            For Each CurrentRecipient In AllRecipients.Split(";"c)
                ' Doubled or trailing semicolons produce empty pieces, and these are skipped.
                If CurrentRecipient <> "" Then
                    Dim rcptCompleto As String
                    ' An entry with "@" after its first character is kept as a full address.
                    ' "sales" becomes "sales@" plus the domain. An entry that starts with "@" also
                    ' gets the domain appended, so "@x" becomes "@x@domain".
                    If CurrentRecipient.IndexOf("@"c) > 0 Then
                        rcptCompleto = CurrentRecipient
                    Else
                        rcptCompleto = CurrentRecipient & "@" & portalDomain
                    End If
                    RecipientArray.Add(rcptCompleto)
                End If
            Next
        End If
        ' The list always ends up with at least one entry, the portal email, so the drop-down is
        ' never empty.
        If (RecipientArray.Count = 0) Then
            RecipientArray.Add(PortalSettings.Email)
        End If
        Return RecipientArray
    End Function

    Private Function GetSubjects() As ArrayList
        Dim SubjectArray As New ArrayList
        Dim CurrentSubject As String
        Dim AllSubjects As String = CStr(Settings("EmailSubjects"))

        If Not AllSubjects Is Nothing Then
            For Each CurrentSubject In AllSubjects.Split(";"c)
                If CurrentSubject <> "" Then
                    SubjectArray.Add(CurrentSubject)
                End If
            Next
        End If

        ' When no subjects are configured, the single subject "Feedback" is used.
        If (SubjectArray.Count = 0) Then
            SubjectArray.Add("Feedback")
        End If
        Return SubjectArray
    End Function

    ''' <summary>
    ''' This empties only the message text, and the name and email boxes keep their values.
    ''' </summary>
    Private Sub InitializeForm()
        Try
            EmailMessage.Value = ""
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Sub SendBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SendButton.Click
        Try
            Dim _portalSettings As PortalSettings = CType(HttpContext.Current.Items("PortalSettings"), PortalSettings)
            Dim moduleSettings As Hashtable = PortalSettings.GetModuleSettings(ModuleId)
            Dim emailTo As String
            emailTo = EmailRecipient.SelectedValue
            ' If no recipient is selected, the mail goes to the portal email.
            If emailTo = "" Then emailTo = _portalSettings.Email
            Dim mailSubject As String = EmailSubject.SelectedValue
            If mailSubject Is Nothing Then
                mailSubject = "No Subject"
            End If
            Dim senderEmail As String = EmailSenderEmail.Text
            ' The sender address must be non-empty and contain no CR or LF, so the value cannot
            ' carry extra header lines into the mail.
            If senderEmail <> "" AndAlso senderEmail.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) = -1 Then
                ' The body is the message, a blank line, and then the sender's name. The sender's
                ' email is passed as the first argument.
                SendNotification(senderEmail, emailTo, "", mailSubject, EmailMessage.Value + vbCrLf + vbCrLf + EmailSenderName.Text, "", "", "")

                lblMessage.Text = "<br>Your Message Has Been Sent To " + emailTo
                InitializeForm()
            Else
                lblMessage.Text = "<br>Please Enter Your Email Address"
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Sub CancelBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        Try
            ' Cancel sends nothing and only resets the message box.
            InitializeForm()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

End Class
