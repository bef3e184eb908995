Public Class AddLogin
    Inherits System.Web.UI.Page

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

    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUser As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdLogin As System.Web.UI.WebControls.Button
    Protected WithEvents ErrorMessage As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

    End Sub

    Sub ProcessLogin(ByVal objSender As Object, ByVal objArgs As EventArgs)

        Try


            Dim xmlDoc As New Xml.XmlDocument  '''''''''' Name of password database
            Dim stringPath, stringPassword, xmlPath As String

            Dim xmlAddedElement As Xml.XmlElement
            Dim xmlNodes As Xml.XmlNode

            stringPath = Request.PhysicalPath
            xmlPath = Left(stringPath, InStrRev(stringPath, "\")) & "users.xml"    ''''''''''' path name of password database

            xmlAddedElement = xmlDoc.CreateElement(txtUser.Text)
            Xml.XmlConvert.VerifyNCName(txtUser.Text)    ''''''''''' a name that is no xml name would break the database file

            stringPassword = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(txtPassword.Text, "sha1")

            xmlDoc.Load(xmlPath)    ''''''''''''''''''''''' Open database file

            If xmlDoc.GetElementsByTagName(txtUser.Text).Count > 0 Then
                ErrorMessage.Text = " This user already exists!!!"    ''''''''''''''' the login only reads the first entry
                Return
            End If

            xmlNodes = xmlDoc.LastChild

            xmlAddedElement.InnerText = stringPassword

            xmlNodes.AppendChild(xmlAddedElement)

            xmlDoc.Save(xmlPath)


            ErrorMessage.Text = " You have successfully add the new user!!!" ''''''''''''''' output messsage

        Catch exError As Exception

            'Show the error details
            ErrorMessage.Text = exError.Message

        End Try


    End Sub

End Class
