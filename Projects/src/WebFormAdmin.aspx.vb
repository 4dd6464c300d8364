''' <summary>
''' Admin page for four lookup tables, chosen per request by the ID query value.
''' </summary>
Public Class admin
  Inherits System.Web.UI.Page
  Protected WithEvents frmTblList As System.Web.UI.HtmlControls.HtmlForm
  Protected WithEvents lblTableName As System.Web.UI.WebControls.Label

  ''' <summary>
  ''' Table selector: 1 employees, 2 departments, 3 status codes, 4 priority codes. It is read
  ''' again from the query string on every request, so each postback works on the table named in
  ''' the URL.
  ''' </summary>
  Dim ParamQueryString As Integer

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
  ''' Page_Load runs before the grid and button events of a postback, so it hides the editing
  ''' controls and binds the list first; the handlers then show only the controls they need and
  ''' rebind after changing data. A submit leaves the form to its handler, to be validated.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Put user code to initialize the page here


    ' Set a parameter in a query string variables that provided is used
    ' to determine which database table to work with
    Try

      ' A missing or unknown ID is taken as 1, and a non-numeric or too-large ID throws and is
      ' caught as 1. Example: ?ID=3 gives status codes, ?ID=abc gives employees.
      ParamQueryString = Convert.ToInt32(Request.QueryString("ID"))
      If ParamQueryString < 1 Or ParamQueryString > 4 Then ParamQueryString = 1

    Catch

      ParamQueryString = 1

    End Try

    ' Hide the editing controls, unless a submit posted them: hidden validators pass, so the
    ' form stays as it was until the submit's handler has checked it.
    If Request.Form(btnAddSubmit.UniqueID) = "" And Request.Form(btnUpdateSubmit.UniqueID) = "" Then HideEditingControls()

    ' The grid is bound on every request, including postbacks.
    ListTableRecords()

  End Sub

  Private Sub HideEditingControls()
    ' Hides the editing controls on webFormAdmin. These controls are
    ' displayed when admins click on LinkButtons to add new records to
    ' the tables or to edit existing records.

    lblFN.Visible = False
    lblLN.Visible = False
    lblEA.Visible = False
    lblDC.Visible = False
    txtFirstName.Visible = False
    txtLastName.Visible = False
    txtDeptCode.Visible = False
    txtEmailAlias.Visible = False
    btnAddSubmit.Visible = False
    btnUpdateSubmit.Visible = False
    lblForSingleFieldTable.Visible = False
    txtForSingleFieldTable.Visible = False
    ValForSingleFieldTable.Visible = False
    ValDeptCode.Visible = False
    ValEmail.Visible = False
    ValFirstName.Visible = False
    lblSubmitMessage.Visible = False

  End Sub

  ''' <summary>
  ''' Any value other than 2 to 4 lists employees, matching the fallback of 1 in Page_Load.
  ''' </summary>
  Public Sub ListTableRecords()

    ' Figures out which table the admin wants to work with
    Select Case ParamQueryString

      Case 1
        EmployeesList()

      Case 2
        DepartmentsList()

      Case 3
        StatusCodesList()

      Case 4
        PriorityCodesList()

      Case Else
        EmployeesList()

    End Select

  End Sub

  ''' <summary>
  ''' TableData is XML text whose schema the DataSet infers. With no DataMember set, the grid
  ''' shows the first table.
  ''' </summary>
  Private Sub ShowTableList(ByVal TableData As String)
    ' Shows either the first name or the status text or the
    ' department name or the priority code, depending on which table has been
    ' selected by the admin.

    Dim stringReader As System.IO.StringReader
    stringReader = New System.IO.StringReader(TableData)
    Dim ds As New DataSet()
    ds.ReadXml(stringReader)

    ' Do rows exist?
    If ds.Tables.Count > 0 Then
      TableListGrid.DataSource = ds
      TableListGrid.DataBind()
      ' Row_ID must be a column of the XML, because delete, edit and update read its values back
      ' through DataKeys.
      TableListGrid.DataKeyField = "Row_ID"
      TableListGrid.Visible = True
    Else
      TableListGrid.Visible = False
    End If

  End Sub

  Private Sub EmployeesList()

    ' Displays names of all current employees in the database

    lblTableName.Text = "Employees"

    Dim objEmp As New Components.tblEmployees()

    ShowTableList(objEmp.GetAllEmployeesVerbose)

  End Sub

  Private Sub DepartmentsList()

    ' Displays all department names in the database

    lblTableName.Text = "Departments"

    Dim objDept As New Components.tblDepartments()

    ShowTableList(objDept.GetAllDepartments())

  End Sub

  Private Sub StatusCodesList()

    ' Displays all status codes like open, in development, closed...
    ' in the database.

    lblTableName.Text = "Status Codes"

    Dim objStat As New Components.tblStatusCodes()

    ShowTableList(objStat.GetAllStatusCodes())

  End Sub

  Private Sub PriorityCodesList()

    ' Displays all priority codes, for example averages, critical etc
    ' in the database.

    lblTableName.Text = "Priority Codes"

    Dim objPrior As New Components.tblPriorityCodes()

    ShowTableList(objPrior.GetAllPriorityCodes)
  End Sub

