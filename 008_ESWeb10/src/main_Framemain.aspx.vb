Imports System.Web
Imports System.Web.Mail

Imports ESSA10
Imports ESCOMMON.CESType_state

Public Class main_Framemain
    Inherits ESBasePage
    ''' <summary>
    ''' The query string for the framed page, built from op and data-bound into the markup. It stays
    ''' Nothing when op is missing or unknown.
    ''' </summary>
    Public sUrl As String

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
        If Not IsPostBack Then
            Dim op As String = ""

            If Not Request.QueryString("op") Is Nothing Then
                ' Trimming and lowercasing make the op match ignore case and surrounding spaces.
                op = Request.QueryString("op").Trim.ToLower
            End If
            ' Every op passes repref, aepUrl=preMain.aspx and flag=B. newcase and dowi set
            ' isReadOnly=0, while readwi and readcase set 1. The work-item ops add wiId, and every
            ' op except newcase adds rcId.
            If op = "newcase" Then
                sUrl = "?repref=" & Request.QueryString("repref") & "&aepUrl=preMain.aspx&flag=B&isReadOnly=0"
            ElseIf op = "dowi" Then
                sUrl = "?repref=" & Request.QueryString("repref") & "&rcId=" & Request.QueryString("rcId") & "&wiId=" & Request.QueryString("wiId") & "&aepUrl=preMain.aspx&isReadOnly=0&flag=B"
            ElseIf op = "readwi" Then
                sUrl = "?repref=" & Request.QueryString("repref") & "&rcId=" & Request.QueryString("rcId") & "&wiId=" & Request.QueryString("wiId") & "&flag=B&aepUrl=preMain.aspx&isReadOnly=1"
            ElseIf op = "readcase" Then
                sUrl = "?repref=" & Request.QueryString("repref") & "&rcId=" & Request.QueryString("rcId") & "&flag=B&aepUrl=preMain.aspx&isReadOnly=1"
            End If
            ' The flag is stored only for requests that already have a session connection.
            If Not Session("conn") Is Nothing Then
                Dim st As String = "1"
                Session("OuterLoginState") = st
            End If
            Page.DataBind()
        End If
    End Sub

End Class
