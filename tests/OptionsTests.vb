Imports System.IO
Imports Xunit

''' <summary>
''' The settings screen, each test on a module id of its own, new in each run, since the site
''' keeps settings for as long as it runs.
''' </summary>
Public Class OptionsTests

    ''' <summary>
    ''' Multiplying by ten gives each run a block of ids, of which the tests use the first three;
    ''' the result stays below the Integer limit.
    ''' </summary>
    Private Shared ReadOnly FirstModuleId As Integer = New Random().Next(100, 100000000) * 10
    Private ReadOnly Browser As New Browser

    <Fact>
    Public Sub SavedSettingsShapeFormAndMail()
        Browser.Open("?ctl=Settings&mid=" & FirstModuleId)
        ' A recipient without an @ is stored as typed and completed with the saved domain only on
        ' the form.
        Browser.Click("BtnRecipientAdd", "RecipientTxt", "sales")
        Browser.Click("BtnRecipientAdd", "RecipientTxt", "help@other.org")
        Browser.Click("BtnSubjectAdd", "SubjectTxt", "Support")
        ' Saving redirects to the module's view, and the Browser follows it, so Url then points at
        ' that page.
        Browser.Click("cmdUpdateOptions", "DomainTxt", "example.net")

        Assert.EndsWith("/Default.aspx?mid=" & FirstModuleId, Browser.Url)
        Assert.Equal({"sales@example.net", "help@other.org"}, Browser.Options("EmailRecipient"))
        Assert.Equal({"Support"}, Browser.Options("EmailSubject"))

        Dim before As String() = Browser.MailFiles()
        ' Picking the second recipient checks that the mail goes to the chosen address with the
        ' saved subject.
        Browser.Click("SendButton", "EmailSenderEmail", "ann@visitor.example", "EmailRecipient", "help@other.org", "EmailMessage", "Hello")
        Assert.Contains("To: help@other.org" & vbCrLf & "Subject: Support" & vbCrLf, File.ReadAllText(Browser.MailFiles().Except(before).Single()))

        Browser.Open("?ctl=Settings&mid=" & FirstModuleId)
        ' The settings screen shows the stored names, not the completed addresses.
        Assert.Equal({"sales", "help@other.org"}, Browser.Options("RecipientsList"))
        Assert.Equal({"Support"}, Browser.Options("SubjectsList"))
        Assert.Equal("example.net", Browser.Field("DomainTxt"))
    End Sub

    <Fact>
    Public Sub AddIgnoresEmptyRemoveTakesSelectedCancelKeepsStored()
        Browser.Open("?ctl=Settings&mid=" & FirstModuleId + 1)
        ' An empty entry adds nothing to the list.
        Browser.Click("BtnSubjectAdd", "SubjectTxt", "")
        Assert.Empty(Browser.Options("SubjectsList"))
        Browser.Click("BtnSubjectAdd", "SubjectTxt", "Sales")
        Browser.Click("BtnSubjectAdd", "SubjectTxt", "Support")
        ' The list box posts only the option named here, and that option is the one removed.
        Browser.Click("BtnSubjectRemove", "SubjectsList", "Sales")
        Assert.Equal({"Support"}, Browser.Options("SubjectsList"))

        ' Cancel discards the unsaved list, so the form still offers only the default subject.
        Browser.Click("cmdCancelOptions")
        Assert.EndsWith("/Default.aspx?mid=" & FirstModuleId + 1, Browser.Url)
        Assert.Equal({"Feedback"}, Browser.Options("EmailSubject"))
    End Sub

    <Fact>
    Public Sub EmptyDomainCompletesNameWithPortalDomain()
        Browser.Open("?ctl=Settings&mid=" & FirstModuleId + 2)
        Browser.Click("BtnRecipientAdd", "RecipientTxt", "sales")
        ' With an empty domain, the name is completed with the domain part of the portal address.
        Browser.Click("cmdUpdateOptions")
        Assert.Equal({"sales@portal.example"}, Browser.Options("EmailRecipient"))
    End Sub

End Class
