Imports Projects.Components

Public Class newtask
    Inherits System.Web.UI.Page

    Private CookieVal As String
    Dim UtilObj As Utility = New Utility()


#Region " Web Form Designer Generated Code "

    Protected WithEvents frmNewTask As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected Shadows Title As System.Web.UI.WebControls.TextBox
    Protected WithEvents val2PercentComplete As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents DueDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents Description As System.Web.UI.WebControls.TextBox
    Protected WithEvents valTitle As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents valPercentComplete As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents StartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents valStartDate As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents val2StartDate As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents PercentComplete As System.Web.UI.WebControls.TextBox
    Protected WithEvents valDueDate As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents val2DueDate As System.Web.UI.WebControls.RequiredFieldValidator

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

        ' Read cookies values
        Try
            CookieVal = Request.Cookies("ProjTrack_EmpID").Value
        Catch
            Response.Redirect("firstvisit.aspx")
        End Try

        If IsPostBack Then
            ' The validators are checked here too, as the browser may not have run them.
            Validate()
            If IsValid Then
                AddNewTask()
                Response.Redirect("taskslist.aspx")
            End If
        Else
            'Populate Start/End date controls, with current date values
            StartDate.Text = DateTime.Today.Month & "/" & DateTime.Today.Day & "/" & DateTime.Today.Year
            DueDate.Text = DateTime.Today.AddMonths(1).Month & "/" & DateTime.Today.AddMonths(1).Day & "/" & DateTime.Today.AddMonths(1).Year

        End If

    End Sub

#End Region

#Region " Methods "
    Private Sub AddNewTask()
        ' Instantiate the tblTasks component object. This will be used to 
        ' add a new task

        Dim oTasks As New tblTasks
        Dim aparams As Hashtable = New Hashtable

        With aparams
            .Add("@Title", Title.Text)
            .Add("@Description", Description.Text)

            ' If > 100% don't insert this value. It is a default constraint in the DB
            ' I don't want an error to be generated.
            If Convert.ToInt32(PercentComplete.Text) < 100 Then
                .Add("@PercentComplete", PercentComplete.Text)
            Else
                ' Insert default value 100%
                .Add("@PercentComplete", "100")
            End If

            If Request.Form("Employees") = "" Then

                ' In case no value for Owner is provided, insert default value of 1 for Owner.
                ' 1 - indicates that the Task does not have an Owner. In the tblEmployee 
                ' table there is an entry for EmployeeID=1, with NULL values. That is 
                ' only for the purposes of development and testing.
                ' In a real scenario, ther would be no need for that.
                .Add("@Owner", "1")
            Else
                .Add("@Owner", Request.Form("Employees"))
            End If

            .Add("@StartDate", Request.Form("StartDate"))
            .Add("@DueDate", Request.Form("DueDate"))
            .Add("@ProjectID", Request.Form("Projects"))       'HTML control name
            .Add("@StatusCode", Request.Form("StatusCodes"))       'HTML control name
            .Add("@DeptCode", Request.Form("Departments"))       'HTML control name
            .Add("@PriorityCode", Request.Form("PriorityCodes"))       'HTML control name
            .Add("@CreatedBy", Request.Form("CreatedBy"))
        End With

        ' Insert new Task
        oTasks.InsertTask(aparams)

    End Sub
#End Region

#Region " Control Population Methods "
    ' These methods are used to populate the various controls on the page. Different combo boxes,
    ' textboxes etc. Some default values are selected, and also some corresponding options are
    ' disabled (see the corresponding XSL templates). For example in the case of Tasks or Reports, a previous
    ' action ( from the previous page) will determine the project.

    Public Sub ProjectsComboBox()
        Response.Write(UtilObj.ProjectsComboBox("-1", Server.MapPath("Style/CBProjects.xsl"), False, 85))
    End Sub

    Public Sub EmployeesComboBox(Optional ByVal HTMLCtrlName As String = "Employees")
        Response.Write(UtilObj.EmployeesComboBox(CookieVal, Server.MapPath("Style/CBEmployees.xsl"), False, HTMLCtrlName))
    End Sub

    Public Sub StatusComboBox()
        Response.Write(UtilObj.StatusCodesComboBox("-1", Server.MapPath("Style/CBStatusCodes.xsl"), False))
    End Sub

    Public Sub DeptComboBox()
        Response.Write(UtilObj.DepartmentsComboBox("-1", Server.MapPath("Style/CBDepartments.xsl"), False))
    End Sub

    Public Sub PriorityComboBox()
        Response.Write(UtilObj.PrioritiesComboBox("-1", Server.MapPath("Style/CBPriorityCodes.xsl"), False))
    End Sub

#End Region

End Class
