Imports System.Xml

<Collection("Site")>
Public Class LoginTests

    ''' <summary>
    ''' Counts the elements named after the user in log.xml, where each logged attempt adds one. The
    ''' name must therefore be a valid XML name.
    ''' </summary>
    Private Shared Function LogCount(user As String) As Integer
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(Site.Folder, "log.xml"))
        Return doc.GetElementsByTagName(user).Count
    End Function

    <Fact>
    Public Sub LoginTurnsAwayUnknownUsersAndWrongPasswordsLogsEachAttemptAndSendsTheUserOn()
        Dim b As New Browser()
        ' Without a login cookie, the protected page redirects to the login page with a ReturnUrl.
        Assert.Equal("/Login1.aspx?ReturnUrl=%2fWebForm1.aspx", b.Get("WebForm1.aspx").Location)
        b.Get(b.Location)
        ' log.xml is only restored when the run ends, so the test compares against counts taken
        ' now rather than against zero.
        Dim stranger = LogCount("stranger"), tester = LogCount(Site.TestUser)

        b.Post("cmdLogin", "txtUser", "stranger", "txtPassword", Site.TestPassword)
        Assert.Equal("<b>Invalid username</b> please re-enter...", b.Field("ErrorMessage"))
        b.Post("cmdLogin", "txtUser", Site.TestUser, "txtPassword", "wrong")
        Assert.Equal("<b>Invalid password</b> please re-enter...", b.Field("ErrorMessage"))
        ' Each failed attempt, unknown user or wrong password, adds exactly one entry.
        Assert.Equal(stranger + 1, LogCount("stranger"))
        Assert.Equal(tester + 1, LogCount(Site.TestUser))
        ' Names that are no XML names are turned away before they reach the log.
        For Each name In {"", "new user", "1abc"}
            b.Post("cmdLogin", "txtUser", name, "txtPassword", Site.TestPassword)
            Assert.Equal("<b>Invalid username</b> please re-enter...", b.Field("ErrorMessage"))
        Next

        b.Post("cmdLogin", "txtUser", Site.TestUser, "txtPassword", Site.TestPassword)
        Assert.Equal("/WebForm1.aspx", b.Location)
        ' The redirect must also set the authentication cookie, whose name contains AUTH=.
        Assert.Contains(b.Response.Headers.GetValues("Set-Cookie"), Function(c) c.Contains("AUTH="))
        ' The successful login is logged too, making two entries for the tester.
        Assert.Equal(tester + 2, LogCount(Site.TestUser))
        ' The stored cookie now lets the protected page answer 200.
        Assert.Equal(200, CInt(b.Get("WebForm1.aspx").Response.StatusCode))
    End Sub

End Class
