Option Strict On
Option Explicit On 

Imports System.Web.UI
Imports System.Web
Imports Projects.Components

Public Class DefaultForm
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim CookieVal As String

        Try
            CookieVal = Request.Cookies("ProjTrack_EmpID").Value
        Catch ex As Exception
            Response.Redirect("firstvisit.aspx")
        End Try

        If (CookieVal.Length() <= 0) Then
            '...This is the first visit by an employee
            Response.Redirect("firstvisit.aspx")
        Else
            Dim Emps As tblEmployees = New tblEmployees()
            Dim EmpID As Double = CDbl(CookieVal)

            If (EmpID <= 0) Then
                Response.Redirect("firstvisit.aspx")
            Else
                Dim UtilObj As Utility = New Utility()
                Dim EmpPrefs As String

                'This is a returning user.
                'Check the users preference and set the First View Variable
                EmpPrefs = Emps.GetEmpPrefs(CookieVal)
                Dim InitialView As String = UtilObj.EvalXPathExpr(EmpPrefs, "//tblEmpPreferences/@InitialView")

                If InitialView = "1" Then
                    '...Show the tasks list page by default
                    Response.Redirect("taskslist.aspx")
                Else
                    '...Show the projects page by default
                    Response.Redirect("projectslist.aspx")
                End If
            End If
        End If

    End Sub

End Class
