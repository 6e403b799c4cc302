Imports System
Imports System.Collections
Imports ESCal10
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
''' Exports the temporary data named by sTid to a file in the chart folder, remembers the client's
''' sPath in a cookie and returns the file's URL and name as JSON.
''' </summary>
Public Class getExportUrl
	Inherits ESBasePage
	Implements System.Web.SessionState.IRequiresSessionState

	Private mhBookDatas As Hashtable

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
		Dim mhResult As New Hashtable
		Dim exportUrl As String = "{isOk:false,errNum:-2,errMsg:'error'}"
		Dim qry As ESCore.ESTmp
		Dim sTid As String
		Dim sPath As String
		' No session connection: reply with error -2 and a localized message, and do nothing else.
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
		sTid = Request("sTid").Trim
		sPath = Request("sPath").Trim
		' An empty sTid or sPath ends the request with no body written.
		If sTid = "" Or sPath = "" Then
			Exit Sub
		End If
		
		' userPath in cookie ESWeb1 is rewritten, with expiry one year ahead, when it is absent or
		' empty or its decoded value differs from sPath; an equal value leaves the cookie
		' untouched.
		If Request.Cookies("ESWeb1") Is Nothing OrElse Request.Cookies("ESWeb1")("userPath") Is Nothing OrElse Request.Cookies("ESWeb1")("userPath") = "" Then
			Response.Cookies("ESWeb1")("userPath") = Server.UrlEncode(sPath)
			Response.Cookies("ESWeb1").Expires = DateTime.Now.AddYears(1)
		ElseIf Not Server.UrlDecode(Request.Cookies("ESWeb1")("userPath")).Equals(sPath) Then
			Response.Cookies("ESWeb1")("userPath") = Server.UrlEncode(sPath)
			Response.Cookies("ESWeb1").Expires = DateTime.Now.AddYears(1)
		End If

		Dim sFile As String
		Dim sFilePath As String
		'url路径
		Dim sfileRturl As String
		'生成随机文件名
		Dim ran As String
		Randomize()
		' Timer (seconds since midnight) joined with Rnd, after Randomize seeds the generator,
		' gives the base file name.
		ran = Timer & Rnd()
		sFile = String.Empty
		' The name is passed without an extension; GetTmpFile returns the extension in sFile,
		' which is appended after a dot once the export succeeds.
		sFilePath = Me.Server.MapPath("../chart") & "\"
		sFilePath = sFilePath & ran
		' Rebuilds this page's own URL, adding the port only when it is not the scheme's default.
		If Request.Url.IsDefaultPort Then
			sfileRturl = Request.Url.Scheme & "://" & Request.ServerVariables("SERVER_NAME") & Request.ServerVariables("URL")
		Else
			sfileRturl = Request.Url.Scheme & "://" & Request.ServerVariables("SERVER_NAME") & ":" & Request.ServerVariables("SERVER_PORT") & Request.ServerVariables("URL")
		End If
		qry = New ESCore.ESTmp
		qry.conn(thisConn.m_state, Nothing)
		'导出文本文件
		If Not qry.GetTmpFile(sTid, sFilePath, "", Nothing, Nothing, sFile, True, True) Then
			' Subtracting vbObjectError turns the component's COM error code back into its own
			' number.
			errWindow.ResponseErr(Me, qry.errNumber - vbObjectError, qry.errDescription)
			qry = Nothing
			Exit Sub
		End If
		qry = Nothing
		ran = ran & "." & sFile
		' The whole URL is lowercased and this page's path is swapped for chart/ plus the file
		' name, so the replacement only works while the page is served under
		' requesturl/getexporturl.aspx.
		sfileRturl = sfileRturl.ToLower.Replace("requesturl/getexporturl.aspx", "chart/" & ran.ToLower)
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
