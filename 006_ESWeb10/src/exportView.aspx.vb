' On first load, stops with an error when the session has no connection; otherwise it fills the
' path field from the userPathView value of the ESWeb2 cookie and data-binds the page.
Imports ESWeb10.errWindow

Public Class exportView
    Inherits ESBasePage

    Dim mbCanExport As Boolean = False
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            If Session("conn") Is Nothing Then
                errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
                Exit Sub
            End If

            If Not Request.Cookies("ESWeb2") Is Nothing Then
                ' In Visual Basic, comparing a string with Nothing treats a missing key and an
                ' empty value alike.
                If Request.Cookies("ESWeb2")("userPathView") <> Nothing Then
                    If Request.Cookies("ESWeb2")("userPathView") <> "" Then
                        Me.txtPath.Value = Server.UrlDecode(Request.Cookies("ESWeb2")("userPathView"))
                    End If
                End If
            End If
            Me.DataBind()
        End If
    End Sub
End Class
