Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

' The mail count in each test assumes no other test sends at the same time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the running site (SITE_URL, served from SITE_DIR) as a browser does: a link button
''' click posts every field of the form, with the button's name as __EVENTTARGET.
''' </summary>
Public Class Browser

    Public Shared ReadOnly SiteUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/Default.aspx")
    Public Shared ReadOnly SiteDir As String = Environment.GetEnvironmentVariable("SITE_DIR")
    Public Shared ReadOnly MailDir As String = Path.Combine(SiteDir, "App_Data", "Mail")

    ' The name prefix of the module's fields: the stand-in page gives the module this id.
    Private Const Prefix As String = "ModuleControl$"

    Public Url As String
    Public Html As String

    Public Sub Open(ByVal address As String)
        Url = New Uri(New Uri(SiteUrl), address).ToString()
        Html = Send(Nothing)
    End Sub

    ''' <summary>
    ''' Clicks the module's link button ButtonId with the fields given as id, value pairs; a
    ''' redirect is followed.
    ''' </summary>
    Public Sub Click(ByVal ButtonId As String, ByVal ParamArray fields() As String)
        Dim form As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*>")
            form(Attribute(tag.Value, "name")) = Attribute(tag.Value, "value")
        Next
        For Each list As Match In Regex.Matches(Html, "<select ([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim selected As Match = Regex.Match(list.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            ' A list box (with a size) posts nothing while none is selected, a drop-down its first.
            If Not selected.Success AndAlso Attribute(list.Value, "size") Is Nothing Then selected = Regex.Match(list.Groups(2).Value, "<option value=""([^""]*)""")
            If selected.Success Then form(Attribute(list.Value, "name")) = WebUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            form(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(Prefix & fields(i)) = fields(i + 1)
        Next
        form("__EVENTTARGET") = Prefix & ButtonId
        Html = Send(String.Join("&", form.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value))))
    End Sub

    ''' <summary>
    ''' The texts of the options of the module's list ListId.
    ''' </summary>
    Public Function Options(ByVal ListId As String) As String()
        Dim list As String = Regex.Match(Html, "<select name=""" & Regex.Escape(Prefix & ListId) & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(list, "<option[^>]*>([^<]*)</option>").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    Public Function Field(ByVal Id As String) As String
        Dim tag As Match = Regex.Match(Html, "<(input|textarea) [^>]*name=""" & Regex.Escape(Prefix & Id) & """[^>]*>([^<]*)")
        Return If(Attribute(tag.Value, "value"), WebUtility.HtmlDecode(tag.Groups(2).Value))
    End Function

    Public Shared Function MailFiles() As String()
        Return Directory.GetFiles(MailDir, "*.eml")
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim value As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(value.Success, WebUtility.HtmlDecode(value.Groups(1).Value), Nothing)
    End Function

    Private Function Send(ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
        request.AllowAutoRedirect = False
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            If response.StatusCode = HttpStatusCode.Found Then
                Open(response.Headers("Location"))
                Return Html
            End If
            Using reader As New StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

End Class
