' Serves small JSON requests from client script, chosen by the posted opType field, for callers
' that already hold a session connection. Without "conn" in session every request gets an error
' reply. Otherwise getClientConfig reports buffer settings, and "flush" merges posted client data
' into the session copy of the book named by the k query value. Error and flush replies echo the
' request's xh-id through inc.mainfunc.getXHID.
Imports System
Imports System.Runtime
Imports System.Configuration

Imports System.Collections

Imports System.Data
Imports System.Data.SqlClient

Imports ESCore
Imports System.Math
Imports System.Web.SessionState

Partial Public Class common
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Checked first so that no branch runs without a logged-in connection; the reply carries
        ' errNum 60 and the page stops here.
        If Me.Session("conn") Is Nothing Then
            Dim h_out As New Hashtable
            h_out.Add("isOk", False)
            h_out.Add("errNum", 60)
            h_out.Add("errMsg", mRm.GetString("S00272"))
            Dim sXhTxt As String = publicCls.toJson(h_out, False)
            Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
            Me.Response.Write(sXhTxt)
            Me.Response.Flush()
            Response.Close()
            Exit Sub
        End If
        Dim bookKey As String
        Dim opType As String

        bookKey = Me.Request.QueryString.Item("k")
        opType = Me.Request.Form.Item("opType")
        ' Any opType other than the three listed here writes nothing.
        If opType = "getClientConfig" Then
            Dim h_out As New Hashtable
            h_out.Add("isOk", True)
            h_out.Add("clientConfig", getClientConfig())
            Me.Response.Write(publicCls.toJson(h_out, False))
            Me.Response.Flush()
            Response.Close()
        ElseIf opType = "setClientConfig" Then
            Me.Response.Write("Not implemented yet.")
        ElseIf opType = "flush" Then
            Dim data As Object
            data = Me.Request.Form.Item("data")

            Dim h_out As New Hashtable

            Try
                ' If the merge throws, the reply is errNum 71 with the exception text instead of
                ' isOk true.
                inc.mainfunc.joinClnArrvToSession(data, Me.Page, bookKey, False)
            Catch ex As Exception
                h_out.Add("isOk", False)
                h_out.Add("errNum", 71)
                h_out.Add("errMsg", ex.Message)
                Dim sXhTxt As String = publicCls.toJson(h_out, False)
                Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
                Me.Response.Write(sXhTxt)
                Me.Response.Flush()
                Response.Close()
                Exit Sub
            End Try

            h_out.Add("isOk", True)
            Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
            Me.Response.Write(publicCls.toJson(h_out, False))
            Me.Response.Flush()
            Response.Close()
        End If
    End Sub

    Private Function getClientConfig() As Hashtable
        Dim ret As New Hashtable
        ' Defaults to 50 when BufferSize is absent from appSettings; a value such as "200" gives
        ' bufferSize 200, and a non-numeric value makes CInt throw.
        Dim bufferSize As Integer = 50
        If Not (ConfigurationManager.AppSettings("BufferSize") Is Nothing) Then
            bufferSize = CInt(ConfigurationManager.AppSettings("BufferSize"))
        End If
        ret.Add("bufferSize", bufferSize)
        Return ret
    End Function

End Class
