Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Projects.Components

''' <summary>
''' Page where the signed-in employee edits display preferences: one path writes the form as a
''' SQLXML updategram, the other renders the stored preferences as a form.
''' </summary>
Public Class Options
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
    ''' UpdateEmpPrefs fills this label with a confirmation once the updategram has run; on a first
    ''' load it keeps whatever the markup gives it.
    ''' </summary>
    Protected lblSaveResults As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' On a postback the submitted form is saved here, so any later ShowOptions call in the same
    ''' request reads the values just stored.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack Then
            UpdateEmpPrefs()
        End If
    End Sub

    Public Sub ShowOptions()

        Dim sEmpID As String

        Try
            ' A missing cookie makes Cookies(...) return Nothing, so .Value throws and the Catch
            ' sends the visitor to firstvisit.aspx.
            sEmpID = Request.Cookies("ProjTrack_EmpID").Value
        Catch
            Response.Redirect("firstvisit.aspx")
        End Try

        Dim oEmp As New Components.tblEmployees
        Dim oUtil As New Utility

        With Response
            ' The preference XML for this employee is turned into the options form by Options.xsl
            ' and written straight into the response.
            .Write(oUtil.ApplyXSL(oEmp.GetEmpPrefs(sEmpID), Server.MapPath("Style/Options.xsl")))

            Try
                ' sEmpID is reused for the e-mail cookie; HtmlEncode keeps that text from being
                ' read as markup when it is shown.
                sEmpID = Request.Cookies("ProjTrack_Email").Value
                .Write("<br>You are signed in as: <b>" + Server.HtmlEncode(sEmpID) + "</b>." + _
                "<br><a href='firstvisit.aspx' class='stdlink'>Change</a>")
            Catch
                Response.Redirect("firstvisit.aspx")
            End Try
        End With
    End Sub


    ''' <summary>
    ''' Rebuilds the employee's whole preference row from the posted form and sends it to the
    ''' database as one updategram.
    ''' </summary>
    Public Sub UpdateEmpPrefs()
        Dim sEmpID As String
        Dim EmpPrefsID As String
        Dim sUpdateGramTemplate As String
        Dim sShowArchieved As String
        Dim sShowArchievedProjs As String
        Dim sShowCancelledTasks As String
        Dim sShowCancelledProjs As String

        Try
            sEmpID = Request.Cookies("ProjTrack_EmpID").Value
        Catch
            Response.Redirect("firstvisit.aspx")
        End Try

        Dim myTblEmployees As New tblEmployees
        Dim oUtil As New Utility
        ' Row_ID of the employee's existing preference row, or empty when there is none yet.
        EmpPrefsID = oUtil.EvalXPathExpr(myTblEmployees.GetEmpPrefs(sEmpID), "//tblEmpPreferences/@Row_ID")

        ' With a before block naming the Row_ID the updategram updates that row; without it only
        ' the after block remains and a new row is inserted.
        If EmpPrefsID.Length > 0 Then
            sUpdateGramTemplate = "<updg:before><tblEmpPreferences Row_ID='" & EmpPrefsID & "'/></updg:before>"
        End If
        ' An HTML checkbox posts "on" only when ticked and nothing when not, so an unticked box
        ' stores "0".
        If Request.Form("ShowArchievedTasks") = "on" Then
            sShowArchieved = "1"
        Else
            sShowArchieved = "0"
        End If
        If Request.Form("ShowArchievedProjs") = "on" Then
            sShowArchievedProjs = "1"
        Else
            sShowArchievedProjs = "0"
        End If
        If Request.Form("ShowCancelledTasks") = "on" Then
            sShowCancelledTasks = "1"
        Else
            sShowCancelledTasks = "0"
        End If
        If Request.Form("ShowCancelledProjs") = "on" Then
            sShowCancelledProjs = "1"
        Else
            sShowCancelledProjs = "0"
        End If

        Dim sOptionsFiltering As String
        ' Free-text values go through SecurityElement.Escape so quotes and angle brackets cannot
        ' end the attribute. Each sort preference joins column and order with a space, e.g. posted
        ' "Title" and "DESC" give "Title DESC", which the list pages later check and append after
        ' ORDER BY.
        sOptionsFiltering = "<ROOT xmlns:updg='urn:schemas-microsoft-com:xml-updategram'>" + _
                "<updg:sync >" + _
                    sUpdateGramTemplate + _
                    "<updg:after ><tblEmpPreferences EmpID='" + System.Security.SecurityElement.Escape(sEmpID) + _
                    "' InitialView='" + System.Security.SecurityElement.Escape(Request.Form("InitialView")) + _
                    "' ShowArchievedTasks='" + sShowArchieved + _
                    "' ShowArchievedProjs = '" + sShowArchievedProjs + _
                    "' ShowCancelledTasks='" + sShowCancelledTasks + _
                    "' ShowCancelledProjs='" + sShowCancelledProjs + _
                    "' ProjectsSortOn='" + System.Security.SecurityElement.Escape(Request.Form("ProjectsSortOn")) + " " + System.Security.SecurityElement.Escape(Request.Form("ProjectsSortOnOrder")) + _
                    "' TasksSortOn='" + System.Security.SecurityElement.Escape(Request.Form("TasksSortOn")) + " " + System.Security.SecurityElement.Escape(Request.Form("TasksSortOnOrder")) + _
                    "' /></updg:after>" + _
                "</updg:sync>" + _
                "</ROOT>"

        Dim DB As New DBAcess
        DB.ExecuteTemplate(sOptionsFiltering)

        ' Reached only when ExecuteTemplate returns without throwing.
        lblSaveResults.Text = "<b>The options were successfully updated.</b>"


    End Sub

End Class
