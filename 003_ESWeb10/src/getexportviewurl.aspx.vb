Imports System
Imports System.Collections
Imports System.Text
Imports System.Resources
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports Microsoft.VisualBasic
Imports ESWeb10.inc


''' <summary>
''' Writes the query export described by the session's exportPara to a .txt file under the chart
''' folder and returns its URL and file name as JSON, remembering the client's path in a cookie.
''' </summary>
Public Class getExportViewUrl
	Inherits ESBasePage
	Implements System.Web.SessionState.IRequiresSessionState

	Protected ReadOnly Property Profile As System.Web.Profile.DefaultProfile
		Get
			Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
		End Get
	End Property
	Protected ReadOnly Property ApplicationInstance As ASP.global_asax
		Get
			Return CType(Context.ApplicationInstance, ASP.global_asax)
		End Get
	End Property
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim qAll As Boolean

		Dim mhResult As New Hashtable
		Dim exportUrl As String = "{isOk:false,errNum:-2,errMsg:'error'}"
		Dim qry As ESCore.ESQry
		Dim sPath As String
		' Missing session connection gives error -2 with the localized message, and no file is
		' written.
		If Me.Session("conn") Is Nothing Then
			mhResult.Add("isOk", False)
			mhResult.Add("errNum", -2)
			mhResult.Add("errMsg", mRm.GetString("S00272"))
			exportUrl = toJson(mhResult, False)
			Response.AppendHeader("xh-id", getXHID(Me.Request.Headers))
			Response.Write(exportUrl)
			Response.Flush()
			Response.Close()
			Exit Sub
		End If
		sPath = Request("sPath").Trim
		' An empty sPath stops the request with an empty response.
		If sPath = "" Then
			Exit Sub
		End If
		
		' Cookie ESWeb2 keeps userPathView; it is written again, expiring in a year, only when
		' missing, empty or different from the decoded posted path.
		If Request.Cookies("ESWeb2") Is Nothing OrElse Request.Cookies("ESWeb2")("userPathView") Is Nothing OrElse Request.Cookies("ESWeb2")("userPathView") = "" Then
			Response.Cookies("ESWeb2")("userPathView") = Server.UrlEncode(sPath)
			Response.Cookies("ESWeb2").Expires = DateTime.Now.AddYears(1)
		ElseIf Not Server.UrlDecode(Request.Cookies("ESWeb2")("userPathView")).Equals(sPath) Then
			Response.Cookies("ESWeb2")("userPathView") = Server.UrlEncode(sPath)
			Response.Cookies("ESWeb2").Expires = DateTime.Now.AddYears(1)
		End If

		Dim sFile As String
		Dim sFilePath As String
		'url路径
		Dim sfileRturl As String
		'生成随机文件名
		Dim ran As String
		Randomize()
		' The random base name comes from the seconds since midnight concatenated with a random
		' number, and the .txt extension is fixed here rather than returned by the export.
		ran = Timer & Rnd()
		sFile = String.Empty
		sFilePath = Me.Server.MapPath("../chart") & "\"
		sFilePath = sFilePath & ran & ".txt"
		' This page's absolute URL, with the port only for a non-default port.
		If Request.Url.IsDefaultPort Then
			sfileRturl = Request.Url.Scheme & "://" & Request.ServerVariables("SERVER_NAME") & Request.ServerVariables("URL")
		Else
			sfileRturl = Request.Url.Scheme & "://" & Request.ServerVariables("SERVER_NAME") & ":" & Request.ServerVariables("SERVER_PORT") & Request.ServerVariables("URL")
		End If
		' exportAll must be a Boolean-convertible string such as "True" or "False"; it is passed
		' to getTxTFile as its third argument.
		qAll = CType(Request.QueryString("exportAll").ToString, Boolean)
		qry = New ESCore.ESQry
		qry.conn(thisConn.m_state)
		'导出文本文件
		If Not qry.getTxTFile(Me.Session("exportPara").ToString, sFilePath, qAll) Then
			' On failure the COM error offset is removed before the error is shown, and no JSON is
			' written.
			errWindow.errDebug(Me, qry.errNumber - vbObjectError, qry.errDescription, True)
			qry = Nothing
			Exit Sub
		End If
		qry = Nothing
		ran = ran & ".txt"
		' After lowercasing, the page path segment is replaced by chart/ and the file name to form
		' the download URL.
		sfileRturl = sfileRturl.ToLower.Replace("requesturl/getexportviewurl.aspx", "chart/" & ran.ToLower)
		mhResult.Add("isOk", True)
		mhResult.Add("sRturl", sfileRturl)
		mhResult.Add("sFileName", ran)
		exportUrl = toJson(mhResult, False)
		Response.AppendHeader("xh-id", getXHID(Me.Request.Headers))
		Response.Write(exportUrl)
		Response.Flush()
		Response.Close()
	End Sub

End Class
