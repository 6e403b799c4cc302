Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Partial Class Appfunc_downLoadXL
    Inherits ESBasePage
    ''' <summary>
    ''' Set during Init, so the caption shows even when Load reports an error.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'Put user code to initialize the page here
        l1.Text = mRm.GetString("S00190")
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If Page.Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            ' The page still binds when the connection is missing, then stops before cleanup.
            Me.Page.DataBind()
            Exit Sub
        End If
        If IsPostBack = False Then
            ' Old chart files are cleared only on the first request, never on postbacks.
            PubWeb.DeleteOldFileInDir(Page.Server.MapPath("../chart"))
            Me.Page.DataBind()
        End If
    End Sub

End Class
