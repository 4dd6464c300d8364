Option Explicit On 

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Projects.Components

''' <summary>
''' Edit page for one task: it loads the task as XML by Row_ID, fills the text boxes and selection
''' values, and on a valid postback saves through tblTasks, then returns to taskslist.aspx.
''' </summary>
Public Class edittask
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Row_ID comes from the query string on every request and names both the task read and the
    ''' task updated.
    ''' </summary>
    Private Row_ID, CookieVal As String
    Private UtilObj As Utility = New Utility()
    Private TaskObj As tblTasks = New tblTasks()
    ''' <summary>
    ''' XML text from GetTaskDetails, queried with XPath paths under /ROOT/tblTasks.
    ''' </summary>
    Private TaskDetails As String
    'public variables to populate the combo boxes with the
    'current selected values
    Public Owner As String
    Public StatusCode As String
    Public PriorityCode As String
    Public DeptCode As String
    Public CreatedBy As String
    ''' <summary>
    ''' The project the stored task belongs to; ProjectsComboBox uses it as the preselected entry.
    ''' </summary>
    Public ProjectID As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents valPercentComplete As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents DueDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents PercentComplete As System.Web.UI.WebControls.TextBox
    Protected Shadows Title As System.Web.UI.WebControls.TextBox
    Protected WithEvents frmEditTask As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Description As System.Web.UI.WebControls.TextBox
    Protected WithEvents val2PercentComplete As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents valTitle As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents StartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents val2DueDate As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents valStartDate As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents val2StartDate As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents valDueDate As System.Web.UI.WebControls.RegularExpressionValidator

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Try
            ' A missing ProjTrack_EmpID cookie makes .Value throw, and the catch sends the visitor
            ' to firstvisit.aspx; Redirect ends the response there.
            CookieVal = Request.Cookies("ProjTrack_EmpID").Value
        Catch ex As Exception
            Response.Redirect("firstvisit.aspx")
        End Try

        Row_ID = Request.QueryString("Row_ID").ToString()

        ' Saving happens before the details are fetched, so a valid postback leaves the page
        ' without reading the task again.
        If (IsPostBack) Then
            ' The validators are checked here too, as the browser may not have run them.
            Validate()
            ' When validation fails, the code falls through and the page is rendered again with
            ' the validators' messages.
            If IsValid Then
                '...Update the task details from the form
                UpdateTask()
                '...Go back to the taskslist.aspx page
                Response.Redirect("taskslist.aspx")
            End If
        End If

        'Get the task's details
        TaskDetails = TaskObj.GetTaskDetails(Row_ID)

        ' A postback that failed validation keeps the text that was typed.
        If Not IsPostBack Then
            ' The boxes are only filled on the first request, so a failed postback keeps what the
            ' user typed; the dates come from StartDate1 and DueDate1.
            Title.Text = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@Title")
            Description.Text = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@Description")
            StartDate.Text = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@StartDate1")
            DueDate.Text = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@DueDate1")
            PercentComplete.Text = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@PercentComplete")
        End If

        ' These are set on every load, even after a failed postback, so the selection lists go
        ' back to the stored values and not the posted ones.
        CreatedBy = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@CreatedBy")
        Owner = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@Owner")
        StatusCode = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@StatusCode")
        PriorityCode = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@PriorityCode")
        DeptCode = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@DeptCode")

        ProjectID = UtilObj.EvalXPathExpr(TaskDetails, "/ROOT/tblTasks/@ProjectID")

    End Sub

    ''' <summary>
    ''' Puts the form values under @-prefixed keys in a Hashtable for tblTasks.UpdateTask; text
    ''' comes from the server text boxes, and the selections and project come from raw posted
    ''' fields.
    ''' </summary>
    Private Sub UpdateTask()
        '...Update the task details from the form
        '1. Add parameters to the hash table
        '2. Pass the hash table object to the tblTasks.UpdateTask() method
        Dim Params As Hashtable = New Hashtable()

        With Params
            .Add("@Row_ID", Row_ID)
            ' The project is taken from the posted Projects field, so moving the task to another
            ' project depends on that field being posted.
            .Add("@ProjectID", Request.Form("Projects"))
            .Add("@Title", Title.Text)
            .Add("@Description", Description.Text)
            .Add("@StartDate", StartDate.Text)
            .Add("@DueDate", DueDate.Text)
            ' Validation has passed before this runs, so the text is present and is expected to
            ' convert; 100 or more is clamped to "100", e.g. 120 gives "100" and 75 stays "75".
            If Convert.ToInt32(PercentComplete.Text) >= 100 Then
                .Add("@PercentComplete", "100")
            Else
                .Add("@PercentComplete", PercentComplete.Text)
            End If
            ' An empty Employees value falls back to owner "1".
            If Request.Form("Employees") = "" Then
                .Add("@Owner", "1")
            Else
                .Add("@Owner", Request.Form("Employees"))
            End If
            .Add("@StatusCode", Request.Form("StatusCodes"))
            .Add("@DeptCode", Request.Form("Departments"))
            .Add("@PriorityCode", Request.Form("PriorityCodes"))
            ' CreatedBy comes from the posted form field, not from the CreatedBy value read from
            ' the stored task.
            .Add("@CreatedBy", Request.Form("CreatedBy"))
            ' Today's date as month/day/year with no zero padding and no time.
            .Add("@LastModified", DateTime.Today.Month() & "/" & DateTime.Today.Day() & "/" & DateTime.Today.Year())
        End With

        TaskObj.UpdateTask(Params)
    End Sub

    Sub ProjectsComboBox()
        ' Writes the project list into the response with ProjectID preselected; the literal "30"
        ' is passed through to UtilObj unchanged.
        Response.Write(UtilObj.ProjectsComboBox(ProjectID, Server.MapPath("Style/CBProjects.xsl"), False, "30"))
    End Sub

    ''' <summary>
    ''' HTMLCtrlName is passed through, and its default matches the Employees field that UpdateTask
    ''' reads as owner.
    ''' </summary>
    Sub EmployeesComboBox(ByVal SelIndex As String, Optional ByVal HTMLCtrlName As String = "Employees")
        Response.Write(UtilObj.EmployeesComboBox(SelIndex, Server.MapPath("Style/CBEmployees.xsl"), False, HTMLCtrlName))
    End Sub

    ''' <summary>
    ''' Each of these list writers preselects the value loaded in Page_Load, so they give the stored
    ''' choice only when called after the load has run.
    ''' </summary>
    Sub StatusComboBox()
        Response.Write(UtilObj.StatusCodesComboBox(StatusCode, Server.MapPath("Style/CBStatusCodes.xsl"), False))
    End Sub

    Sub DeptComboBox()
        Response.Write(UtilObj.DepartmentsComboBox(DeptCode, Server.MapPath("Style/CBDepartments.xsl"), False))
    End Sub

    Sub PriorityComboBox()
        Response.Write(UtilObj.PrioritiesComboBox(PriorityCode, Server.MapPath("Style/CBPriorityCodes.xsl"), False))
    End Sub

End Class
