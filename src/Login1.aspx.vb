Option Strict Off
Imports System.Xml

Public Class Login
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

#End Region

	Protected WithEvents cmdLogin As System.Web.UI.WebControls.Button
	Protected WithEvents txtUser As System.Web.UI.WebControls.TextBox
	Protected WithEvents ErrorMessage As System.Web.UI.WebControls.Label
	Protected WithEvents chkPersistLogin As System.Web.UI.WebControls.CheckBox
	Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
	Protected WithEvents lBAdd As System.Web.UI.WebControls.LinkButton

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'kill the session in 1 min
		If Me.Page.IsPostBack = False Then
			Session.Timeout = 1
		End If
	End Sub

	Private Sub Page_UnLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
		'kill the session
		Session.Abandon()
	End Sub

	Public Sub ProcessLogin(ByVal objSender As Object, ByVal objArgs As System.EventArgs)
		Dim blnLoginOK As Boolean	' This will be set if login is successful.
		Dim blnFormVarsOK As Boolean = True
		Dim strPassword As String	 ' Will be used for manipulating the Password.
		Dim strUserName As String
		Dim strPWord As String
		Dim xmlDoc As XmlDocument
		Dim xmlErr As Exception
		Dim xmlSearchlist As XmlNodeList
		Dim strPhysPath As String

		Dim newNode As XmlElement
		Dim LogDoc As XmlDocument
		Dim LogPath As String
		Dim RootNodeOfLogDoc As XmlNode
		Dim LogData As String

		strPhysPath = Request.PhysicalPath()

		' Creating the a new log doc
		LogDoc = New XmlDocument()
		LogDoc.XmlResolver = Nothing

		' Dynamically getting log.xml's physical path
		LogPath = Left(strPhysPath, InStrRev(strPhysPath, "\") ) & "log.xml"

		' Creating the node with the username of the logged in user
		Try
			newNode = LogDoc.CreateElement(XmlConvert.VerifyNCName(txtUser.Text))
		Catch xmlErr
			'a name that is no xml name can't be logged, nor stored in users.xml
			ErrorMessage.Text = "<b>Invalid username</b> please re-enter..."
			Return
		End Try

		' Loading log.xml to the xml Doc
		LogDoc.Load(LogPath)

		' Getting the root node of the log file
		RootNodeOfLogDoc = LogDoc.LastChild

		' Converting date/time to a string
		LogData = DateTime.Now

		' Setting the log node's inner text to the date/time converted above
		newNode.InnerText = LogData

		' Add the record to the xml log file
		RootNodeOfLogDoc.AppendChild(newNode)

		' Save reflects the new record added to log.xml
		LogDoc.Save(LogPath)

		Dim filepath As String

		'set the file path
		filepath = Left(strPhysPath, InStrRev(strPhysPath, "\") ) & "users.xml"

		' Get the Input variable form the form.
		strUserName = txtUser.Text
		strPWord = txtPassword.Text
		'get a hashed password
		strPassword = GetHashedPass(strPWord)

		'load up the doc for retrieval of variables
		xmlDoc = New XmlDocument()
		xmlDoc.XmlResolver = Nothing
		ErrorMessage.Text = ""
		Try
			'try and load the xml file
			xmlDoc.Load(filepath)
		Catch xmlErr
			'something went wrong, so return the error message
			ErrorMessage.Text = "<b> The XML Document can not be loaded.</b>.<br>" & xmlErr.Message & "<br />" & xmlErr.Source
			Return
		End Try
		'xmlSearchlist is a collection of all nodes that contain the str variable name
		xmlSearchlist = xmlDoc.GetElementsByTagName(strUserName)
		If Not xmlSearchlist Is Nothing Then
			Dim blnUserFound As Boolean = True
			Try
				'fails if the login doesn't exist
				Dim strStoredPass As String = xmlSearchlist(0).FirstChild.Value
			Catch ex As Exception
				ErrorMessage.Text = "<b>Invalid username</b> please re-enter..."
				blnUserFound = False
			End Try
			If blnUserFound = blnFormVarsOK Then
				'compare the hashed password with the stored one
				If strPassword = xmlSearchlist(0).FirstChild.Value Then
					blnLoginOK = True
				Else
					ErrorMessage.Text = "<b>Invalid password</b> please re-enter..."
				End If
			End If
		End If

		If blnLoginOK Then
			SignIn()
		End If
	End Sub

	Function GetHashedPass(ByVal aPassword As String) As String
		Return System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(aPassword, "sha1")
	End Function

	Function SignIn()
		System.Web.Security.FormsAuthentication.RedirectFromLoginPage(txtUser.Text, chkPersistLogin.Checked)
	End Function

End Class
