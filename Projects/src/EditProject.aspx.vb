Option Explicit On 

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Projects.Components

''' <summary>
''' Edit page for one project: it loads the project as XML by Row_ID, fills the text boxes from it,
''' and on a valid postback saves the form through tblProjects, then returns to projectslist.aspx.
''' </summary>
Public Class editproject
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read from the query string on every request; it picks the record that is loaded, the record
    ''' that is updated, and the tasks ShowProjectTasks lists.
    ''' </summary>
    Public Row_ID As String
    Private CookieVal As String
    Private UtilObj As Utility = New Utility()
    Private ProjObj As tblProjects = New tblProjects()
    ''' <summary>
    ''' XML text from GetProjectDetails, queried with XPath paths under /ROOT/tblProjects.
    ''' </summary>
    Private ProjDetails As String
    'public variables to populate the combo boxes with the
    'current selected values
    Public Owner, StatusCode, PriorityCode, DeptCode, CreatedBy As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents valDueDate As System.Web.UI.WebControls.RegularExpressionValidator
    Protected Shadows Title As System.Web.UI.WebControls.TextBox
    Protected WithEvents Description As System.Web.UI.WebControls.TextBox
    Protected WithEvents frmEditProject As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents DueDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents valTitle As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents StartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents valStartDate As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents val2PercentComplete As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents val2StartDate As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents val2DueDate As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents valPercentComplete As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents PercentComplete As System.Web.UI.WebControls.TextBox


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Try
            ' With no ProjTrack_EmpID cookie, reading .Value throws and the catch redirects;
            ' Redirect ends the response, so the rest of the load does not run.
            CookieVal = Request.Cookies("ProjTrack_EmpID").Value
        Catch ex As Exception
            Response.Redirect("firstvisit.aspx")
        End Try

        Row_ID = Request.QueryString("Row_ID").ToString()

        ' The save comes before the details are re-read, so a valid postback redirects away
        ' without fetching the record again.
        If (IsPostBack) Then
            ' The validators are checked here too, as the browser may not have run them.
            Validate()
            If IsValid Then
                '...Update the project details from the form
                UpdateProject()
                '...Go back to the projectslist.aspx page
                Response.Redirect("projectslist.aspx")
            End If
        End If

        'Get the project's details
        ProjDetails = ProjObj.GetProjectDetails(Row_ID)

        ' A postback that failed validation keeps the text that was typed.
        If Not IsPostBack Then
            ' The date boxes take the StartDate1 and DueDate1 attributes, not StartDate or
            ' DueDate.
            Title.Text = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@Title")
            Description.Text = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@Description")
            StartDate.Text = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@StartDate1")
            DueDate.Text = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@DueDate1")
            PercentComplete.Text = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@PercentComplete")
        End If

        ' These values are re-read from the stored record on every load, including a postback that
        ' failed validation, so the combo boxes then show the saved choices rather than the ones
        ' just posted.
        CreatedBy = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@CreatedBy")
        Owner = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@Owner")
        StatusCode = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@StatusCode")
        PriorityCode = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@PriorityCode")
        DeptCode = UtilObj.EvalXPathExpr(ProjDetails, "/ROOT/tblProjects/@DeptCode")

    End Sub

    ''' <summary>
    ''' Gathers the values under @-prefixed keys in a Hashtable; text comes from the server text
    ''' boxes, and the selections come from raw posted form fields.
    ''' </summary>
    Private Sub UpdateProject()
        '...Update the project details from the form
        '1. Add parameters to the hash table
        '2. Pass the hash table object to the tblProjects.UpdateProject() method
        Dim Params As Hashtable = New Hashtable()

        With Params
            .Add("@Row_ID", Row_ID)
            .Add("@Title", Title.Text)
            .Add("@Description", Description.Text)
            .Add("@StartDate", StartDate.Text)
            .Add("@DueDate", DueDate.Text)
            ' Called only after validation passed, so the text is present and is expected to
            ' parse; 100 or more is stored as "100", e.g. 150 becomes "100" while 40 is kept as
            ' typed.
            If Convert.ToInt32(PercentComplete.Text) >= 100 Then
                .Add("@PercentComplete", "100")
            Else
                .Add("@PercentComplete", PercentComplete.Text)
            End If
            ' If the Employees field is posted empty, the owner falls back to "1".
            If Request.Form("Employees") = "" Then
                .Add("@Owner", "1")
            Else
                .Add("@Owner", Request.Form("Employees"))
            End If
            .Add("@StatusCode", Request.Form("StatusCodes"))
            .Add("@DeptCode", Request.Form("Departments"))
            .Add("@PriorityCode", Request.Form("PriorityCodes"))
            ' CreatedBy comes from the posted form field of that name, not from the CreatedBy
            ' value loaded in Page_Load.
            .Add("@CreatedBy", Request.Form("CreatedBy"))
            ' Today's date as month/day/year with no zero padding and no time part.
            .Add("@LastModified", DateTime.Today.Month() & "/" & DateTime.Today.Day() & "/" & DateTime.Today.Year())
        End With

        ProjObj.UpdateProject(Params)
    End Sub

    ''' <summary>
    ''' Writes the HTML straight into the response where it is called, so it belongs in rendering
    ''' code; HTMLCtrlName is passed through, and its default matches the Employees field that
    ''' UpdateProject reads as owner.
    ''' </summary>
    Sub EmployeesComboBox(ByVal SelIndex As String, Optional ByVal HTMLCtrlName As String = "Employees")
        Response.Write(UtilObj.EmployeesComboBox(SelIndex, Server.MapPath("Style/CBEmployees.xsl"), False, HTMLCtrlName))
    End Sub

    ''' <summary>
    ''' Renders the status list with the stored StatusCode preselected, using the CBStatusCodes.xsl
    ''' stylesheet.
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

    ''' <summary>
    ''' Fetches this project's tasks and writes them out after the TaskList.xsl transform.
    ''' </summary>
    Sub ShowProjectTasks()
        Response.Write(UtilObj.ApplyXSL(ProjObj.GetProjectTasks(Row_ID), Server.MapPath("Style/TaskList.xsl")))
    End Sub
End Class
