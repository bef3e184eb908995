''' <summary>
''' Exercises the signed-in camera page WebForm1.aspx and its side pages through a Browser that has
''' signed in. It covers the refresh header and hit count of the first load, the pan and tilt step
''' buttons, the limit sliders, and the Go to boxes and buttons. The logout, redeme and redirect
''' pages are covered too. Each test signs in with a new Browser and reads positions back from the
''' returned page. The PanVal and TiltVal fields must agree with the position boxes after every
''' move.
''' </summary>
<Collection("Site")>
Public Class CameraTests

    ''' <summary>
    ''' StartsWith is used with this text, so a page that closes the window must begin with exactly
    ''' this script.
    ''' </summary>
    Private Const Closing As String = "<script language='javascript'> { self.close() }</script>"

    <Fact>
    Public Sub TheFirstLoadShowsTheStartPositionsAsksForRedemeAndCountsTheHit()
        ' Sets every counter row to 7, so the one hit from signing in must leave the UserCounter
        ' row at 8.
        Site.Sql("UPDATE Counters SET NumberOfHits = 7")
        Dim b = New Browser().SignIn()
        ' Assert.Single demands exactly one Refresh header: after 30 seconds it sends the page to
        ' redeme.aspx.
        Assert.Equal("30; URL=redeme.aspx", Assert.Single(b.Response.Headers.GetValues("Refresh")))
        Assert.Equal({"120", "120"}, {b.Field("txtPanVal"), b.Field("txtTiltVal")})
        Assert.Equal("8", Site.Sql("SELECT NumberOfHits FROM Counters WHERE CounterType = 'UserCounter'"))
    End Sub

    <Theory>
    <InlineData("butRight", "butLeft", "txtLeftRight", "txtPanVal", "PanVal")>
    <InlineData("butUp", "butDown", "txtUpDown", "txtTiltVal", "TiltVal")>
    Public Sub StepsMoveByTheStepAndNotBeyondTheLimits(forward As String, back As String, stepBox As String, position As String, device As String)
        Dim b = New Browser().SignIn()
        ' The start position and step size are read from the page, so the test does not rest on
        ' their defaults.
        Dim start = CInt(b.Field(position)), stepSize = CInt(b.Field(stepBox))

        b.Post(forward)
        ' Forward must add exactly one step. With a start of s and a step of d, both the box and
        ' the device field show s + d.
        Assert.Equal({start + stepSize, start + stepSize}, {CInt(b.Field(position)), CInt(b.Field(device))})
        b.Post(back)
        Assert.Equal({start, start}, {CInt(b.Field(position)), CInt(b.Field(device))})

        ' A step of 200 must be refused in both directions. From a start of 120, it would reach
        ' 320 forward or -80 back.
        b.Post(forward, stepBox, "200")
        Assert.Contains("must be between", b.Field("Label1"))
        Assert.Equal(start, CInt(b.Field(position)))
        b.Post(back, stepBox, "200")
        Assert.Equal(start, CInt(b.Field(position)))
    End Sub

    <Theory>
    <InlineData("butSetMin", "butSetMax", "txtSliderValue", "txtSliderMin", "txtSliderMax", "butGoTo", "txtGoTo", "txtPanVal")>
    <InlineData("butSetMin2", "butSetMax2", "txtSliderValue2", "txtSliderMin2", "txtSliderMax2", "butGoTo2", "txtGoTo2", "txtTiltVal")>
    Public Sub LimitsStayWithin25To215AndBoundGoTo(setMin As String, setMax As String, valueBox As String, minBox As String, maxBox As String, goButton As String, goToBox As String, position As String)
        Dim b = New Browser().SignIn()
        Dim start = b.Field(position)

        ' Only the maximum changes, so the minimum keeps its value of 25.
        b.Post(setMax, valueBox, "150")
        Assert.Equal({"25", "150"}, {b.Field(minBox), b.Field(maxBox)})
        ' Each entry is a button and a value joined by a colon. 216 lies above 215 and 24 below
        ' 25, and a minimum of 151 would pass the maximum of 150. All three give the same message
        ' and leave both limits untouched.
        For Each refused In {setMax & ":216", setMin & ":24", setMin & ":151"}
            b.Post(refused.Split(":"c)(0), valueBox, refused.Split(":"c)(1))
            Assert.Equal("Setting must be between 25 and 215", b.Field("Label1"))
            Assert.Equal({"25", "150"}, {b.Field(minBox), b.Field(maxBox)})
        Next
        b.Post(setMin, valueBox, "50")
        Assert.Equal({"50", "150"}, {b.Field(minBox), b.Field(maxBox)})

        ' With limits of 50 and 150, a Go to of 160 is refused, the message names the current
        ' limits, and the position stays where it began.
        b.Post(goButton, goToBox, "160")
        Assert.EndsWith("50 and 150", b.Field("Label1"))
        Assert.Equal(start, b.Field(position))
    End Sub

    <Fact>
    Public Sub GoToMovesPanAndTiltAndRefusesTextThatIsNoNumber()
        Dim b = New Browser().SignIn()
        ' The pan Go to button moves the pan box and the PanVal field together.
        b.Post("butGoTo", "txtGoTo", "140")
        Assert.Equal({"140", "140"}, {b.Field("txtPanVal"), b.Field("PanVal")})
        ' A changed Go to box posts the page back by itself.
        Assert.Matches("onchange=""[^""]*__doPostBack\(\\&#39;txtGoTo\\&#39;", b.Html)
        ' No button is pressed; __EVENTTARGET names the text box, as the onchange script's
        ' postback would.
        b.Post(Nothing, "__EVENTTARGET", "txtGoTo", "txtGoTo", "100")
        Assert.Equal({"100", "100"}, {b.Field("txtPanVal"), b.Field("PanVal")})
        b.Post("butGoTo2", "txtGoTo2", "60")
        Assert.Equal({"60", "60"}, {b.Field("txtTiltVal"), b.Field("TiltVal")})

        ' Text that is no number is refused, and pan stays at 100 from the postback above.
        b.Post(Nothing, "__EVENTTARGET", "txtGoTo", "txtGoTo", "abc")
        Assert.Equal("only numbers allowed", b.Field("Label1"))
        Assert.Equal("100", b.Field("txtPanVal"))
        ' The tilt box, then each Go to button with its box unchanged, refuse text that is no number.
        b.Post(Nothing, "__EVENTTARGET", "txtGoTo2", "txtGoTo2", "")
        Assert.Equal("only numbers allowed", b.Field("Label1"))
        b.Post("butGoTo2", "txtGoTo2", "")
        Assert.Equal("only numbers allowed", b.Field("Label1"))
        b.Post("butGoTo", "txtGoTo", "abc")
        Assert.Equal("only numbers allowed", b.Field("Label1"))
        ' None of the refused posts moved either axis from 100 and 60.
        Assert.Equal({"100", "60"}, {b.Field("txtPanVal"), b.Field("txtTiltVal")})
    End Sub

    <Fact>
    Public Sub LogOutClosesTheWindowAndSignsTheVisitorOut()
        ' Button5 is the logout button.
        Dim b = New Browser().SignIn().Post("Button5")
        Assert.StartsWith(Closing, b.Html)
        ' The same Browser keeps its cookies, yet the protected page now redirects to the login
        ' page.
        Assert.StartsWith("/Login1.aspx?ReturnUrl=", b.Get("WebForm1.aspx").Location)
    End Sub

    <Fact>
    Public Sub RedemeSaysTheTimeIsUpAndItsButtonClosesTheWindow()
        ' Signing in first lets redeme.aspx be reached through the same session.
        Dim b = New Browser().SignIn().Get("redeme.aspx")
        Assert.Contains("time is up", b.Field("Label1"))
        Assert.StartsWith(Closing, b.Post("Button1").Html)
    End Sub

    <Fact>
    Public Sub RedirectSaysThereAreTooManyUsers()
        Assert.StartsWith("too many users... please try again later", New Browser().SignIn().Get("redirect.aspx").Html)
    End Sub

End Class
