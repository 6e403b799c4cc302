' Fills an error page from the query string and mRm: the error number and message are HTML-encoded
' into labels, and the description label gets the text mRm returns for key S00070.
Option Strict On
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text

Public Class Main_showError
    Inherits ESWeb10.ESBasePage

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDesc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Returns the request's profile, cast to DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Page data binding runs only when mRm is set, and it runs before the labels below are
        ' assigned.
        If mRm Is Nothing = False Then
            Me.Page.DataBind()
        End If
        lblNumber.Text = HttpUtility.HtmlEncode(Request.QueryString("errNumber"))
        ' The message is encoded before line breaks are swapped in, so only the inserted breaks
        ' stay as markup; for example, "a<b" CRLF "c" becomes "a&lt;b<br><br>c". A missing
        ' parameter becomes an empty string, so Replace always gets a string.
        lblError.Text = HttpUtility.HtmlEncode(If(Request.QueryString("errMessage"), String.Empty)).Replace(vbCrLf, "<br><br>")
        lblDesc.Text = mRm.GetString("S00070")
    End Sub
End Class
