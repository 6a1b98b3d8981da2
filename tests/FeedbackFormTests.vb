Imports System.IO
Imports Xunit

''' <summary>
''' The feedback form of the module whose id the site's web.config names, which no test gives
''' settings.
''' </summary>
Public Class FeedbackFormTests

    ''' <summary>
    ''' Each test gets its own Browser; opening the site without mid makes the page take the module
    ''' id from appSettings.
    ''' </summary>
    Private ReadOnly Browser As New Browser

    Public Sub New()
        Browser.Open(Browser.SiteUrl)
    End Sub

    <Fact>
    Public Sub WithoutSettingsOffersPortalAddressFeedbackAndOptionsLink()
        ' With no settings, the recipient list holds only the portal address and the subject list
        ' only the default subject.
        Assert.Equal({"admin@portal.example"}, Browser.Options("EmailRecipient"))
        Assert.Equal({"Feedback"}, Browser.Options("EmailSubject"))
        ' The link comes from EditURL for module 1; the ampersand appears HTML-encoded in the
        ' page.
        Assert.Contains("<a href=""/Default.aspx?mid=1&amp;ctl=Settings"">View Options</a>", Browser.Html)
    End Sub

    <Fact>
    Public Sub SendMailsMessageFromVisitorToRecipient()
        ' The new mail is found by set difference, and Single requires exactly one new file.
        Dim before As String() = Browser.MailFiles()
        Browser.Click("SendButton", "EmailSenderName", "Ann Visitor", "EmailSenderEmail", "ann@visitor.example", "EmailMessage", "Hello there")

        Dim mail As String = File.ReadAllText(Browser.MailFiles().Except(before).Single())
        Assert.Contains("From: ann@visitor.example" & vbCrLf & "To: admin@portal.example" & vbCrLf & "Subject: Feedback" & vbCrLf, mail)
        ' The message and the sender's name are separated by a blank line; TrimEnd drops the
        ' trailing line break.
        Assert.EndsWith(vbCrLf & vbCrLf & "Hello there" & vbCrLf & vbCrLf & "Ann Visitor", mail.TrimEnd())
        Assert.Contains("Your Message Has Been Sent To admin@portal.example", Browser.Html)
        Assert.Equal("", Browser.Field("EmailMessage"))
    End Sub

    <Fact>
    Public Sub SendWithoutUsableAddressAsksForItAndMailsNothing()
        Dim before As Integer = Browser.MailFiles().Length
        ' Both an empty address and one carrying a line break with an extra header line must be
        ' refused.
        For Each address As String In {"", "ann@visitor.example" & vbCrLf & "Bcc: other@visitor.example"}
            Browser.Click("SendButton", "EmailSenderEmail", address, "EmailMessage", "Hello there")
            Assert.Contains("Please Enter Your Email Address", Browser.Html)
        Next
        Assert.Equal(before, Browser.MailFiles().Length)
    End Sub

    <Fact>
    Public Sub CancelEmptiesMessage()
        Browser.Click("CancelButton", "EmailMessage", "Hello there")
        Assert.Equal("", Browser.Field("EmailMessage"))
    End Sub

End Class
