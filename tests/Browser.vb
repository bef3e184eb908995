Imports System.Net
Imports System.Net.Http
Imports System.Web

''' <summary>
''' Drives the pages as a browser would: it keeps cookies and the last page, and posts that page's
''' form back with its hidden fields, its text boxes and the pressed button.
''' </summary>
Public Class Browser
    Public Const Address As String = "http://127.0.0.1:8080/"

    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})

    Public Property Response As HttpResponseMessage
    Public Property Html As String

    Public ReadOnly Property Location As String
        Get
            Return Response.Headers.Location?.OriginalString
        End Get
    End Property

    Public Function [Get](page As String) As Browser
        Return Send(New HttpRequestMessage(HttpMethod.Get, Address & page.TrimStart("/"c)))
    End Function

    ''' <summary>Posts the form back to its action, with the named button pressed (or none) and the given name, value pairs.</summary>
    Public Function Post(button As String, ParamArray values() As String) As Browser
        Return PostTo(HttpUtility.HtmlDecode(Regex.Match(Html, "<form [^>]*action=""([^""]*)""").Groups(1).Value), button, values)
    End Function

    Public Function PostTo(page As String, button As String, ParamArray values() As String) As Browser
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim type = Attribute(input.Value, "type")
            If type <> "submit" AndAlso type <> "checkbox" Then fields(Attribute(input.Value, "name")) = Attribute(input.Value, "value")
        Next
        If button IsNot Nothing Then fields(button) = "pressed"
        For i = 0 To values.Length - 1 Step 2
            fields(values(i)) = values(i + 1)
        Next
        Return Send(New HttpRequestMessage(HttpMethod.Post, Address & page.TrimStart("/"c)) With {.Content = New FormUrlEncodedContent(fields)})
    End Function

    ''' <summary>Opens the protected page through the login page, as the test user.</summary>
    Public Function SignIn() As Browser
        [Get]("Login1.aspx?ReturnUrl=%2fWebForm1.aspx")
        Post("cmdLogin", "txtUser", Site.TestUser, "txtPassword", Site.TestPassword)
        Return [Get](Location)
    End Function

    ''' <summary>The value of the input with this id, or the text of the span with this id.</summary>
    Public Function Field(id As String) As String
        Dim input = Regex.Match(Html, "<input [^>]*id=""" & id & """[^>]*>")
        If input.Success Then Return Attribute(input.Value, "value")
        Return HttpUtility.HtmlDecode(Regex.Match(Html, "<span id=""" & id & """>(.*?)</span>").Groups(1).Value)
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        Return HttpUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    Private Function Send(request As HttpRequestMessage) As Browser
        Response = client.Send(request)
        Html = Response.Content.ReadAsStringAsync().Result
        Return Me
    End Function
End Class
