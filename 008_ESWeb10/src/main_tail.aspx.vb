''' <summary>
''' Footer frame page whose only logic data-binds the page on every load, postbacks included, when
''' mRm is set, so data-binding expressions in its markup are evaluated.
''' </summary>
Public Class main_tail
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        If Not mRm Is Nothing Then
            Page.DataBind()
        End If

    End Sub

End Class
