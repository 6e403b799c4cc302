Imports Microsoft.VisualBasic

Public Class RequestUrl_openLinkBlank
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    ''' <summary>
    ''' On a first request that carries newUrl, the browser is redirected there. Response.Redirect
    ''' ends the response by default, so the script is written only when there is no newUrl or on a
    ''' postback. That script detaches the opener and closes the window.
    ''' </summary>
    Protected Sub Page_PreLoad(sender As Object, e As EventArgs) Handles Me.PreLoad
        If Me.IsPostBack() = False Then
            Dim newUrl As String = Request.QueryString("newUrl")
            If String.IsNullOrEmpty(newUrl) = False Then
                Response.Redirect(newUrl)
            End If
        End If

        Response.Write("<script>window.opener=null;window.close()</script>")
    End Sub
End Class
