' Lets a user with export rights open an export options page for a report. Page_Init1 sets the
' checkbox captions on every request. On the first request, Page_Load checks for a session
' connection and reads the export switch from configuration. It then checks the user's export
' permission for the report through ESxlTables and stops if either the switch or the permission
' says no. Otherwise it keeps the query parameters, fills the hidden report id and the path box,
' and data-binds the page.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Web.HttpServerUtility
Imports System.Text
Imports System.Data
Imports dhRichClient3

Public Class Export
    Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "

    Protected WithEvents txtPath As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDate As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFiller As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkNo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkProtect As System.Web.UI.WebControls.CheckBox

    Protected WithEvents hidRtId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tdOk As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents message As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As Integer, ByRef lpdwProcessId As IntPtr) As IntPtr
#End Region

#Region " 代码隐藏 "

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它们。
    Public mRcIds, mRtId, mFormFlag, mKK As String
    Private mbCanExport As Boolean = False '是否允许导出 20091105

    ''' <summary>
    ''' This handles Init, which runs before Page_Load on every request, postbacks included, so the
    ''' captions always come from the resource strings.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        chkName.Text = mRm.GetString("S00353")

        chkDate.Text = mRm.GetString("S00354")

        chkFiller.Text = mRm.GetString("S00355")

        chkNo.Text = mRm.GetString("S00356")

        chkProtect.Text = mRm.GetString("S00357")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '将用户代码放入该处以初始化页面
        Dim dbE As ESCore.ESxlTables
        ' Setup runs only on the first request, so on postback mRcIds, mRtId, mFormFlag and mKK
        ' stay unset.
        If Not Page.IsPostBack Then

            ' Without a session connection the page shows an error and skips every later step.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If

            '2009-11-05 读取cfg中禁止导出配置 Start
            '是否限制导出至本地
            If System.Configuration.ConfigurationManager.AppSettings("exprotExlToLocal") IsNot Nothing AndAlso IsNumeric(System.Configuration.ConfigurationManager.AppSettings("exprotExlToLocal")) Then
                ' mbCanExport stays False unless the setting exists and is numeric: "1" or "-1"
                ' enables export, while "0", "abc" or a missing key leave it off.
                mbCanExport = (System.Configuration.ConfigurationManager.AppSettings("exprotExlToLocal") <> 0)
            End If
            '检测是否允许导出到本地 '2009-11-05
            Dim bCanExport, bCanPrint As Boolean

            ' The session's report id is the default, and a t query parameter overrides it.
            mRtId = Session("repref")
            If Request.QueryString("t") IsNot Nothing Then
                mRtId = Request.QueryString("t")
            End If

            dbE = New ESCore.ESxlTables
            dbE.connect(thisConn.m_state)

            '检测访问权限
            dbE.canExportRep(thisConn.m_state.userId, mRtId, bCanExport, bCanPrint, False)
            ' Export needs both the config switch and the canExportRep result, and bCanPrint is
            ' not checked here. Response.End stops the request, so nothing below runs for a
            ' refused user.
            If mbCanExport = False OrElse bCanExport = False Then '用户权限不允许导出
                Response.Write(mRm.GetString("S00360"))
                Response.End()
            End If
            '2009-11-05  读取cfg中禁止导出配置 End

            If Request.QueryString("s") IsNot Nothing Then
                mRcIds = Request.QueryString("s")
            End If
            If Request.QueryString("f") IsNot Nothing Then
                mFormFlag = Request.QueryString("f")
            End If
            If Request.QueryString("kk") IsNot Nothing Then
                mKK = Request.QueryString("kk")
            End If
            ' The hidden field carries the report id into the rendered form.
            hidRtId.Value = mRtId

            If Request.Cookies("ESWeb1") IsNot Nothing Then
                ' userPath must be present and non-empty, and it is URL-decoded before it fills
                ' the path box.
                If Request.Cookies("ESWeb1")("userPath") <> Nothing AndAlso Request.Cookies("ESWeb1")("userPath") <> "" Then
                    txtPath.Value = Server.UrlDecode(Request.Cookies("ESWeb1")("userPath"))
                End If
            End If

            ' DataBind comes last so the markup's binding expressions see the values set above.
            Me.DataBind()
        End If
        '在此处放置初始化页面的用户代码
    End Sub

#End Region

End Class
