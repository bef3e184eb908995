''' <summary>
''' Checks the add-user page: a new name is stored in users.xml with its password hash, and a
''' repeated or invalid name is refused. It also checks that the login page's Add link opens this
''' form. The Site fixture restores users.xml only when the whole run ends, so ann and ben stay
''' stored for later tests and can be added only once per run.
''' </summary>
<Collection("Site")>
Public Class AddUserTests

    Private Shared Function UsersXml() As String
        Return File.ReadAllText(Path.Combine(Site.Folder, "users.xml"))
    End Function

    <Fact>
    Public Sub AddedUsersAreStoredHashedAndCanLogIn()
        Dim b = New Browser().Get("CheckPassword.aspx")
        b.Post("cmdLogin", "txtUser", "ann", "txtPassword", "first")
        Assert.Equal(" You have successfully add the new user!!!", b.Field("ErrorMessage"))
        ' The same Browser posts the form of the page it just got back, so the second user goes
        ' through the form that the first post returned.
        b.Post("cmdLogin", "txtUser", "ben", "txtPassword", "second")
        ' Both entries must hold exactly the hash that Site.PasswordHash computes for their
        ' passwords.
        Assert.Contains("<ann>" & Site.PasswordHash("first") & "</ann>", UsersXml())
        Assert.Contains("<ben>" & Site.PasswordHash("second") & "</ben>", UsersXml())
        b.Post("cmdLogin", "txtUser", "ann", "txtPassword", "again")
        Assert.Equal(" This user already exists!!!", b.Field("ErrorMessage"))
        ' A single ann element shows that the refused duplicate was not appended.
        Assert.Single(Regex.Matches(UsersXml(), "<ann>"))

        For Each user In {"ann:first", "ben:second"}
            ' Each user gets a fresh Browser, so no cookie from the other login carries over.
            Dim login = New Browser().Get("Login1.aspx?ReturnUrl=%2fWebForm1.aspx")
            login.Post("cmdLogin", "txtUser", user.Split(":"c)(0), "txtPassword", user.Split(":"c)(1))
            Assert.Equal("/WebForm1.aspx", login.Location)
        Next
    End Sub

    <Fact>
    Public Sub AddingWithANameThatIsNoXmlNameShowsTheErrorAndLeavesTheUsersAsTheyWere()
        Dim before = UsersXml()
        Dim b = New Browser().Get("CheckPassword.aspx").Post("cmdLogin", "txtUser", "", "txtPassword", "pw")
        Assert.Contains("cannot be null or an empty string", b.Field("ErrorMessage"))
        b.Post("cmdLogin", "txtUser", "1abc", "txtPassword", "pw")
        Assert.Contains("cannot begin with the '1' character", b.Field("ErrorMessage"))
        ' The file text must still equal the copy taken before both refused posts.
        Assert.Equal(before, UsersXml())
    End Sub

    <Fact>
    Public Sub TheLoginPagesAddLinkLeadsToTheAddForm()
        Dim b = New Browser().Get("Login1.aspx")
        ' The link's script posts the login form to the page that it names.
        Dim target = Regex.Match(b.Html, "id=""lBAdd"" href=""javascript:WebForm_DoPostback\(&quot;lBAdd&quot;,&quot;&quot;,&quot;([^&]+)&quot;").Groups(1).Value
        ' Posts with no button and with __EVENTTARGET set to lBAdd, as the link's script would.
        b.PostTo(target, Nothing, "__EVENTTARGET", "lBAdd")
        Assert.Equal(200, CInt(b.Response.StatusCode))
        Assert.Contains("<form method=""post"" action=""CheckPassword.aspx""", b.Html)
        Assert.Contains("value=""Add user"" id=""cmdLogin""", b.Html)
    End Sub

End Class
