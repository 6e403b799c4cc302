Imports privoTiaWeb10
Imports System.Data
Imports System.Collections

Public Class delFile
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private mhBookDatas As Hashtable

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim userState As New Hashtable
        Dim sOutMsg As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        Dim sFileName As String
        ' Without a session connection the reply is isOk false, errNum -2 and the not-logged-in
        ' text S00272.
        If (CType(Session("conn"), Object) Is Nothing) = True Then
            userState.Add("isOk", False)
            userState.Add("errNum", -2)
            userState.Add("errMsg", mRm.GetString("S00272"))
            sOutMsg = publicCls.toJson(userState)
            Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
            Response.Write(sOutMsg)
            Response.Flush()
            Response.Close()
            Return
        End If

        ' Request searches the query string, form, cookies and server variables. A missing or
        ' blank sfN ends the request with no body written.
        If If(Request("sfN"), "").Trim = "" Then Return
        ' Path.GetFileName keeps only the last path segment, so the name is looked up directly
        ' inside the chart folder; for example, "..\x.png" becomes "x.png".
        sFileName = System.IO.Path.GetFileName(Request("sfN").Trim)
        sFileName = Me.Server.MapPath("../chart") + "\" + sFileName
        ' A file that is already absent is not an error: the reply is isOk and bOk true either
        ' way.
        If System.IO.File.Exists(sFileName) = True Then System.IO.File.Delete(sFileName)

        userState.Add("isOk", True)
        userState.Add("bOk", True)
        sOutMsg = publicCls.toJson(userState)
        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
        Response.Write(sOutMsg)
        Response.Flush()
        Response.Close()

    End Sub
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
End Class
