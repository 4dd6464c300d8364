Imports Projects.Components

Public Class FirstVisit
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    Protected lblResults As System.Web.UI.WebControls.Label
    Protected WithEvents frmSignIn As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents EmailAlias As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSubmit As System.Web.UI.WebControls.Button
    Protected WithEvents valEmailAlias As System.Web.UI.WebControls.RequiredFieldValidator

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "   Handlers    "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If IsPostBack Then
            SetCookieValues()
        End If
    End Sub

#End Region

#Region "   Methods    "

    Private Sub SetCookieValues()
        ' Check if Email is available in database
        Dim EmpID As Int32
        Dim oEmployees As New tblEmployees

        Try
            EmpID = CInt(oEmployees.GetEmpIdFromEmail(EmailAlias.Text))


        Catch
            EmpID = 0

        End Try

        If EmpID > 0 Then
            ' Set Cookie values
            Response.Cookies.Item("ProjTrack_EmpID").Value = CStr(EmpID)
            Response.Cookies.Item("ProjTrack_EmpID").Expires = Date.Today.AddYears(4)

            Response.Cookies.Item("ProjTrack_Email").Value = EmailAlias.Text
            Response.Cookies.Item("ProjTrack_Email").Expires = Date.Today.AddYears(4)

            ' Navigate to 2nd page of the application
            Response.Redirect("default.aspx")
        Else
            ' Email Alias could not be found. Ask user to try again.
            lblResults.Text = "Error: Email alias not found in the database. Try again!"
        End If
    End Sub
#End Region

End Class
