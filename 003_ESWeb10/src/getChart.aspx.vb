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

Imports System.Xml
Imports ESCore
Imports ESCal
Imports ESSheet
Imports ESCommon

Imports ESSa
Imports ESWeb10.inc
Imports ESWeb10.PubWeb
Public Class getChart
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Value list built from the posted "data" field in Page_Load; updateChart passes it unchanged
    ''' to chartCLs.setChart.
    ''' </summary>
    Dim mArrv As ArrayList
    ''' <summary>
    ''' Error state shared by Page_Load and updateChart and read once at the end to build the reply:
    ''' -69 means a missing path or type, -84 an exception in Page_Load, and -89 an exception from
    ''' setChart.
    ''' </summary>
    Dim mbHasError As Boolean = False
    Dim miErrNum As Integer = 0
    Dim msErrMsg As String = ""
    Dim thisBookData As BookData
    Dim thisBookKey As String
    Dim mhBookDatas As Hashtable
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Page_Init runs before Page_Load, so mhBookDatas is ready when Page_Load looks up the
        ' book under the query key "k".
        mhBookDatas = CType(Session("bookDatas"), Hashtable)
    End Sub
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sJsonTxt As String = "{isOk:false,errNum:-51,errMsg:'error'}"
        Dim hStuff As Hashtable = New Hashtable
        ' Without a "conn" session entry the page replies with errNum -2 and stops before touching
        ' any book data.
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
        Try
            Dim s As String
            Dim sPath As String
            Dim sTp As String
            thisBookKey = Request.QueryString("k")
            ' A Hashtable returns Nothing for an unknown key, so a bad "k" leaves thisBookData
            ' empty; updateChart then throws when it reads TpXml, and the Catch below reports -84.
            thisBookData = mhBookDatas(thisBookKey)

            Dim sData As String
            sPath = Request.Form("p")
            sTp = Request.Form("t")
            sData = Request.Form("data")
            mArrv = joinClnArrvToSession(sData, Me.Page, thisBookKey, False)

            ' An empty "p" or "t" is rejected with -69 before any path mapping or number parsing.
            If sPath = "" Or sTp = "" Then
                mbHasError = True
                miErrNum = -69
                msErrMsg = "未指定图表类型或路径。"
            Else
                ' Only the text after the last "/" is kept and joined to the chart folder. For
                ' example "x/y/c1.png?1" becomes MapPath("../chart/") + "c1.png?1", and the next
                ' line strips the "?1". With no "/", LastIndexOf gives -1 and the whole value is
                ' kept.
                sPath = Server.MapPath("../chart/") + sPath.Substring(sPath.LastIndexOf("/") + 1)
                If Right(sPath, 2) = "?1" Then sPath = Left(sPath, sPath.Length - 2)
                ' Integer.Parse throws on a non-numeric "t", which ends in -84. When updateChart
                ' returns False without setting an error, miErrNum and msErrMsg keep their initial
                ' 0 and "".
                If Not updateChart(sPath, Integer.Parse(sTp), s) Then
                    mbHasError = True
                Else
                    mbHasError = False
                End If
            End If
        Catch ex As Exception
            mbHasError = True
            miErrNum = -84
            msErrMsg = ex.Message
        End Try
        ' isOk is always sent; errNum and errMsg are added only on failure.
        hStuff.Add("isOk", Not mbHasError)
        If mbHasError Then
            hStuff.Add("errNum", miErrNum)
            hStuff.Add("errMsg", msErrMsg)
        End If
        sJsonTxt = toJson(hStuff, False)
        Response.AppendHeader("xh-id", getXHID(Request.Headers))
        Response.Write(sJsonTxt)
        Response.Flush()
        Response.Close()
    End Sub
    Private Function updateChart(ByVal filePath As String, ByVal chartType As Integer, ByVal s As String) As Boolean
        Dim xmlTp As New XmlDocument()
        ' The book's template XML is stored encrypted in TpXml and is decrypted before parsing.
        xmlTp.LoadXml(Decrypt(thisBookData.TpXml, 0))
        Dim xmlX As XmlElement = xmlTp.DocumentElement
        ' Only the first "charts" element in the whole document is used; Item(0) gives Nothing
        ' when there is none, and the function then returns its default False.
        Dim xmlChartsObj As XmlElement = xmlX.GetElementsByTagName("charts").Item(0)

        If xmlChartsObj Is Nothing Then Exit Function
        If xmlChartsObj.ChildNodes.Count = 0 Then Exit Function
        Dim xmlChartObj As XmlElement = Nothing
        ' Only direct child "chart" elements with no namespace are checked, and the first whose
        ' fileName equals the fully mapped path wins, so a value stored in any other form never
        ' matches.
        For Each oNode As XmlNode In xmlChartsObj.ChildNodes
            Dim oEl As XmlElement = TryCast(oNode, XmlElement)
            If oEl IsNot Nothing AndAlso oEl.LocalName = "chart" AndAlso oEl.NamespaceURI = "" _
                AndAlso oEl.HasAttribute("fileName") AndAlso oEl.GetAttribute("fileName") = filePath Then
                xmlChartObj = oEl
                Exit For
            End If
        Next
        If xmlChartObj Is Nothing Then
            Exit Function
        End If

        ' The new type is written into the parsed node before setChart reads it. A chart with no
        ' "chartType" child throws here, outside the Try below, so Page_Load reports -84 instead
        ' of -89.
        xmlChartObj.SelectSingleNode("chartType").InnerText = CStr(chartType)

        Try
            ' setChart's return value becomes the result, and its exceptions are turned into -89.
            updateChart = chartCLs.setChart(xmlChartObj, mArrv)
        Catch ex As Exception
            mbHasError = True
            miErrNum = -89
            msErrMsg = ex.Message
            updateChart = False
        End Try

    End Function
End Class
