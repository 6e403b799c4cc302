Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System
Imports System.IO
Imports System.Collections
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Configuration
Imports System.Web
Imports System.Mail
Imports Microsoft.VisualBasic
Imports ESWeb10.PubWeb

Partial Public Class getImgCode
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' ESImgCode settings and results are read and written through the class name, so they are
    ''' shared by all requests; this lock keeps one request's settings, image and code from mixing
    ''' with another's.
    ''' </summary>
    Private Shared ReadOnly mImgLock As New Object

    ''' <summary>
    ''' Defaults used when "verifyCodeAtLogin" is absent or has blank entries; vfShow is not read in
    ''' this page.
    ''' </summary>
    Public Enum vfWebCfig
        vfShow = 1
        vfCodeNum = 4
        vfCodeMode = 1
        vfMode = 0
    End Enum
    ''' <summary>
    ''' Values compared with the numeric "sType" query parameter.
    ''' </summary>
    Public Enum SendOprType
        GetImg = 0
        GetVerity = 1
    End Enum
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs on every request, before any parameter is checked.
        Call DeleteOldFileInDir(Server.MapPath("../chart"))
        Dim hStuff As Hashtable = New Hashtable
        Dim sJsonTxt As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        Dim iOprType As Integer
        ' A missing or blank "sType" is answered with 484.
        If Request.QueryString("sType") = Nothing OrElse Request.QueryString("sType") = "" Then
            Call subExitPage(False, 484, mRm.GetString("S00484"))
            Exit Sub
        End If
        Dim iCodeVerityMode As Integer = 1
        ' A verify request must carry a non-blank "sSendVfCode", or it is answered with 479.
        If Request.QueryString("sType") = SendOprType.GetVerity Then
            If Request.QueryString("sSendVfCode") = Nothing OrElse Request.QueryString("sSendVfCode") = "" Then
                Call subExitPage(False, 479, mRm.GetString("S00479"))
                Exit Sub
            End If
        End If
        Dim iCodeNum As Integer = vfWebCfig.vfCodeNum
        Dim iCodeMode As Integer = vfWebCfig.vfCodeMode
        Dim iCodeMode1 As Integer = vfWebCfig.vfMode
        Try
            iOprType = CInt(Request.QueryString("sType"))
            ' The setting is a comma list of at least four entries, and blank entries keep the
            ' defaults. For example "1,6,,2" sets the digit count to 6, keeps the char mode at 1
            ' and sets the verify mode to 2. Fewer than four entries gives 486, and a non-numeric
            ' entry or "sType" throws in CInt and is reported as -2 with the exception text.
            Dim vaVertityCfig As String = System.Configuration.ConfigurationManager.AppSettings("verifyCodeAtLogin")

            If vaVertityCfig <> Nothing Then
                Dim s As Array = vaVertityCfig.Split(","c)
                If s.Length < 4 Then
                    Call subExitPage(False, 486, mRm.GetString("S00486"))
                    Exit Sub
                Else
                    If s(0) <> Nothing And s(0) <> "" Then
                        iCodeVerityMode = CInt(s(0))
                    End If
                    If s(1) <> Nothing And s(1) <> "" Then
                        iCodeNum = CInt(s(1))
                    End If
                    If s(2) <> Nothing And s(2) <> "" Then
                        iCodeMode = CInt(s(2))
                    End If
                    If s(3) <> Nothing And s(3) <> "" Then
                        iCodeMode1 = CInt(s(3))
                    End If
                End If
            End If

        Catch ex As Exception
            Call subExitPage(False, -2, ex.Message)
            Exit Sub
        End Try

        Dim iESImgClass As New ESImgCode
        If iOprType = SendOprType.GetImg Then
            ' The image from the previous request in this session is deleted before a new one is
            ' made.
            If Me.Session("ImgPath") <> Nothing Then
                '删除原先的
                Call subDelImgFile(Me.Session("ImgPath"))
            End If
            Try
                ' The lock covers the settings, CreateImg, the reads of Code and Img, and the
                ' written reply.
                SyncLock mImgLock
                ESImgCode.CharNum = iCodeNum
                ESImgCode.CharMode = iCodeMode
                ' Width and height are set to 0 when their parameter is missing or zero; otherwise
                ' the trimmed value is parsed.
                If Not Request.QueryString("sWidth") = Nothing And Request.QueryString("sWidth") <> 0 Then
                    ESImgCode.ImgWidth = CInt(Request.QueryString("sWidth").Trim())
                Else
                    ESImgCode.ImgWidth = 0
                End If

                If Not Request.QueryString("sHeight") = Nothing And Request.QueryString("sHeight") <> 0 Then
                    ESImgCode.ImgHeight = CInt(Request.QueryString("sHeight").Trim())
                Else
                    ESImgCode.ImgHeight = 0
                End If

                If ESImgCode.CreateImg Then
                    Dim sImgPath As String
                    ' The name is 12 timestamp digits plus a 32-character GUID without dashes, so
                    ' concurrent requests in the same second still get distinct files.
                    Dim sFileName As String = System.DateTime.Now.ToString("yyMMddHHmmss") & Guid.NewGuid().ToString("N")
                    ' The client receives a site-relative path, while the session keeps the
                    ' physical path so later requests can delete the file and the code can be
                    ' checked by a verify request.
                    sImgPath = "chart/" & sFileName & ".gif" '从网站路径开始
                    Dim sCode As String = ESImgCode.Code
                    Me.Session("ImgCode") = ESImgCode.Code
                    Dim myImg As System.Drawing.Image = ESImgCode.Img
                    myImg.Save(Server.MapPath("../chart/" & sFileName & ".gif"), ImageFormat.Gif)
                    Me.Session("ImgPath") = Server.MapPath("../chart/" & sFileName & ".gif")
                    myImg = Nothing
                    iESImgClass = Nothing
                    hStuff.Add("isOk", True)
                    hStuff.Add("oImg", sImgPath)
                    sJsonTxt = toJson(hStuff, False)
                    Response.Write(sJsonTxt)
                    Response.Flush()
                    Response.Close()
                Else
                    Dim sMsg As String
                    ' A nonzero ErrNumber means ESImgCode has its own description; otherwise a
                    ' generic resource message is used.
                    If ESImgCode.ErrNumber Then
                        sMsg = ESImgCode.ErrDescription
                    Else
                        sMsg = mRm.GetString("S00478")
                    End If
                    iESImgClass = Nothing
                    Call subExitPage(False, -2, sMsg)
                End If
                End SyncLock
            Catch ex As Exception
                iESImgClass = Nothing
                Call subExitPage(False, -2, ex.Message)
            End Try
        ElseIf iOprType = SendOprType.GetVerity Then
            ' Verifying before any image was made in this session is answered with 480.
            If Me.Session("ImgCode") = Nothing Then
                iESImgClass = Nothing
                Call subExitPage(False, 480, mRm.GetString("S00480"))
            Else
                ' The verify mode comes from the fourth entry of the setting, or from vfMode.
                ESImgCode.VerityMode = iCodeMode1
                If ESImgCode.GetVerity(Me.Session("ImgCode"), Request.QueryString("sSendVfCode").Trim()) = True Then
                    iESImgClass = Nothing
                    ' The code is removed after a match, so the same code cannot pass a second
                    ' time; ImgPath stays in the session, and a later delete finds no file and
                    ' does nothing.
                    Me.Session.Remove("ImgCode")
                    '删除原先的
                    If Me.Session("ImgPath") <> Nothing Then
                        Call subDelImgFile(Me.Session("ImgPath"))
                    End If
                    Call subExitPage(True, 0, "") '成功，
                Else
                    iESImgClass = Nothing
                    ' A wrong code is answered with 481 and leaves the stored code in place for
                    ' another try.
                    Call subExitPage(False, 481, mRm.GetString("S00481"))
                End If
            End If
        Else
            Call subExitPage(False, 485, mRm.GetString("S00485"))
        End If

    End Sub
    ''' <summary>
    ''' Writes isOk, errNum and errMsg as JSON and closes the response; unlike the other pages, it
    ''' adds no xh-id header.
    ''' </summary>
    Private Sub subExitPage(ByVal isOK As Boolean, ByVal errNum As Integer, ByVal errMsg As String)
        Dim hStuff As Hashtable = New Hashtable
        Dim sJsonTxt As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        hStuff.Add("isOk", isOK)
        hStuff.Add("errNum", errNum)
        hStuff.Add("errMsg", errMsg)
        sJsonTxt = toJson(hStuff, False)
        Response.Write(sJsonTxt)
        Response.Flush()
        Response.Close()
        '不要结束页面，以便引用这个页面的其它页面有机会输出提示信息
    End Sub
    ''' <summary>
    ''' A missing file is skipped and any delete error is swallowed, so cleanup never changes the
    ''' reply.
    ''' </summary>
    Private Sub subDelImgFile(ByVal GIFpath As String)
        Try
            Dim file As FileInfo = New FileInfo(GIFpath)
            If file.Exists Then
                file.Delete()
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
