' Handles a client's leave or checkout notice posted in the form field useBy, compared without
' regard to case, on first load only. The "leavemain" and "leavesavebyxl" values both check the
' page in with key k. Checkout decrements the shared connection count, or logs out and abandons
' the session on the last one. On Error Resume Next lets any failure fall through to the final
' flush and close.
Partial Public Class leave
    Inherits ESWeb10.ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        If Not Page.IsPostBack Then
            ' Appending "" turns a missing field into an empty string, so ToLower cannot fail.
            Dim sUseBy As String = Request.Form("useBy") & ""
            If sUseBy.ToLower = "leavemain" Then
                publicCls.checkInAtLeave(Me, Request.QueryString("k"), True, False)
            ElseIf sUseBy.ToLower = "leavesavebyxl" Then
                publicCls.checkInAtLeave(Me, Request.QueryString("k"), True, False)
            ElseIf sUseBy.ToLower = "checkout" Or sUseBy.ToLower = "checkout_notlog" Then
                If Not thisConn.m_state.sesId Is Nothing Then
                    If thisConn.connCount > 1 Then
                        thisConn.connCount -= 1
                        Session("conn") = thisConn
                    Else
                        ESVbPub.logout(Me)
                        Session.Abandon()
                    End If
                End If
            End If
            Response.Flush()
            Response.Close()
        End If
    End Sub

End Class
