Public Class redeme
	Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

#End Region
	Protected WithEvents Label1 As System.Web.UI.WebControls.Label
	Protected WithEvents Button1 As System.Web.UI.WebControls.Button


	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Me.Page.IsPostBack = False AndAlso Session("Counted") Then
			'decrease the number of users, once, for the session that was counted
			WebForm1._currentNumberOfUsers -= 1
			Session.Remove("Counted")
		End If
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Response.Write("<script language='javascript'> { self.close() }</script>")
	End Sub

End Class
