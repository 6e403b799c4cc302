' Lets the user choose all records or a start/end date range and hands that choice to
' haveDone.aspx through the session value DoWiCond. Page_Load restores the form from it on first
' display; btnQry_Click stores "all" or "start,end" and then redirects.
Imports System.Security.Principal
Imports ESWeb10.ESBase

Public Class Appfunc_DoWiCond
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    Public msBrowserLang As String = ""

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            setTCond()
            Me.DataBind()
        End If
    End Sub
    Private Sub setTCond()
        Dim ary(2) As String
        ' An unset session value compares equal to "" in VB, so a first visit shows the all
        ' option.
        If Session("DoWiCond") = "all" Or Session("DoWiCond") = "" Then
            rboAll.Checked = True
            txtStartDate.Enabled = False
            txtEndDate.Enabled = False
            imgStart.Attributes.Add("disabled", "disabled")
            imgEnd.Attributes.Add("disabled", "disabled")
        Else
            rboCond.Checked = True
            txtStartDate.Enabled = True
            txtEndDate.Enabled = True
            imgStart.Attributes.Remove("disabled")
            imgEnd.Attributes.Remove("disabled")
            ' The value was written by btnQry_Click as "start,end", so part 0 is the start date
            ' and part 1 the end date.
            ary = Session("DoWiCond").ToString.Split(",")
            txtStartDate.Text = ary(0)
            txtEndDate.Text = ary(1)
        End If
    End Sub

    Protected Sub btnQry_Click(sender As Object, e As EventArgs) Handles btnQry.Click
        If rboAll.Checked Then
            '查全部
            Session("DoWiCond") = "all"
        Else
            '設定條件：起日,迄日
            Session("DoWiCond") = txtStartDate.Text.Trim & "," & txtEndDate.Text.Trim
        End If
        ' The session value is set before this call because the redirect ends the request.
        Response.Redirect("../Appfunc/haveDone.aspx?ifHasCond=1")
    End Sub
End Class
