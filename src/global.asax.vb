Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

	'Required by the Component Designer 
	Private components As System.ComponentModel.IContainer

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

	End Sub

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Shared _totalNumberOfUsers As Integer = 0
	Shared _currentNumberOfUsers As Integer = 0

	Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the application is started
	End Sub

	Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the session is started
	End Sub

	Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
		' Fires at the beginning of each request
	End Sub

	Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
		' Fires upon attempting to authenticate the use
	End Sub

	Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when an error occurs
	End Sub

	Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
		' decrease the number of users, if this session was counted and has not given its slot back
		If Session("Counted") Then
			WebForm1._currentNumberOfUsers -= 1
		End If
		' Fires when the session ends
		Session.Abandon()
	End Sub

	Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
		' decrease the number of users
		WebForm1._currentNumberOfUsers -= 1
		' Fires when the application ends
		Session.Abandon()
	End Sub

End Class