#Region " Delete a record from a table "

  ''' <summary>
  ''' Page_Load takes any other ID as 1, so a row is removed from the table that the grid lists.
  ''' </summary>
  Private Sub TableListGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles TableListGrid.DeleteCommand
    ' Identifies a record to be deleted from a table

    Dim row_id As Integer

    ' DataKeys is indexed by the item's position in the grid, not by the database key.
    row_id = TableListGrid.DataKeys.Item(e.Item.ItemIndex)

    ' Figures out which table the admin wants to delete records from
    Select Case ParamQueryString

      Case 1

        Dim objEmp As New Components.tblEmployees

        objEmp.Delete(row_id)

      Case 2

        Dim objDept As New Components.tblDepartments

        objDept.Delete(row_id)

      Case 3

        Dim objStat As New Components.tblStatusCodes

        objStat.Delete(row_id)

      Case 4

        Dim objPrior As New Components.tblPriorityCodes

        objPrior.Delete(row_id)

    End Select

    ' Page_Load bound the grid before this delete, so it is bound again to drop the removed row.
    ListTableRecords()

  End Sub

#End Region

  ''' <summary>
  ''' Page_Load has already hidden every editing control, so only the selected table's controls
  ''' become visible here.
  ''' </summary>
  Private Sub TableListGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableListGrid.SelectedIndexChanged
    ' Allows editing of records for employees, statuscodes, prioritycodes or departmentnames

    Dim row_id As String

    ' row_id is kept as a String and passed as such to the detail lookups.
    row_id = TableListGrid.DataKeys.Item(TableListGrid.SelectedIndex)

    ' In order to accomplish the goal of updating a record, we first need to retrieve it
    ' from the database. The Utility.EvalXpathExpr method takes the XML string (which represents
    ' the record retrievable using row_id) and a xpath expression to find required information
    ' within the XML string.

    Dim objUtility As New Components.Utility
    Dim details As String

    ' Figures out which table the admin wants to edit
    Select Case ParamQueryString

      Case 1

        AllowEmployeeAddEdit()

        Dim objEmp As New Components.tblEmployees()

        details = objEmp.GetEmpDetailsByID(row_id)

        ' EvalXPathExpr reads attributes, so the detail XML must carry each field as an
        ' attribute of a tblEmployees element.
        txtDeptCode.Text = objUtility.EvalXPathExpr(details, "//tblEmployees/@DeptCode")
        txtFirstName.Text = objUtility.EvalXPathExpr(details, "//tblEmployees/@FirstName")
        txtLastName.Text = objUtility.EvalXPathExpr(details, "//tblEmployees/@LastName")
        txtEmailAlias.Text = objUtility.EvalXPathExpr(details, "//tblEmployees/@EmailAlias")

      Case 2

        AllowDeptAddEdit()

        Dim objDept As New Components.tblDepartments

        details = objDept.GetDeptByID(row_id)

        txtForSingleFieldTable.Text = objUtility.EvalXPathExpr(details, "//tblDepartments/@DeptName")

      Case 3

        AllowSCAddEdit()

        Dim objStat As New Components.tblStatusCodes

        details = objStat.GetSCDetailsByID(row_id)

        txtForSingleFieldTable.Text = objUtility.EvalXPathExpr(details, "//tblStatusCodes/@StatusText")

      Case 4

        AllowPCAddEdit()

        Dim objPrior As New Components.tblPriorityCodes

        details = objPrior.GetPCDetailsByID(row_id)

        txtForSingleFieldTable.Text = objUtility.EvalXPathExpr(details, "//tblPriorityCodes/@PriorityCode")

    End Select

    ' Only the update button is shown; the add button stays hidden from Page_Load, so the submit
    ' matches the edit mode.
    btnUpdateSubmit.Visible = True
    lblSubmitMessage.Visible = True

  End Sub

  ''' <summary>
  ''' The text boxes keep their values across postbacks, so they are cleared first or a record
  ''' loaded for editing would appear in the add form.
  ''' </summary>
  Private Sub linkbtnAddNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles linkbtnAddNew.Click
    ' Show the editing controls

    txtDeptCode.Text = ""
    txtEmailAlias.Text = ""
    txtFirstName.Text = ""
    txtForSingleFieldTable.Text = ""
    txtLastName.Text = ""

    ' Figures out which table the admin wants to work with
    Select Case ParamQueryString

      Case 1

        AllowEmployeeAddEdit()

      Case 2

        AllowDeptAddEdit()

      Case 3

        AllowSCAddEdit()

      Case 4

        AllowPCAddEdit()

    End Select

    ' Only the add button is shown, so the submit runs an insert rather than an update.
    btnAddSubmit.Visible = True
    lblSubmitMessage.Visible = True

  End Sub

  Private Sub AllowEmployeeAddEdit()
    ' Display the controls for adding or editing Employees

    ValDeptCode.Visible = True
    ValEmail.Visible = True
    ValFirstName.Visible = True

    lblFN.Visible = True
    txtFirstName.Visible = True
    txtFirstName.ToolTip = "Enter Employee First Name Here"

    lblLN.Visible = True
    txtLastName.Visible = True
    txtLastName.ToolTip = "Enter Employee Last Name Here"

    lblEA.Visible = True
    txtEmailAlias.Visible = True
    txtEmailAlias.ToolTip = "Enter Employee Email Alias Here"

    lblDC.Visible = True
    txtDeptCode.Visible = True
    txtDeptCode.ToolTip = "Enter Department Code Here"

  End Sub

  ''' <summary>
  ''' The department, status and priority editors share one text box and validator; only the
  ''' label, length and tooltip differ.
  ''' </summary>
  Private Sub AllowDeptAddEdit()
    ' Allows editing/adding Departments

    ValForSingleFieldTable.Visible = True

    lblForSingleFieldTable.Text = "Department Name: "
    lblForSingleFieldTable.Visible = True

    txtForSingleFieldTable.Visible = True
    ' MaxLength limits typing in the browser only; the server does not enforce it.
    txtForSingleFieldTable.MaxLength = 100
    txtForSingleFieldTable.ToolTip = "Enter Department Name Here"

  End Sub

  Private Sub AllowSCAddEdit()
    ' Display controls necessary for editing or for adding
    ' new Status Codes

    ValForSingleFieldTable.Visible = True

    lblForSingleFieldTable.Text = "Status Text: "
    lblForSingleFieldTable.Visible = True

    txtForSingleFieldTable.Visible = True
    txtForSingleFieldTable.MaxLength = 50
    txtForSingleFieldTable.ToolTip = "Enter Status Text Here"

  End Sub

  Private Sub AllowPCAddEdit()
    ' Display controls necessary for editing or for
    ' adding new Priority Codes
    ValForSingleFieldTable.Visible = True

    lblForSingleFieldTable.Text = "Priority Code: "
    lblForSingleFieldTable.Visible = True

    txtForSingleFieldTable.Visible = True
    txtForSingleFieldTable.MaxLength = 50
    txtForSingleFieldTable.ToolTip = "Enter Priority Code Here"

  End Sub

  Private Sub InsertDepartment()
    ' Insert a new Department Name to the tblDepartments table

    Dim objDept As New Components.tblDepartments()
    Dim info As New Hashtable

    info.Add("@DeptName", txtForSingleFieldTable.Text)

    objDept.Insert(info)

    ' The box is cleared because it keeps its text across postbacks and would show the old value
    ' when the form is next opened.
    txtForSingleFieldTable.Text = ""

  End Sub

  Private Sub InsertStatusCode()
    ' Insert a new status in the tblStatusCodes table

    Dim objStatus As New Components.tblStatusCodes()
    Dim info As New Hashtable

    info.Add("@StatusText", txtForSingleFieldTable.Text)

    objStatus.Insert(info)

    txtForSingleFieldTable.Text = ""

  End Sub

  Private Sub InsertPriorityCode()
    ' Insert a new priority code in the tblPriorityCodes table

    Dim objPriority As New Components.tblPriorityCodes()
    Dim info As New Hashtable

    info.Add("@PriorityCode", txtForSingleFieldTable.Text)

    objPriority.Insert(info)

    txtForSingleFieldTable.Text = ""

  End Sub

  Private Sub InsertEmployee()
    ' Insert a new employee record to the tblEmployees table

    Dim objEmp As New Components.tblEmployees()
    Dim info As New Hashtable

    info.Add("@FirstName", txtFirstName.Text)
    info.Add("@LastName", txtLastName.Text)
    info.Add("@EmailAlias", txtEmailAlias.Text)
    info.Add("@DeptCode", txtDeptCode.Text)

    objEmp.Insert(info)

    txtFirstName.Text = ""
    txtLastName.Text = ""
    txtDeptCode.Text = ""
    txtEmailAlias.Text = ""

  End Sub

  Private Sub UpdateDepartment()
    ' Updates the a department name in the tblDepartments

    Dim objDept As New Components.tblDepartments()
    Dim info As New Hashtable

    ' The selection made when the row was picked must still be in place when the update posts
    ' back; with no selection SelectedIndex is -1.
    info.Add("@Row_ID", TableListGrid.DataKeys.Item(TableListGrid.SelectedIndex))
    info.Add("@DeptName", txtForSingleFieldTable.Text)

    objDept.Update(info)

    txtForSingleFieldTable.Text = ""

  End Sub

  Private Sub UpdateStatusCode()
    ' Updates a status in the tblStatusCodes table

    Dim objStatus As New Components.tblStatusCodes()
    Dim info As New Hashtable

    info.Add("@Row_ID", TableListGrid.DataKeys.Item(TableListGrid.SelectedIndex))
    info.Add("@StatusText", txtForSingleFieldTable.Text)

    objStatus.Update(info)

    txtForSingleFieldTable.Text = ""

  End Sub

  Private Sub UpdatePriorityCode()
    ' Updates a priority code in the tblPriorityCodes table

    Dim objPriority As New Components.tblPriorityCodes
    Dim info As New Hashtable

    info.Add("@Row_ID", TableListGrid.DataKeys.Item(TableListGrid.SelectedIndex))
    info.Add("@PriorityCode", txtForSingleFieldTable.Text)

    objPriority.Update(info)

    txtForSingleFieldTable.Text = ""

  End Sub

  Private Sub UpdateEmployee()
    'Updates the records in the tblEmployees table

    Dim objEmp As New Components.tblEmployees
    Dim info As New Hashtable

    info.Add("@Row_ID", TableListGrid.DataKeys.Item(TableListGrid.SelectedIndex))
    info.Add("@FirstName", txtFirstName.Text)
    info.Add("@LastName", txtLastName.Text)
    info.Add("@EmailAlias", txtEmailAlias.Text)
    info.Add("@DeptCode", txtDeptCode.Text)

    objEmp.Update(info)

    txtFirstName.Text = ""
    txtLastName.Text = ""
    txtDeptCode.Text = ""
    txtEmailAlias.Text = ""

  End Sub

  ''' <summary>
  ''' Inserts into the listed table. The grid is bound again afterwards so the new row appears.
  ''' </summary>
  Private Sub btnAddSubmit_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs) Handles btnAddSubmit.Command
    ' Insert new records to tables
    ' A form that fails its validators stays on the page with their messages.
    If Not IsValid Then Return
    HideEditingControls()

    Select Case ParamQueryString

      Case 1

        InsertEmployee()

      Case 2

        InsertDepartment()

      Case 3
        InsertStatusCode()

      Case 4

        InsertPriorityCode()

    End Select

    ListTableRecords()

  End Sub


  ''' <summary>
  ''' Update takes its row from the grid's current selection, not from the form.
  ''' </summary>
  Private Sub btnUpdateSubmit_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs) Handles btnUpdateSubmit.Command
    ' Update records
    If Not IsValid Then Return
    HideEditingControls()
    Select Case ParamQueryString

      Case 1

        UpdateEmployee()

      Case 2

        UpdateDepartment()

      Case 3

        UpdateStatusCode()

      Case 4

        UpdatePriorityCode()

    End Select

    ListTableRecords()

  End Sub

  Protected WithEvents linkbtnAddNew As System.Web.UI.WebControls.LinkButton
  Protected WithEvents txtFirstName As System.Web.UI.WebControls.TextBox
  Protected WithEvents txtLastName As System.Web.UI.WebControls.TextBox
  Protected WithEvents btnAddSubmit As System.Web.UI.WebControls.Button
  Protected WithEvents TableListGrid As System.Web.UI.WebControls.DataGrid
  Protected WithEvents txtDeptCode As System.Web.UI.WebControls.TextBox
  Protected WithEvents txtEmailAlias As System.Web.UI.WebControls.TextBox
  Protected WithEvents lblFN As System.Web.UI.WebControls.Label
  Protected WithEvents lblSubmitMessage As System.Web.UI.WebControls.Label
  Protected WithEvents lblLN As System.Web.UI.WebControls.Label
  Protected WithEvents lblEA As System.Web.UI.WebControls.Label
  Protected WithEvents lblDC As System.Web.UI.WebControls.Label
  Protected WithEvents btnUpdateSubmit As System.Web.UI.WebControls.Button
  Protected WithEvents lblForSingleFieldTable As System.Web.UI.WebControls.Label
  Protected WithEvents txtForSingleFieldTable As System.Web.UI.WebControls.TextBox
  Protected WithEvents ValForSingleFieldTable As System.Web.UI.WebControls.RequiredFieldValidator
  Protected WithEvents ValDeptCode As System.Web.UI.WebControls.RangeValidator
  Protected WithEvents ValEmail As System.Web.UI.WebControls.RequiredFieldValidator
  Protected WithEvents ValFirstName As System.Web.UI.WebControls.RequiredFieldValidator

End Class
