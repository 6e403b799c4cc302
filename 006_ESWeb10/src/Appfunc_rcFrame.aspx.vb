' Runs on the first, non-postback load of the frame page and copies query-string options into
' session state, where later pages read them. The repref value is stored as given or as an empty
' string, and flag falls back to "TR". The group filter is cleared when the request came from
' left_begin.aspx. It is then replaced with a filter built from fldId and fldV when both are
' non-empty, so if both cases apply, the built filter wins.
Imports System.Web.UI

Partial Public Class Appfunc_rcFrame
    Inherits ESBasePage

    Public Sub New()
    End Sub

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Data binding runs on every load, postbacks included, but only when mRm is set.
        If Not mRm Is Nothing Then
            Page.DataBind()
        End If
        If Not Page.IsPostBack Then
            If Not (Request.QueryString("repref") Is Nothing) Then
                Session("repref") = Request.QueryString("repref")
            Else
                Session("repref") = ""
            End If

            If Not (Request.QueryString("flag") Is Nothing) Then
                Session("flag") = Request.QueryString("flag")
            Else
                Session("flag") = "TR"
            End If

            ' IndexOf must be above zero, so a match at position 0 does not count; for
            ' "/app/left_begin.aspx" the index is 5, which clears the filter.
            If (Not Request.UrlReferrer Is Nothing) AndAlso (Not Request.UrlReferrer.LocalPath Is Nothing) AndAlso (Request.UrlReferrer.LocalPath.IndexOf("left_begin.aspx") > 0) Then
                Session("grpFilter") = ""
            End If

            If Not (Request.QueryString("fldId") Is Nothing) Then
                Dim sFldId As String = Request.QueryString("fldId")
                ' An empty fldId or fldV leaves any existing group filter as it is.
                If sFldId IsNot Nothing AndAlso sFldId.Length > 0 Then
                    Dim sFldValue As String = Request.QueryString("fldV")
                    If sFldValue IsNot Nothing AndAlso sFldValue.Length > 0 Then
                        Session("grpFilter") = publicCls.makeGrpFilter(sFldId, sFldValue, False)
                    End If
                End If
            End If
        End If
    End Sub

End Class
