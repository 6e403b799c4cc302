Imports System.IO
Imports System.Configuration
''' <summary>
''' Page that handles a posted operation for one cell of a book. It uploads a file or image into the
''' chart folder, records a link, or deletes a record. Each operation targets the cell given by
''' sheet, row, column and field id.
''' </summary>
Public Class FileUpload : Inherits ESBasePage : Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' msOpType holds the posted OpType and picks the branch in Page_Load. msUrl is set only for
    ''' InsertLink.
    ''' </summary>
    Private msUrl, msOpType As String
    Private DBPub As ESCommon.DBPub = New ESCommon.DBPubClass
    Private m_oDba As ESCommon.IDBAccessor

    ''' <summary>
    ''' First part of ExtraParas before the "|". It is stored as both "no" and "name" in every
    ''' insert and prefixes the saved file name.
    ''' </summary>
    Private sRandomFileName As String
    ''' <summary>
    ''' Second part of ExtraParas split on "-": sheet, row and column, in that order.
    ''' </summary>
    Private sArray() As String
    ''' <summary>
    ''' Posted sheet value plus one, so "0-3-4" gives "1". It is written to the integer column "sh"
    ''' as a string.
    ''' </summary>
    Private sSheetNo As String    'AdvFileUploaderXMl
    ''' <summary>
    ''' Row taken from sArray(1). Together with lC, sSheetNo and sFldId it identifies the cell whose
    ''' records are replaced or deleted.
    ''' </summary>
    Private lR As Integer
    Private lC As Integer
    Private sFldId As String
    '上传文件
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If
        End If

        ' Without a connection in session, the client is told to hide the dialog and show message
        ' S00272, and no operation runs.
        If Session("conn") Is Nothing Then
            errWindow.innerScript(Me, "uploadDialog.hide();feedback(""" & mRm.GetString("S00272") & """);", "JavaScript", "showMsgClientScript", True, 0)
            Exit Sub
        End If

        m_oDba = Me.DBPub.CreateDBA_Local(thisConn.conn)

        If Not IsPostBack Then
            ' The book key comes from query parameter "k" on the first request only. It lives in
            ' ViewState so postbacks keep it and every insert and delete filters on it as "kk".
            Me.ViewState("thisBookKey") = Request.QueryString("k")
        End If

        msOpType = Request.Form("OpType")
        ' A request without OpType (the initial page load) stops here, before ExtraParas is
        ' parsed.
        If msOpType Is Nothing Then
            Exit Sub
        End If
        ' Delete requests are posted directly rather than through the form controls, so ExtraParas
        ' and hidFldId are copied from the form into the controls before parsing.
        If msOpType = "DeleteFile" Or msOpType = "DeleteImage" Or msOpType = "DeleteLink" Then
            If Request.Form("ExtraParas") IsNot Nothing Then
                Me.ExtraParas.Value = Request.Form("ExtraParas")
            End If
            If Request.Form("hidFldId") IsNot Nothing Then Me.hidFldId.Value = Request.Form("hidFldId")
        End If
        ' ExtraParas must look like "name|sheet-row-col". For example, "abc|0-3-4" gives name
        ' "abc", sheet "1", row 3, column 4. Without a "|" or with fewer than three dash parts,
        ' the indexing below throws.
        sRandomFileName = Me.ExtraParas.Value.Split("|")(0)

        sArray = Me.ExtraParas.Value.Split("|")(1).Split("-")

        sSheetNo = CStr(CDbl(sArray(0)) + 1)
        lR = CInt(sArray(1))
        lC = CInt(sArray(2))

        sFldId = Me.hidFldId.Value

        '介绍此switch的DeleteFile
        If msOpType = "InsertFile" Or msOpType = "InsertImage" Then
            insertFile()
        ElseIf msOpType = "DeleteFile" Or msOpType = "DeleteImage" Or msOpType = "DeleteLink" Then
            deleteFile()

        ElseIf msOpType = "InsertLink" Then
            msUrl = Request.Form("hidUrl")
            insertLink()
        End If

    End Sub
    '超链接
    Private Function insertLink() As Boolean
        Dim sJS As String
        ' The client callback is feedback(empty, name, opType, url). Only the URL is
        ' JavaScript-encoded here.
        sJS = "<script language=""javascript"">"
        Dim sPath As String = ""
        Dim sDisplay As String = msUrl
        sJS &= "feedback(""" & _
                "" & """, """ & _
                sRandomFileName & """, """ & _
                Me.msOpType & """, """ & _
                HttpUtility.JavaScriptStringEncode(sDisplay) & """);"
        sJS &= "</script>"
        Page.ClientScript.RegisterStartupScript(Me.GetType, "upload_notifier", sJS)


        ' Columns are filled from index 1 up to 12; element 0 is left unset.
        Dim dbCol(12) As ESCommon.CESType_dbCol
        DBPub.SetDbCol(dbCol(1), ViewState("thisBookKey"), "kk", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(dbCol(2), sRandomFileName, "no", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(dbCol(3), 1, "state", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
        DBPub.SetDbCol(dbCol(4), sRandomFileName, "name", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        ' Link rows are marked with the type "@URL" and an empty path, and the URL itself is
        ' stored as both display text and file name.
        DBPub.SetDbCol(dbCol(5), "@URL", "type", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(dbCol(6), sPath, "path", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(dbCol(7), sFldId, "rtfId", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(dbCol(8), sSheetNo, "sh", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
        DBPub.SetDbCol(dbCol(9), lR, "r", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
        DBPub.SetDbCol(dbCol(10), lC, "c", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)

        DBPub.SetDbCol(dbCol(11), sDisplay, "display", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(dbCol(12), sDisplay, "fileName", ESCommon.CESEnum_DataType.String, False, "=", False, False)


        ' Unlike insertFile, no earlier row for the same cell is removed before this insert.
        m_oDba.InsertTable("case_link", dbCol, "", "")
    End Function
    '删除文件
    Private Function deleteFile() As Boolean
        ' The fallback JSON is overwritten once removePicFromXMl returns. If the delete throws,
        ' nothing is written here.
        Dim sResponseJson As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        ' Deletes from case_pic for DeleteImage and from case_link for DeleteFile and DeleteLink,
        ' matching book, sheet, row, column and field.
        removePicFromXMl(sSheetNo, lR, lC, sFldId)
        Dim returnHashTable As New Hashtable
        returnHashTable.Add("isOk", True)
        sResponseJson = publicCls.toJson(returnHashTable, False)
        ' The response carries the JSON and an "xh-id" header computed from the request headers.
        ' It is flushed and closed, so no page markup is sent after it.
        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
        Response.Write(sResponseJson)
        Response.Flush()
        Response.Close()
    End Function
    '插入图片或文件方法
    Private Function insertFile() As Boolean
        Dim bIsError As Boolean = False
        Dim sJScriptHead As String
        sJScriptHead = "<script language=""javascript"">"

        Dim sPath As String = String.Empty
        Dim sExtendName As String = String.Empty
        Dim sFileName As String = String.Empty
        If (Not File1.PostedFile Is Nothing) AndAlso (File1.PostedFile.ContentLength > 0) Then
            Try
                ' Keeps only the part after the last backslash, so a client path like
                ' "C:\docs\pic.png" gives "pic.png".
                Dim sArray() As String = Split(File1.PostedFile.FileName, "\")
                sFileName = sArray(sArray.Length - 1)
                ' When there is no dot, InStrRev returns 0, and Mid from 1 makes the whole name
                ' the extension.
                sExtendName = Mid(sFileName, InStrRev(sFileName, ".") + 1)

                Dim sTempValue As String = sRandomFileName & "_" & sFileName
                ' The target folder is "chart" beside the page's parent folder. The saved name is
                ' "<random>_<original>", e.g. "abc_pic.png".
                Dim sBaseDir As String = Path.GetFullPath(Server.MapPath("..") & "\chart\")
                sPath = Path.GetFullPath(sBaseDir & sTempValue)
                ' The file is saved only if the resolved path still starts with the chart folder
                ' and names something inside it. Its extension must also not be on the
                ' IsServerExecutable list.
                Dim bInBase As Boolean = sPath.StartsWith(sBaseDir, StringComparison.OrdinalIgnoreCase) AndAlso _
                    sPath.Length > sBaseDir.Length AndAlso Not IsServerExecutable(Path.GetExtension(sPath))
                If bInBase Then
                    File1.PostedFile.SaveAs(sPath)
                End If

                ' Success is judged by the file existing after SaveAs, so an earlier file with the
                ' same name also counts.
                If bInBase AndAlso System.IO.File.Exists(sPath) Then
                    ' URL-encoding of the stored name is the default; it is skipped only when the
                    ' LinkURLEncode setting exists and is not "1".
                    If ConfigurationManager.AppSettings("LinkURLEncode") Is Nothing OrElse _
                        ConfigurationManager.AppSettings("LinkURLEncode") = "1" Then

                        sJScriptHead &= "feedback(""" & _
                            "" & """, """ & _
                            HttpUtility.JavaScriptStringEncode(Server.UrlPathEncode(sTempValue)) & """, """ & _
                            Me.msOpType & """,""" & _
                            HttpUtility.JavaScriptStringEncode(sFileName) & """);"
                    Else
                        sJScriptHead &= "feedback(""" & _
                            "" & """, """ & _
                            HttpUtility.JavaScriptStringEncode(sTempValue) & """, """ & _
                            Me.msOpType & """,""" & _
                            HttpUtility.JavaScriptStringEncode(sFileName) & """);"

                    End If

                Else
                    ' A rejected path or a missing file after saving both report S00270 and mark
                    ' the request as failed.
                    sJScriptHead &= "feedback(""" & mRm.GetString("S00270") & """);"
                    bIsError = True
                End If
            Catch ex As Exception
                sJScriptHead &= "feedback(""" & mRm.GetString("S00270") & ": " & ex.Message & """);"
                bIsError = True
            End Try
        Else
            ' An absent or empty upload is treated as an error.
            sJScriptHead &= "feedback(""" & mRm.GetString("S00270") & """);"
            bIsError = True
        End If
        sJScriptHead &= "</script>"
        Page.ClientScript.RegisterStartupScript(Me.GetType, "upload_notifier", sJScriptHead)
        ' On any error the callback has already been registered and the database is left
        ' untouched.
        If bIsError Then
            insertFile = False
            Exit Function
        End If

        ' Any earlier record for the same cell and field is removed first, so a new upload
        ' replaces the old one in the table that matches the op type.
        removePicFromXMl(sSheetNo, lR, lC, sFldId)
        ' Images go to case_pic with ten columns. Files go to case_link with two more columns,
        ' display and fileName, both holding the original file name.
        If Me.msOpType = "InsertImage" Then
            Dim dbCol(10) As ESCommon.CESType_dbCol

            DBPub.SetDbCol(dbCol(1), ViewState("thisBookKey"), "kk", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(2), sRandomFileName, "no", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(3), 1, "state", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
            DBPub.SetDbCol(dbCol(4), sRandomFileName, "name", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            ' The type column gets the extension with a leading dot, e.g. ".png". The path column
            ' gets the full server path.
            DBPub.SetDbCol(dbCol(5), "." & sExtendName, "type", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(6), sPath, "path", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(7), sFldId, "rtfId", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(8), sSheetNo, "sh", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
            DBPub.SetDbCol(dbCol(9), lR, "r", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
            DBPub.SetDbCol(dbCol(10), lC, "c", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)

            m_oDba.InsertTable("case_pic", dbCol, "", "")

        ElseIf Me.msOpType = "InsertFile" Then
            Dim dbCol(12) As ESCommon.CESType_dbCol

            DBPub.SetDbCol(dbCol(1), ViewState("thisBookKey"), "kk", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(2), sRandomFileName, "no", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(3), 1, "state", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
            DBPub.SetDbCol(dbCol(4), sRandomFileName, "name", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(5), "." & sExtendName, "type", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(6), sPath, "path", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(7), sFldId, "rtfId", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(8), sSheetNo, "sh", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
            DBPub.SetDbCol(dbCol(9), lR, "r", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
            DBPub.SetDbCol(dbCol(10), lC, "c", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)

            DBPub.SetDbCol(dbCol(11), sFileName, "display", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(dbCol(12), sFileName, "fileName", ESCommon.CESEnum_DataType.String, False, "=", False, False)
            m_oDba.InsertTable("case_link", dbCol, "", "")
        End If

        insertFile = True
    End Function

    Private Sub removePicFromXMl(ByVal sheetNo As String, ByVal r As Integer, ByVal c As Integer, ByVal fldId As String)
        Dim iOp As Integer = 0
        ' Only the image operations use case_pic. InsertFile, DeleteFile and DeleteLink all fall
        ' through to case_link.
        If Me.msOpType = "InsertImage" Or Me.msOpType = "DeleteImage" Then
            iOp = 1
        End If

        Dim sCaseTable As String = IIf(iOp > 0, "case_pic", "case_link")

        ' All five columns are equality filters, so only rows of this book, sheet, row, column and
        ' field are deleted.
        Dim dbCol(5) As ESCommon.CESType_dbCol
        DBPub.SetDbCol(dbCol(1), ViewState("thisBookKey"), "kk", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(dbCol(2), sheetNo, "sh", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
        DBPub.SetDbCol(dbCol(3), r, "r", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
        DBPub.SetDbCol(dbCol(4), c, "c", ESCommon.CESEnum_DataType.Integer, False, "=", False, False)
        DBPub.SetDbCol(dbCol(5), fldId, "rtfId", ESCommon.CESEnum_DataType.String, False, "=", False, False)
        m_oDba.DeleteTable(sCaseTable, dbCol, "", "")
    End Sub

    Private Shared Function IsServerExecutable(ByVal sExt As String) As Boolean
        ' The extension is trimmed, stripped of leading dots and lowercased, so ".ASPX" from
        ' Path.GetExtension matches "aspx". An empty extension matches nothing and returns False.
        If sExt Is Nothing Then Return False
        Dim sList() As String = {"aspx", "asp", "asa", "asax", "ascx", "ashx", "asmx", "axd", "cdx", "cer", "cshtml", "vbhtml", "master", "rem", "soap", "svc", "shtml", "shtm", "stm", "idc", "htr", "php"}
        Return Array.IndexOf(sList, sExt.Trim().TrimStart("."c).ToLowerInvariant()) >= 0
    End Function


End Class
