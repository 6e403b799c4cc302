Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Web.HttpServerUtility
Imports System.Text
Imports System.Data

''' <summary>
''' Picture page of the current session: it only checks the session; FileUpload puts a picture into a cell.
''' </summary>
Public Class insertPic
    Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "

    Protected WithEvents myFile As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

#Region " 代码隐藏 "

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它们。

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '将用户代码放入该处以初始化页面
        If Not Page.IsPostBack Then
            ' Binding happens before the session check, so the page binds even when the connection
            ' is missing. Page load then reports the error and stops.
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If

            '在此处放置初始化页面的用户代码
        End If
    End Sub

#End Region

End Class
