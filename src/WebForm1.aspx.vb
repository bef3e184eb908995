''' <summary>
''' A web page that drives two servo motors through a PhidgetServo object, with motor 0 as pan and
''' motor 1 as tilt. Every request opens the device afresh and moves both motors to the positions
''' posted in txtPanVal and txtTiltVal, so those text boxes carry the position from one request to
''' the next. Button and text-change handlers then step a motor, send it to an absolute position, or
''' change the per-axis minimum and maximum, and IsWithinLimits gates every move. On first load the
''' page admits only one counted user at a time, using a Shared counter and a hit total kept in an
''' Access database.
''' </summary>
Public Class WebForm1
    Inherits System.Web.UI.Page

    Protected WithEvents Button5 As System.Web.UI.WebControls.Button
    Dim PhidgetServo As PHIDGET.PhidgetServo = New PHIDGET.PhidgetServoClass
    Protected WithEvents PanVal As System.Web.UI.WebControls.TextBox
    Protected WithEvents TiltVal As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents CusTxtGoTo As System.Web.UI.WebControls.CustomValidator
    Dim ActualPos As Short
    Dim ActualPos2 As Short
    Protected WithEvents CusTxtGoTo2 As System.Web.UI.WebControls.CustomValidator
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents CusTxtLeftRight As System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CusTxtSliderValue As System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CusTxtSliderValue2 As System.Web.UI.WebControls.CustomValidator
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents CusTxtUpDown As System.Web.UI.WebControls.CustomValidator

    Protected WithEvents body As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Each request builds a new page instance, so these start again at 215 and 25 on every
    ''' postback.
    ''' </summary>
    Dim intLastMax As Short = 215
    Dim intLastMin As Short = 25
    Dim intLastMax2 As Short = 215
    Dim intLastMin2 As Short = 25
    ''' <summary>
    ''' Shared fields are one copy per application, shared by every user and request.
    ''' _totalNumberOfUsers mirrors the database hit count, and _currentNumberOfUsers is the gate
    ''' Sessions_Start checks: 0 admits a user, 1 or more redirects.
    ''' </summary>
    Private Shared _totalNumberOfUsers As Integer = 0
    Public Shared _currentNumberOfUsers As Integer = 0
    Protected WithEvents txtSliderMin As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSliderValue2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSliderMax As System.Web.UI.WebControls.TextBox
    Protected WithEvents butSetMin As System.Web.UI.WebControls.Button
    Protected WithEvents butSetMax As System.Web.UI.WebControls.Button
    Protected WithEvents txtTiltVal As System.Web.UI.WebControls.TextBox
    Protected WithEvents butGoTo As System.Web.UI.WebControls.Button
    Protected WithEvents txtGoTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtUpDown As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents txtGoTo2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents butGoTo2 As System.Web.UI.WebControls.Button
    Protected WithEvents butDown As System.Web.UI.WebControls.Button
    Protected WithEvents txtSliderValue As System.Web.UI.WebControls.TextBox
    Protected WithEvents butLeft As System.Web.UI.WebControls.Button
    Protected WithEvents butUp As System.Web.UI.WebControls.Button
    Protected WithEvents butRight As System.Web.UI.WebControls.Button
    Protected WithEvents txtLeftRight As System.Web.UI.WebControls.TextBox
    Protected WithEvents butSetMax2 As System.Web.UI.WebControls.Button
    Protected WithEvents txtPanVal As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSliderMin2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSliderMax2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents butSetMin2 As System.Web.UI.WebControls.Button

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The Refresh header makes the browser load redeme.aspx after 30 seconds unless another
        ' request replaces the page first.
        Response.AppendHeader("Refresh", "30; URL=redeme.aspx")

        ' The counters are touched only on the first load. The count must be read before
        ' Sessions_Start writes it back, one higher.
        If (Not Page.IsPostBack) Then

            ' Timeout is in minutes, so an idle session expires after one minute.
            Page.Session.Timeout = 1
            Session.Timeout = 1

            Applications_Start()
            Sessions_Start()

        End If

        ' The object is created and opened again on every request, which replaces the one made by
        ' the field initializer. Page_Load runs before postback click and change handlers, so
        ' those handlers work with this freshly opened device.
        PhidgetServo = New PHIDGET.PhidgetServoClass
        PhidgetServo.Open(False, 0)

        ' This re-applies the posted positions. An empty or non-numeric box makes CDbl throw
        ' before the motor moves, and a value outside the limits leaves that motor where the
        ' device already has it.
        If IsWithinLimits(CDbl(txtPanVal.Text), txtSliderMin.Text, txtSliderMax.Text) Then
            PhidgetServo.MotorPosition(0) = txtPanVal.Text
        End If
        If IsWithinLimits(CDbl(txtTiltVal.Text), txtSliderMin2.Text, txtSliderMax2.Text) Then
            PhidgetServo.MotorPosition(1) = txtTiltVal.Text
        End If
    End Sub

    Private Sub Page_UnLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Session.Abandon()
    End Sub

    Private Sub butSetMin_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butSetMin.Click
        ' The value is checked only against 25 and the current maximum, despite the message text.
        ' For example, 150 with a maximum of 120 is rejected, and 40 with a maximum of 120 becomes
        ' the new minimum.
        If CDbl(txtSliderValue.Text) < 25 Or CDbl(txtSliderValue.Text) > CDbl(txtSliderMax.Text) Then
            Label1.Text = "Setting must be between 25 and 215"
        Else
            txtSliderMin.Text = txtSliderValue.Text
            intLastMin = txtSliderValue.Text
            intLastMax = txtSliderMax.Text
        End If
    End Sub


    Private Sub butSetMax_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butSetMax.Click
        ' A new maximum must be within 25 to 215 and no less than the current minimum.
        If CDbl(txtSliderValue.Text) < 25 Or CDbl(txtSliderValue.Text) < CDbl(txtSliderMin.Text) Or CDbl(txtSliderValue.Text) > 215 Then
            Label1.Text = "Setting must be between 25 and 215"
        Else
            ' For example, a value of 200 with a minimum of 50 passes all three tests and becomes
            ' the pan maximum.
            txtSliderMax.Text = txtSliderValue.Text
            intLastMax = txtSliderValue.Text
            intLastMin = txtSliderMin.Text
        End If
    End Sub

    ''' <summary>
    ''' Same rule as butSetMin_Click, applied to the tilt limits.
    ''' </summary>
    Private Sub butSetMin2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butSetMin2.Click
        If CDbl(txtSliderValue2.Text) < 25 Or CDbl(txtSliderValue2.Text) > CDbl(txtSliderMax2.Text) Then
            Label1.Text = "Setting must be between 25 and 215"
        Else
            txtSliderMin2.Text = txtSliderValue2.Text
            intLastMin2 = txtSliderValue2.Text
            intLastMax2 = txtSliderMax2.Text
        End If
    End Sub

    ''' <summary>
    ''' Same rule as butSetMax_Click, applied to the tilt limits.
    ''' </summary>
    Private Sub butSetMax2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butSetMax2.Click
        If CDbl(txtSliderValue2.Text) < 25 Or CDbl(txtSliderValue2.Text) < CDbl(txtSliderMin2.Text) Or CDbl(txtSliderValue2.Text) > 215 Then
            Label1.Text = "Setting must be between 25 and 215"
        Else
            txtSliderMax2.Text = txtSliderValue2.Text
            intLastMax2 = txtSliderValue2.Text
            intLastMin2 = txtSliderMin2.Text
        End If
    End Sub

    Private Sub butLeft_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butLeft.Click
        fncLeftClick()
    End Sub
    ''' <summary>
    ''' This starts from the position Page_Load just applied from txtPanVal and subtracts the step.
    ''' For example, position 100 with step "10" gives 90. If the minimum were 95, the servo stays
    ''' put and only the message is shown. A negative step moves the other way.
    ''' </summary>
    Private Function fncLeftClick()
        ActualPos = PhidgetServo.MotorPosition(0)
        ActualPos = ActualPos - CShort(txtLeftRight.Text)
        Label1.Text = ""
        If Not IsWithinLimits(ActualPos, txtSliderMin.Text, txtSliderMax.Text) Then
            Label1.Text = "Setting must be between" & txtSliderMin.Text & " and " & txtSliderMax.Text
        Else
            ' Writing the new position into txtPanVal lets the next request's Page_Load drive the
            ' servo back to it.
            txtPanVal.Text = ActualPos
            PhidgetServo.MotorPosition(0) = ActualPos
            ' PanVal shows the value read back from the device, not the computed ActualPos.
            PanVal.Text = PhidgetServo.MotorPosition(0)
        End If
    End Function

    Private Sub butRight_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butRight.Click
        fncRightClick()
    End Sub
    ''' <summary>
    ''' Mirror of fncLeftClick: the step is added instead of subtracted. For example, 100 + 10 =
    ''' 110, which is accepted while the maximum is at least 110.
    ''' </summary>
    Private Function fncRightClick()
        ActualPos = PhidgetServo.MotorPosition(0)
        ActualPos = ActualPos + CShort(txtLeftRight.Text)
        Label1.Text = ""
        If Not IsWithinLimits(ActualPos, txtSliderMin.Text, txtSliderMax.Text) Then
            Label1.Text = "Setting must be between" & txtSliderMin.Text & " and " & txtSliderMax.Text
        Else
            txtPanVal.Text = ActualPos
            PhidgetServo.MotorPosition(0) = ActualPos
            PanVal.Text = PhidgetServo.MotorPosition(0)
        End If
    End Function

    Private Sub butUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butUp.Click
        fncUpClick()
    End Sub
    ''' <summary>
    ''' Tilt counterpart of fncRightClick: it moves motor 1 up by txtUpDown, checked against the
    ''' tilt limits.
    ''' </summary>
    Private Function fncUpClick()
        ActualPos2 = PhidgetServo.MotorPosition(1)
        ActualPos2 = ActualPos2 + CShort(txtUpDown.Text)
        Label1.Text = ""
        If Not IsWithinLimits(ActualPos2, txtSliderMin2.Text, txtSliderMax2.Text) Then
            Label1.Text = "Setting for Tilt must be between" & txtSliderMin2.Text & " and " & txtSliderMax2.Text
        Else
            txtTiltVal.Text = ActualPos2
            PhidgetServo.MotorPosition(1) = ActualPos2
            TiltVal.Text = PhidgetServo.MotorPosition(1)
        End If
    End Function

    Private Sub butDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butDown.Click
        fncDownClick()
    End Sub
    ''' <summary>
    ''' Tilt counterpart of fncLeftClick: the step is subtracted from motor 1.
    ''' </summary>
    Private Function fncDownClick()
        ActualPos2 = PhidgetServo.MotorPosition(1)
        ActualPos2 = ActualPos2 - CShort(txtUpDown.Text)
        Label1.Text = ""
        If Not IsWithinLimits(ActualPos2, txtSliderMin2.Text, txtSliderMax2.Text) Then
            Label1.Text = "Setting must be between" & txtSliderMin2.Text & " and " & txtSliderMax2.Text
        Else
            txtTiltVal.Text = ActualPos2
            PhidgetServo.MotorPosition(1) = ActualPos2
            TiltVal.Text = PhidgetServo.MotorPosition(1)
        End If
    End Function

    ''' <summary>
    ''' Three-way check: a non-numeric entry, then an out-of-range one, and only then the move. For
    ''' example, "100" with limits 25 and 215 sets motor 0 to 100, and fncCalculateTrueValues copies
    ''' that into txtPanVal.
    ''' </summary>
    Private Sub butGoTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butGoTo.Click
        If IsNumeric(txtGoTo.Text & Chr(0)) = False Then
            Label1.Text = "only numbers allowed"
        ElseIf Not IsWithinLimits(CDbl(txtGoTo.Text), txtSliderMin.Text, txtSliderMax.Text) Then
            Label1.Text = "Setting for Pan must be between" & txtSliderMin.Text & " and " & txtSliderMax.Text
        Else
            PhidgetServo.MotorPosition(0) = txtGoTo.Text
            fncCalculateTrueValues()


        End If
    End Sub


    Private Sub butGoTo2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butGoTo2.Click
        If IsNumeric(txtGoTo2.Text & Chr(0)) = False Then
            Label1.Text = "only numbers allowed"
        ElseIf Not IsWithinLimits(CDbl(txtGoTo2.Text), txtSliderMin2.Text, txtSliderMax2.Text) Then
            Label1.Text = "Setting for Tilt must be between" & txtSliderMin2.Text & " and " & txtSliderMax2.Text
        Else
            ' The string is converted to the motor position type on assignment.
            ' fncCalculateTrueValues2 then copies the device value into the tilt displays.
            PhidgetServo.MotorPosition(1) = txtGoTo2.Text
            fncCalculateTrueValues2()
        End If
    End Sub

    ''' <summary>
    ''' ASP.NET raises TextChanged on the postback after the text differs from its previous value,
    ''' before the button click event. Editing txtGoTo and then pressing butGoTo therefore runs the
    ''' same checks and move twice.
    ''' </summary>
    Private Sub txtGoTo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGoTo.TextChanged

        If IsNumeric(txtGoTo.Text & Chr(0)) = False Then
            Label1.Text = "only numbers allowed"
        Else

            If Not IsWithinLimits(CDbl(txtGoTo.Text), txtSliderMin.Text, txtSliderMax.Text) Then
                Label1.Text = "Setting for Pan must be between" & txtSliderMin.Text & " and " & txtSliderMax.Text

            Else
                PhidgetServo.MotorPosition(0) = txtGoTo.Text
                fncCalculateTrueValues()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Tilt counterpart of txtGoTo_TextChanged, with the same ordering relative to butGoTo2_Click.
    ''' </summary>
    Private Sub txtGoTo2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGoTo2.TextChanged
        If IsNumeric(txtGoTo2.Text & Chr(0)) = False Then
            Label1.Text = "only numbers allowed"
        ElseIf Not IsWithinLimits(CDbl(txtGoTo2.Text), txtSliderMin2.Text, txtSliderMax2.Text) Then
            Label1.Text = "Setting for Tilt must be between" & txtSliderMin2.Text & " and " & txtSliderMax2.Text

        Else
            PhidgetServo.MotorPosition(1) = txtGoTo2.Text
            fncCalculateTrueValues2()

        End If
    End Sub
    ''' <summary>
    ''' This syncs the pan displays with the device's reported position and clears any earlier error
    ''' message. txtPanVal must hold this value, or the next Page_Load would move the servo back.
    ''' </summary>
    Private Function fncCalculateTrueValues()
        ActualPos = PhidgetServo.MotorPosition(0)
        txtPanVal.Text = ActualPos
        PanVal.Text = PhidgetServo.MotorPosition(0)
        Label1.Text = ""
    End Function

    Private Function fncCalculateTrueValues2()
        ActualPos2 = PhidgetServo.MotorPosition(1)
        txtTiltVal.Text = ActualPos2
        TiltVal.Text = PhidgetServo.MotorPosition(1)
        Label1.Text = ""
    End Function

    ''' <summary>
    ''' Both the fixed 25–215 range and the user-set bounds must hold. For example, 30 with minimum
    ''' "40" and maximum "200" fails because 30 &lt; 40, and 150 passes. Non-numeric bound text
    ''' makes CDbl throw.
    ''' </summary>
    Private Function IsWithinLimits(ByVal value As Double, ByVal minText As String, ByVal maxText As String) As Boolean
        Return value >= 25 AndAlso value <= 215 AndAlso value >= CDbl(minText) AndAlso value <= CDbl(maxText)
    End Function

    ''' <summary>
    ''' Signs the user out, releases the user slot, ends the session, and writes a script that
    ''' closes the browser window.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        System.Web.Security.FormsAuthentication.SignOut()
        ' This frees the single slot that Sessions_Start checks, once, and only for the session
        ' that holds it. The field is Shared, so every request in the application sees the same count.
        If Session("Counted") Then
            _currentNumberOfUsers = _currentNumberOfUsers - 1
            Session.Remove("Counted")
        End If
        Session.Abandon()
        Session.RemoveAll()

        ' This script is the only output written here, so the browser closes the window instead of
        ' showing a page.
        Response.Write("<script language='javascript'> { self.close() }</script>")

    End Sub

    ''' <summary>
    ''' This loads the stored hit total into the Shared field so that Sessions_Start increments the
    ''' database value, not a stale in-memory one. If no UserCounter row exists, the total restarts
    ''' at 0.
    ''' </summary>
    Public Sub Applications_Start()

        Dim strConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Server.MapPath("databases/Website.mdb") & ";User ID=Admin;Password="
        Dim strSQL As String = "SELECT NumberOfHits FROM Counters WHERE CounterType = 'UserCounter'"

        ' Create database connection and query
        Dim objConn As New OleDb.OleDbConnection(strConn)
        Dim objCmd As New OleDb.OleDbCommand(strSQL, objConn)
        objCmd.Connection.Open()

        ' Execute the query
        Dim dtrReader As OleDb.OleDbDataReader = objCmd.ExecuteReader()

        ' Set the total number of users
        If dtrReader.Read Then
            ' GetInt32 requires NumberOfHits to be stored as a 32-bit integer column.
            _totalNumberOfUsers = dtrReader.GetInt32(0)
        Else
            _totalNumberOfUsers = 0
        End If

        ' Clean up objects
        dtrReader.Close()
        objCmd.Connection.Close()

    End Sub

    ''' <summary>
    ''' This admits at most one counted user. Response.Redirect(url) ends the response, so a refused
    ''' user never reaches the timeout or the database update below. For an admitted user, a stored
    ''' total of 41 becomes 42 and is written back.
    ''' </summary>
    Public Sub Sessions_Start()
        If _currentNumberOfUsers >= 1 Then
            ' Redirect ends the request here. Session("Counted") is never set, so Button5_Click
            ' will not decrement the counter for this session.
            Response.Redirect("redirect.aspx")
        Else
            ' Increment the current number of users, and the hits written below
            _currentNumberOfUsers = _currentNumberOfUsers + 1
            _totalNumberOfUsers = _totalNumberOfUsers + 1
            ' Only this session gives the slot back
            Session("Counted") = True
        End If


        ' This repeats the one-minute timeout set in Page_Load.
        Session.Timeout = 1

        ' Connection String
        Dim strConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Server.MapPath("databases/Website.mdb") & ";User ID=Admin;Password="

        ' SQL command
        Dim strSQL As String = "UPDATE Counters SET NumberOfHits = " & _totalNumberOfUsers & " WHERE " & _
            "CounterType = 'UserCounter'"
        ' Create Connection
        Dim cnWebsite As New OleDb.OleDbConnection(strConn)

        ' Using the Database
        Dim cmdSQLCommand As New OleDb.OleDbCommand(strSQL, cnWebsite)
        ' Perform Database Transaction
        cmdSQLCommand.Connection.Open()

        ' Execute Query
        cmdSQLCommand.ExecuteNonQuery()

        ' Prevent memory leaks
        cmdSQLCommand.Connection.Close()

    End Sub
End Class
