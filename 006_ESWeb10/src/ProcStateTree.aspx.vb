''' <summary>
''' On the first request only, binds the page's data-binding expressions, and only when the resource
''' manager mRm is set. Postbacks do nothing.
''' </summary>
Public Class ProcStateTree_
    Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

#Region " 代码隐藏 "

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它们。

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If
        End If
    End Sub

#End Region

End Class
