Imports Projects.Components
Imports System.Web.UI

''' <summary>
''' Page listing tasks, narrowed by the employee's stored task filter and by an optional ProjectID
''' query-string value. The flow matches ProjectsList, with an extra Project column and filter.
''' </summary>
Public Class TasksList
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

    ''' <summary>
    ''' Filter* fields hold an ID as integer text, or " " when unset; *Cond fields hold the matching
    ''' " AND ... = id" fragment or " ". GetTaskListTemplate needs InitializeFilterMemberVars to
    ''' have set them first.
    ''' </summary>
    Private FilterPriority As String
    Private FilterPriorityCond As String
    Private FilterStatus As String
    Private FilterStatusCond As String
    Private FilterDepartment As String
    Private FilterDepartmentCond As String
    Private FilterOwner As String
    Private FilterOwnerCond As String
    Private FilterProject As String
    Private FilterProjectCond As String

    Private UtilObj As New Utility

    Private EmpID As String

    ''' <summary>
    ''' Project taken from the query string, as integer text or empty, plus its SQL fragment or " ".
    ''' Set in Page_Load on every request.
    ''' </summary>
    Private ParamProjectID As String
    Private ParamProjectIDCond As String

    ''' <summary>
    ''' The cookie and the optional ProjectID are read before any postback handling, since the saved
    ''' filter and the later query both rely on them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            EmpID = Request.Cookies("ProjTrack_EmpID").Value
        Catch
            Response.Redirect("firstvisit.aspx")
        End Try

        Try
            ' Without a ProjectID parameter QueryString returns Nothing and ToString throws; the
            ' Catch turns that into no condition. E.g. ?ProjectID=12 gives " AND
            ' tblProjects.Row_ID = 12", while ?ProjectID=x gives "" and " ".
            ParamProjectID = SafeID(Request.QueryString("ProjectID").ToString())
            If ParamProjectID = "" Then
                ParamProjectIDCond = " "
            Else
                ParamProjectIDCond = " AND tblProjects.Row_ID = " + ParamProjectID
            End If
        Catch
            ParamProjectID = ""
            ParamProjectIDCond = " "
        End Try

        ' On a postback the query-string project is dropped, so only the newly posted filter
        ' decides the list and the project box.
        If IsPostBack Then
            ParamProjectID = ""
            ParamProjectIDCond = " "

            UpdateFilterSettings()
        End If
    End Sub


    ''' <summary>
    ''' Returns Integer text or empty: "007" gives "7", while "abc", Nothing or an overflowing
    ''' number give "".
    ''' </summary>
    Private Function SafeID(ByVal Value As String) As String
        Dim Number As Integer
        If Integer.TryParse(Value, Number) Then
            Return Number.ToString()
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Saves the five posted choices, project included, into TaskFilterCriteria, updating the
    ''' existing preference row when a Row_ID is found and inserting one otherwise.
    ''' </summary>
    Private Sub UpdateFilterSettings()
        Dim myTblEmployees As New tblEmployees
        Dim sTaskFiltering As String
        Dim sUpdateGramTemplate As String
        Dim EmpPrefsID As String

        EmpPrefsID = UtilObj.EvalXPathExpr(myTblEmployees.GetEmpPrefs(EmpID), "//tblEmpPreferences/@Row_ID")

        If EmpPrefsID.Length > 0 Then
            sUpdateGramTemplate = "<updg:before><tblEmpPreferences Row_ID='" & EmpPrefsID & "'/></updg:before>"
        End If

        ' The filter is stored as escaped XML text inside one attribute; after parsing it reads
        ' "<Filter><FilterProject>5</FilterProject>...", which InitializeFilterMemberVars parses
        ' again. An unselected or non-numeric choice becomes an empty element.
        sTaskFiltering = "<ROOT xmlns:updg='urn:schemas-microsoft-com:xml-updategram'><updg:sync >" + sUpdateGramTemplate + _
            "<updg:after ><tblEmpPreferences EmpID='" + System.Security.SecurityElement.Escape(EmpID) + "' " + _
            "TaskFilterCriteria='&lt;Filter>&lt;FilterProject>" + SafeID(Request.Form("Projects")) + "&lt;/FilterProject>" + _
            "&lt;FilterPriority>" + SafeID(Request.Form("PriorityCodes")) + "&lt;/FilterPriority>" + _
            "&lt;FilterStatus>" + SafeID(Request.Form("StatusCodes")) + "&lt;/FilterStatus>" + _
            "&lt;FilterDepartment>" + SafeID(Request.Form("Departments")) + "&lt;/FilterDepartment>" + _
            "&lt;FilterOwner>" + SafeID(Request.Form("Employees")) + "&lt;/FilterOwner>&lt;/Filter>' /></updg:after></updg:sync></ROOT>"

        Dim DB As New DBAcess
        DB.ExecuteTemplate(sTaskFiltering)
    End Sub


    ''' <summary>
    ''' Unlike ProjectsList, the five checks sit inside the branch for a found filter, so the
    ''' no-filter branch needs no early Return.
    ''' </summary>
    Private Sub InitializeFilterMemberVars(ByVal EmpPrefs As String)

        Dim FilterCriteria As String = UtilObj.EvalXPathExpr(EmpPrefs, "/ROOT/tblEmpPreferences/@TaskFilterCriteria")
        If FilterCriteria <> "" Then
            With UtilObj
                ' Stored values pass through SafeID again, so only integer text can build a
                ' condition.
                FilterProject = SafeID(.EvalXPathExpr(FilterCriteria, "/Filter/FilterProject"))
                FilterPriority = SafeID(.EvalXPathExpr(FilterCriteria, "/Filter/FilterPriority"))
                FilterStatus = SafeID(.EvalXPathExpr(FilterCriteria, "/Filter/FilterStatus"))
                FilterDepartment = SafeID(.EvalXPathExpr(FilterCriteria, "/Filter/FilterDepartment"))
                FilterOwner = SafeID(.EvalXPathExpr(FilterCriteria, "/Filter/FilterOwner"))
            End With

            ' E.g. a stored <FilterProject>5</FilterProject> gives " AND tblProjects.Row_ID = 5";
            ' an empty element leaves FilterProject and its condition as " ".
            If FilterProject = "" Then
                FilterProject = " "
                FilterProjectCond = " "
            Else
                FilterProjectCond = " AND tblProjects.Row_ID = " + FilterProject
            End If


            If FilterPriority = "" Then
                FilterPriority = " "
                FilterPriorityCond = " "
            Else
                FilterPriorityCond = " AND tblPriorityCodes.Row_ID =  " + FilterPriority
            End If

            If FilterStatus = "" Then
                FilterStatus = " "
                FilterStatusCond = " "
            Else
                FilterStatusCond = " AND tblStatusCodes.Row_ID =  " + FilterStatus
            End If

            If FilterDepartment = "" Then
                FilterDepartment = " "
                FilterDepartmentCond = " "
            Else
                FilterDepartmentCond = " AND tblDepartments.Row_ID =  " + FilterDepartment
            End If

            If FilterOwner = "" Then
                FilterOwner = " "
                FilterOwnerCond = " "
            Else
                FilterOwnerCond = " AND tblEmployees.Row_ID =  " + FilterOwner
            End If
        Else
            'First time - no stored filter found
            FilterProject = " " : FilterProjectCond = " "
            FilterPriority = " " : FilterPriorityCond = " "
            FilterStatus = " " : FilterStatusCond = " "
            FilterDepartment = " " : FilterDepartmentCond = " "
            FilterOwner = " " : FilterOwnerCond = " "
        End If
    End Sub


    ''' <summary>
    ''' Writes the task table: a header row, the task rows produced by TaskList.xsl from the query
    ''' result, then a filter row with combo boxes and a submit button that posts back to Page_Load.
    ''' </summary>
    Public Sub BuildTasksList()
        Dim myTblEmployees As New tblEmployees
        Dim DB As New DBAcess
        Dim EmpPrefs As String
        EmpPrefs = myTblEmployees.GetEmpPrefs(EmpID)

        ' Must run before GetTaskListTemplate and the combo boxes, which read the fields it sets.
        InitializeFilterMemberVars(EmpPrefs)

        '-------------------------------------------------------------------------
        With Response
            'Table Header

            .Write("<table border='0' cellPadding='3' cellSpacing='1' width='100%' bgcolor='#003366'>")

            ' Nine header columns. The filter row lines up with them: the label, the owner box,
            ' two blanks, then Status, Priority, Project and Department boxes, and the button
            ' under % Complete.
            .Write("<tr class='tablehead'>")
            .Write("<td valign='top' ><b>Title</b></td>")
            .Write("<td valign='top' ><b>Owner</b></td>")

            .Write("<td valign='top' ><b>Start</b></td>")
            .Write("<td valign='top' ><b>Due</b></td>")

            .Write("<td valign='top' ><b>Status</b></td>")
            .Write("<td valign='top' ><b>Priority</b></td>")
            .Write("<td width='120' valign='top' ><b>Project</b></td>")
            .Write("<td valign='top' ><b>Department</b></td>")
            .Write("<td valign='top' ><b>% Complete</b></td>")

            .Write("</tr>")
            '---------------------------------------------------------------

            'Write Task List based on template

            .Write(UtilObj.ApplyXSL(DB.ExecuteTemplate(GetTaskListTemplate(EmpPrefs)), Server.MapPath("Style/TaskList.xsl")))

            '--------------------------------------------------------------
            'Filter Controls

            .Write("<tr class='tablehead'>")
            .Write("<td valign='top' align='right'><b>Filter:</b></td>")
            .Write("<td valign='top' >" + UtilObj.EmployeesComboBox(FilterOwner, Server.MapPath("Style/CBEmployees.xsl"), True, "Employees") + "</td>")
            .Write("<td valign='top' >&nbsp;</td>")
            .Write("<td valign='top' >&nbsp;</td>")
            .Write("<td valign='top' >" + UtilObj.StatusCodesComboBox(FilterStatus, Server.MapPath("Style/CBStatusCodes.xsl"), True) + "</td>")
            .Write("<td valign='top' >" + UtilObj.PrioritiesComboBox(FilterPriority, Server.MapPath("Style/CBPriorityCodes.xsl"), True) + "</td>")
            ' When a ProjectID came in the query string, the project box preselects it in place of
            ' the stored project, so the form shows the project the list is limited to.
            If ParamProjectID = "" Then
                .Write("<td width='120' valign='top' >" + UtilObj.ProjectsComboBox(FilterProject, Server.MapPath("Style/CBProjects.xsl"), True, 10) + "</td>")
            Else
                .Write("<td width='120' valign='top' >" + UtilObj.ProjectsComboBox(ParamProjectID, Server.MapPath("Style/CBProjects.xsl"), True, 10) + "</td>")
            End If
            .Write("<td valign='top' >" + UtilObj.DepartmentsComboBox(FilterDepartment, Server.MapPath("Style/CBDepartments.xsl"), True) + "</td>")
            .Write("<td valign='top' width='120'><b><input type='submit' value=' Apply Filter '/></b></td>")
            .Write("</tr>")

            .Write("</table>")

        End With
    End Sub


    ''' <summary>
    ''' Builds the SQLXML task query from the preferences, the query-string condition and the stored
    ''' filter conditions.
    ''' </summary>
    Private Function GetTaskListTemplate(ByVal EmpPrefs As String) As String
        Dim ShowArchievedTasks As String
        Dim ShowCancelledTasks As String
        Dim SortOn As String

        With UtilObj
            ShowArchievedTasks = .EvalXPathExpr(EmpPrefs, "/ROOT/tblEmpPreferences/@ShowArchievedTasks")
            ShowCancelledTasks = .EvalXPathExpr(EmpPrefs, "/ROOT/tblEmpPreferences/@ShowCancelledTasks")
            SortOn = .EvalXPathExpr(EmpPrefs, "/ROOT/tblEmpPreferences/@TasksSortOn")
        End With

        ' A missing or "0" preference hides tasks with status code 6; any other stored value shows
        ' them. Code 8 below follows the same rule.
        If (ShowArchievedTasks = "0" Or ShowArchievedTasks = "") Then
            ShowArchievedTasks = " AND tblTasks.StatusCode != 6 "
        Else
            ShowArchievedTasks = " "
        End If

        If (ShowCancelledTasks = "0" Or ShowCancelledTasks = "") Then
            ShowCancelledTasks = " AND tblTasks.StatusCode != 8 "
        Else
            ShowCancelledTasks = " "
        End If

        ' Sort text is used only when it is made of word characters, dots, white space and commas,
        ' e.g. "tblTasks.DueDate DESC"; anything else falls back to sorting by task title.
        If SortOn = "" OrElse Not System.Text.RegularExpressions.Regex.IsMatch(SortOn, "^[\w\.\s,]+$") Then
            SortOn = " ORDER BY tblTasks.Title ASC "
        Else
            SortOn = " ORDER BY  " + SortOn
        End If


        ' ParamProjectIDCond and FilterProjectCond are both ANDed, so when both are set a task
        ' must match each; two different IDs return no rows. Tasks whose project is missing still
        ' appear through the LEFT OUTER JOIN, unless a project condition is set. FOR XML RAW
        ' returns one row element per task.
        Return "<ROOT xmlns:sql='urn:schemas-microsoft-com:xml-sql'>" + _
            "<sql:query>" + _
            "SELECT " + _
            "tblTasks.Row_ID, " + _
            "tblTasks.Title, " + _
            "tblTasks.Owner, " + _
            "CONVERT(varchar(10), tblTasks.StartDate, 1) as StartDate, " + _
            "CONVERT(varchar(10), tblTasks.DueDate, 1) as DueDate, " + _
            "tblTasks.PercentComplete, " + _
            "tblStatusCodes.StatusText, " + _
            "tblPriorityCodes.PriorityCode as Priority, " + _
            "tblEmployees.EmailAlias, " + _
            "tblDepartments.DeptName, " + _
            "tblProjects.Title as ProjTitle " + _
            "FROM " + _
            "tblTasks LEFT OUTER JOIN  tblProjects ON tblTasks.ProjectID = tblProjects.Row_ID LEFT OUTER JOIN   tblStatusCodes ON tblTasks.StatusCode = tblStatusCodes.Row_ID LEFT OUTER JOIN   tblPriorityCodes ON tblTasks.PriorityCode = tblPriorityCodes.Row_ID LEFT OUTER JOIN   tblEmployees ON tblTasks.Owner = tblEmployees.Row_ID LEFT OUTER JOIN   tblDepartments ON tblTasks.DeptCode = tblDepartments.Row_ID WHERE 1 = 1  " + _
            ParamProjectIDCond + FilterProjectCond + FilterPriorityCond + FilterStatusCond + FilterDepartmentCond + FilterOwnerCond + _
            ShowArchievedTasks + _
            ShowCancelledTasks + _
            SortOn + _
            " FOR XML RAW </sql:query></ROOT>"
    End Function

End Class
