''' <summary>
''' Header frame page that data-binds on every load when mRm is set. On first load it shows
''' pnlMenuSys only for an administrator session not working as a replacer, and pnlOwn for any
''' session not working as a replacer. OrElse keeps thisConn unread when there is no session
''' connection.
''' </summary>
Public Class Main_head
    Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    Protected Sub Page_Load1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面

        If Not mRm Is Nothing Then
            Page.DataBind()
        End If

        If Not IsPostBack Then
            pnlMenuSys.Visible = Not (Session("conn") Is Nothing OrElse thisConn.m_login.isAdmin = 0 OrElse thisConn.workByReplacer)
            pnlOwn.Visible = Not (Session("conn") Is Nothing OrElse thisConn.workByReplacer)
        End If
    End Sub


End Class
