' Sets up a report page on first load. With no session connection it reports an error and hides
' the add button. Otherwise it shows the button only for flags TRWC, TW and Q, unless WebFillable
' is off, copies the report reference and flag into hidden fields, queues a clkMenu script, and
' loads the report name before binding.
Option Strict Off
Option Explicit On
Imports ESCommon
Imports ESCore

Public Class Appfunc_rcHead
    Inherits ESBasePage

    Public msRptName As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Page.IsPostBack = True Then Exit Sub
        If Me.Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)

            Me.DataBind()
            btnAdd.Visible = False
            Exit Sub
        End If

        btnAdd.Visible = False
        Dim sFlag As String = Session("flag")
        If sFlag = "TRWC" Or sFlag = "TW" Or sFlag = "Q" Then btnAdd.Visible = True
        hidRepRef.Value = Session("repref")
        hidFlag.Value = Session("flag")

        Dim tmpJs As String = ""
        ' Flag Q selects menu 2; every other flag selects menu 4.
        If Session("flag") = "Q" Then
            tmpJs = "clkMenu(2)"
            errWindow.innerScript(Me, tmpJs, "JavaScript", "showMsgClientScript", True, 0)
        Else
            tmpJs = "clkMenu(4)"
            errWindow.innerScript(Me, tmpJs, "JavaScript", "showMsgClientScript", True, 0)
        End If

        Dim async As New ESTmp
        async.conn(thisConn.m_state, Nothing)
        If Not async.GetOne(Me.Session("repref"), 1) Then
            errWindow.errDebug(Me, async.errNumber, async.errDescription, True)
        Else
            msRptName = async.rtName
        End If
        If Not async.Prop.WebFillable Then btnAdd.Visible = False
        async = Nothing

        ' Guarantees a non-null string before DataBind runs.
        If IsNothing(msRptName) Then msRptName = ""

        Me.DataBind()

    End Sub

End Class
