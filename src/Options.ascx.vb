' Edits the module settings that hold e-mail recipients, e-mail subjects and an e-mail domain. On
' the first request Page_Load reads the semicolon-separated EmailRecipients and EmailSubjects
' settings into two list boxes and EmailDomain into a text box. The add and remove handlers change
' only the list boxes, which carry their items across postbacks. Nothing is saved until
' cmdUpdateOptions_Click joins each list back into one string and writes all three settings. Both
' the update and the cancel handler return to the page through NavigateURL.
Imports DotNetNuke
Imports System.Web.UI.WebControls

Imports System.Web.Mail


Public Class SimpleFeedbackOptions
    Inherits DotNetNuke.PortalModuleControl


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents cmdUpdateOptions As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancelOptions As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ListBox2 As System.Web.UI.WebControls.ListBox
    Protected WithEvents RecipientsList As System.Web.UI.WebControls.ListBox
    Protected WithEvents SubjectsList As System.Web.UI.WebControls.ListBox
    Protected WithEvents BtnSubjectAdd As System.Web.UI.WebControls.LinkButton
    Protected WithEvents BtnRecipientAdd As System.Web.UI.WebControls.LinkButton
    Protected WithEvents BtnRecipientRemove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents BtnSubjectRemove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents RecipientTxt As System.Web.UI.WebControls.TextBox
    Protected WithEvents SubjectTxt As System.Web.UI.WebControls.TextBox
    Protected WithEvents DomainTxt As System.Web.UI.WebControls.TextBox

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Loading only on the first request keeps items added or removed on earlier postbacks
            ' from being overwritten by the stored settings.
            If Not Page.IsPostBack Then

                RecipientsList.DataSource = GetRecipients()
                RecipientsList.DataBind()

                SubjectsList.DataSource = GetSubjects()
                SubjectsList.DataBind()

                ' A missing EmailDomain setting casts to Nothing, which leaves the text box empty.
                DomainTxt.Text = CType(Settings("EmailDomain"), String)

            End If

        Catch exc As Exception    'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the stored recipients on ';' and drops empty pieces, so the trailing separator
    ''' written by ListBoxToString adds no blank item. For example, "a;b;" gives the two items "a"
    ''' and "b". A missing setting gives an empty list.
    ''' </summary>
    Private Function GetRecipients() As ArrayList
        Dim arr As New ArrayList
        Dim arrVal() As String
        Dim strVal As String
        Dim emailRecStr As String
        Dim x As Integer

        emailRecStr = CType(Settings("EmailRecipients"), String)

        If Not (emailRecStr Is Nothing) Then
            'convert each address/name pair to string array
            arrVal = emailRecStr.Split(";"c)

            For x = 0 To arrVal.Length - 1
                strVal = arrVal(x)

                If strVal <> "" Then
                    arr.Add(strVal)
                End If
            Next
        End If
        Return arr

    End Function

    ''' <summary>
    ''' Same parsing as GetRecipients, applied to the EmailSubjects setting.
    ''' </summary>
    Private Function GetSubjects() As ArrayList
        Dim arr As New ArrayList
        Dim arrVal() As String
        Dim strVal As String
        Dim subjectsStr As String
        Dim x As Integer
        subjectsStr = CType(Settings("EmailSubjects"), String)

        If Not (subjectsStr Is Nothing) Then

            arrVal = subjectsStr.Split(";"c)
            For x = 0 To arrVal.Length - 1
                strVal = arrVal(x)

                If strVal <> "" Then

                    arr.Add(strVal)
                End If
            Next
        End If
        Return arr
    End Function

    ''' <summary>
    ''' Every item, the last one included, is followed by ';'. So items "a" and "b" give "a;b;", and
    ''' an empty list gives an empty string. GetRecipients and GetSubjects discard the empty
    ''' trailing piece when reading it back. An item that itself contains ';' is read back as
    ''' separate items.
    ''' </summary>
    Private Function ListBoxToString(ByVal list As ListBox) As String
        ' this function returns a string made up of all items in list,
        ' where each item in list is separated by ";"
        Dim sb As String
        Dim li As ListItem

        sb = ""
        For Each li In list.Items
            sb = sb & li.Text & ";"  ' add the item text and a semicolon separator
        Next

        ' return string
        Return sb

    End Function
    Private Sub cmdAddRecipient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRecipientAdd.Click
        Try
            ' Empty input adds nothing, and the text box is cleared after each add so the next
            ' entry starts empty.
            If RecipientTxt.Text <> "" Then
                RecipientsList.Items.Add(RecipientTxt.Text)
                RecipientTxt.Text = ""
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub cmdRemoveRecipient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRecipientRemove.Click
        Try
            ' Removes the item equal to the selected value. The add handlers and the settings
            ' parsing keep empty items out, so the empty SelectedValue seen when nothing is
            ' selected removes nothing.
            RecipientsList.Items.Remove(RecipientsList.SelectedValue)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub cmdAddSubject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubjectAdd.Click
        Try
            If SubjectTxt.Text <> "" Then
                SubjectsList.Items.Add(SubjectTxt.Text)
                SubjectTxt.Text = ""
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub cmdRemoveSubject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubjectRemove.Click

        Try
            ' Removes the selected subject the same way as the recipient remove handler.
            SubjectsList.Items.Remove(SubjectsList.SelectedValue)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try


    End Sub

    Private Sub cmdUpdateOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdateOptions.Click

        Try

            Dim objModules As New DotNetNuke.ModuleController
            ' All three settings are written before the redirect, and each list is stored in the
            ' semicolon form that Page_Load parses on the next visit.
            objModules.UpdateModuleSetting(ModuleId, "EmailSubjects", ListBoxToString(SubjectsList))
            objModules.UpdateModuleSetting(ModuleId, "EmailRecipients", ListBoxToString(RecipientsList))
            objModules.UpdateModuleSetting(ModuleId, "EmailDomain", DomainTxt.Text)

            ' Redirect back to the page
            Response.Redirect(NavigateURL(), True)

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves without writing anything, so list changes made on earlier postbacks are dropped.
    ''' </summary>
    Private Sub cmdCancelOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancelOptions.Click

        Try
            ' Redirect back to the page
            Response.Redirect(NavigateURL(), True)

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub


#End Region

End Class
