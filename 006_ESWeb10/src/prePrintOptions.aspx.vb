' On the first request only, resolves the page's data-binding expressions when mRm is set.
Imports alrelio.esWeb10
Imports dhCommonClient
Imports dhRichClient3

Partial Public Class prePrintOptions
    Inherits ESBasePage
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            If mRm IsNot Nothing Then Page.DataBind()
        End If
    End Sub

End Class
