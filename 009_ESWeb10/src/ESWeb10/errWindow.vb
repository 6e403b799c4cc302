' Sends error reports and other scripts to the browser from server code. errDebug and innerScript
' build a whole script element in a StringBuilder and register it with the page's ClientScript
' manager, so it is written when the page renders. ResponseErr instead writes a JSON error object
' straight to the response and closes it, for requests that expect data rather than a page.
Imports Microsoft.VisualBasic
Imports System.Web

Namespace ESWeb10
Public Class errWindow
    Public Shared Sub errDebug(ByRef page As System.Web.UI.Page, ByVal errNumber As String, ByVal errmessage As String, Optional ByVal showType As Boolean = True)
        Dim m_key As String, tmpDir As String
        Dim rm As System.Resources.ResourceManager = page.Application("RM")
        Dim script As Text.StringBuilder = New Text.StringBuilder
        script.Append("<script language=javascript>" & vbCrLf)
        errmessage = PubWeb.instead(errmessage, 2)

        With script
            If showType Then
                tmpDir = page.TemplateSourceDirectory
                ' A slash is appended only when the directory is longer than one character and
                ' does not start with one. The result is used only by the folder test below.
                If tmpDir.Length > 1 Then If Left(tmpDir, 1) <> "/" Then tmpDir = tmpDir & "/"
                .Append("window.open(""")
                ' When the directory contains any of these folder names, the error page is
                ' addressed as ../Main, relative to the parent folder. Otherwise it is addressed
                ' as Main below the current URL.
                If InStr(tmpDir.ToLower, "/appfunc") > 0 Or InStr(tmpDir.ToLower, "/main") > 0 Or InStr(tmpDir.ToLower, "/sa") > 0 Or InStr(tmpDir.ToLower, "/temp") > 0 Or InStr(tmpDir.ToLower, "/requesturl") > 0 Or InStr(tmpDir.ToLower, "/sys") > 0 Or InStr(tmpDir.ToLower, "/externallink") > 0 Or InStr(tmpDir.ToLower, "/agent") > 0 Then
                    .Append("../Main/showError.aspx?errMessage=")
                Else
                    .Append("Main/showError.aspx?errMessage=")
                End If
                ' Only the message is URL-encoded; errNumber goes into the query string as given.
                .Append(page.Server.UrlEncode(errmessage))
                .Append("&errNumber=")
                .Append(errNumber)
                .Append(""",""errorPage"",""width=400,height=300,resizable=yes"");" & vbCrLf & "<")
            Else
                .Append("alert(""")
                .Append(Resources.res.S00066)
                .Append(errNumber)
                .Append("\n")
                .Append(Resources.res.S00067)
                ' Line breaks become \n escapes so the JavaScript string literal stays on one
                ' line.
                .Append(Replace(errmessage, vbCrLf, "\n"))
                .Append("\n"")" & vbCrLf & "<")
            End If
            .Append("/script>" & vbCrLf)
            m_key = .ToString()
        End With
        ' RegisterStartupScript keeps only the first script under a given type and key, so within
        ' one request only the first error is shown.
        If Not page.ClientScript.IsClientScriptBlockRegistered("errClientScript") Then
            page.ClientScript.RegisterStartupScript(page.GetType, "errClientScript", m_key)
        End If
    End Sub
    Public Shared Sub innerScript(ByRef page As System.Web.UI.Page, ByVal scriptContent As String, Optional ByVal scriptName As String = "JavaScript", Optional ByVal ScriptId As String = "showMsgClientScript", Optional ByVal isDefer As Boolean = True, Optional ByVal scriptType As Integer = 0)
        Dim script As Text.StringBuilder = New Text.StringBuilder
        Dim m_key As String
        With script
            If isDefer Then
                .Append("<script language=" & scriptName & " defer>" & vbCrLf)
            Else
                .Append("<script language=" & scriptName & ">" & vbCrLf)
            End If
            .Append(scriptContent)
            .Append(vbCrLf & "<")
            .Append("/script>" & vbCrLf)
            m_key = .ToString()
        End With

        ' Type 0 puts the block at the top of the form, before its controls. Any other value puts
        ' it at the end of the form, after them. Calls that reuse the default ScriptId on one page
        ' keep only the first script.
        If scriptType = 0 Then
            page.ClientScript.RegisterClientScriptBlock(page.GetType, ScriptId, m_key)
        Else
            page.ClientScript.RegisterStartupScript(page.GetType, ScriptId, m_key)
        End If

    End Sub
    Public Shared Sub ResponseErr(ByRef page As System.Web.UI.Page, ByVal errNum As Long, ByVal errDesc As String)
        Dim inner As Hashtable = New Hashtable
        Dim jsText As String
        inner.Add("isOk", False)
        inner.Add("errNum", errNum)
        inner.Add("errMsg", errDesc)
        jsText = publicCls.toJson(inner, False)
        'xh-id
        page.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(page.Request.Headers))
        page.Response.Write(jsText)
        page.Response.Flush()
        ' Closing ends the response, so nothing rendered after this reaches the client.
        page.Response.Close()
    End Sub
End Class
End Namespace
