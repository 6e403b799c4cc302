Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Data.OleDb.OleDbCommand
Imports System.Data.OleDb.OleDbDataReader
Imports dhRichClient

Imports System.web
Imports System.Web.Mail

Imports ESWeb10.inc
Imports ESCmp
Imports ESCommon

Public Class getDloadRtUrl
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private thisBookData As BookData
    Dim mhBookDatas As Hashtable
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim hStuff As Hashtable = New Hashtable
        Dim sJsonTxt As String = "{isOk:false,errNum:-2,errMsg:'error'}"

        ' Without a "conn" session entry the page replies with errNum -2.
        If Session("conn") Is Nothing Then
            hStuff.Add("isOk", False)
            hStuff.Add("errNum", -2)
            hStuff.Add("errMsg", mRm.GetString("S00272"))
            sJsonTxt = toJson(hStuff, False)
            Response.AppendHeader("xh-id", getXHID(Request.Headers))
            Response.Write(sJsonTxt)
            Response.Flush()
            Response.Close()
            Exit Sub
        End If
        Dim emlTmp As ESCore.ESTmp
        ' When "sTid" is missing or blank, the page ends without writing any JSON.
        If If(Request("sTid"), "").Trim = "" Then Exit Sub
        Dim sTid As String
        Dim sFilePath As String
        Dim sFilePathForClient As String

        Dim sFilePathForClientx As String
        sFilePathForClientx = Server.MapPath("../chart")
        sFilePathForClient = ("../chart")

        Dim sFileTmpName As String
        Dim sFileExt As String
        Randomize()
        ' This local sTid is a new file name base, not the requested id. It joins Timer, the
        ' seconds since midnight, with Rnd(): for example "45296.5" & "0.7055475" gives
        ' "45296.50.7055475".
        sTid = Timer & Rnd()
        sFileExt = String.Empty


        ' Physical target path with no extension, handed to GetTmpFile together with the requested
        ' id.
        sFilePathForClientx = Server.MapPath("../chart") & "\" '文件实际路径
        sFilePathForClientx = sFilePathForClientx + sTid

        emlTmp = New ESCore.ESTmpClass_2
        With emlTmp
            .conn(thisConn.m_state, Nothing)

            ' On failure, errWindow.ResponseErr reports the error number minus vbObjectError, and
            ' no JSON is written.
            If .GetTmpFile(Request("sTid").Trim, sFilePathForClientx, "", Nothing, Nothing, sFileExt, True, True) = False Then
                errWindow.ResponseErr(Me, .errNumber - vbObjectError, .errDescription)
                emlTmp = Nothing
                Exit Sub
            End If
        End With
        emlTmp = Nothing
        sFileTmpName = sTid
        ' The name uses whatever sFileExt holds after the GetTmpFile call; if it is still empty,
        ' the name ends in a bare dot.
        sFileTmpName = sFileTmpName & "." & sFileExt

        sFilePath = sFilePathForClient & "/" & sFileTmpName

        sFilePath = sFilePath


        hStuff.Add("isOk", True)
        ' The client gets a relative URL such as "../chart/<name>.<ext>", which points into the
        ' same folder as the physical path above.
        hStuff.Add("sRturl", sFilePath)
        sJsonTxt = toJson(hStuff, False)
        Response.AppendHeader("xh-id", getXHID(Request.Headers))
        Response.Write(sJsonTxt)
        Response.Flush()
        Response.Close()

    End Sub

End Class
