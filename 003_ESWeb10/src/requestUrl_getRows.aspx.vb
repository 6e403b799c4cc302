' Serves one block of rows from a sheet held in session as HTML table markup inside a JSON reply.
' Page_Init1 takes the session's bookDatas table. Page_Load then reads the book key, sheet number,
' first row, row count and header flag from the query string, slices the sheet's row list, and
' hands the slice to MakeHtmlMain and, when asked, to MakeHtmlLeft. Any exception is caught and
' recorded through pushErr_. The reply carries either errNum/errMsg or the built markup under main
' and left.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Web.UI

Public Class RequestUrl_getRows1
    Inherits ESWeb10.ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Zero means success; Page_Load tests this to choose between the error keys and the markup
    ''' keys in the reply.
    ''' </summary>
    Private errNumber As Integer = 0
    Private errDesc As String = "unknow error"
    Private thisBookKey As String
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Runs at Init, before Page_Load, so mhBookDatas is set when the load reads it; if the session
    ''' has no bookDatas it stays Nothing, the later lookup throws, and Page_Load reports that as
    ''' error -41.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Me.mhBookDatas = CType(Me.Session("bookDatas"), Hashtable)
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lcaJsReturn As String
        Dim rowH As String = ""
        Dim sideH As String = ""
        Dim lNeedSideH As Boolean = False
        Try
            ' Without a conn in session the request fails at once with code -35 and the resource
            ' text S00272.
            If (Me.Session("conn") Is Nothing) Then
                Err.Raise(-35, Nothing, mRm.GetString("S00272"))
            End If
            Me.thisBookKey = Me.Request.QueryString("k")
            Dim sheetNo As Integer
            Dim lMBegin As Int64
            Dim lN As Int64
            sheetNo = CInt(Me.Request.QueryString("sheetNo"))
            lMBegin = CLng(Me.Request.QueryString("begin"))
            lN = CLng(Me.Request.QueryString("n"))
            lNeedSideH = (Me.Request.QueryString("header") = "1")
            ' Each element of ArrV is one sheet, indexed by sheetNo as given; an index out of
            ' range throws and is reported as error -41.
            Dim rngs As ArrayList = mhBookDatas(Me.thisBookKey).ArrV
            Dim curSheet = rngs(sheetNo)

            '取 mBengin   mBegin + lN -1
            Dim curRange As ArrayList = curSheet.GetRange(lMBegin, lN)

            ' GetRange(begin, n) takes rows begin through begin+n-1, e.g. begin=100, n=50 gives
            ' rows 100..149, and throws if that runs past the sheet; index 0 of the slice is row
            ' begin, so both builders add begin to each local index to get the sheet row.
            MakeHtmlMain(rowH, curRange, lMBegin, sheetNo)
            If lNeedSideH Then
                MakeHtmlLeft(sideH, curRange, lMBegin)
            End If
        Catch COMEx As COMException
            ' A COM error keeps its own code, and its message is prefixed with the declaring type
            ' and method that raised it.
            pushErr_(COMEx.ErrorCode, COMEx.TargetSite.DeclaringType.FullName + "." + COMEx.TargetSite.Name + ": " + COMEx.Message)
        Catch ex As Exception
            pushErr_(-41, ex.Message)
        End Try
        Dim result As New Hashtable
        ' isOk is true only when no catch ran; main and left are sent only in that case.
        result.Add("isOk", Me.errNumber = 0)
        If Me.errNumber <> 0 Then
            result.Add("errNum", Me.errNumber)
            result.Add("errMsg", Me.errDesc)
        Else
            result.Add("main", rowH)
            If lNeedSideH Then
                result.Add("left", sideH)
            End If
        End If
        lcaJsReturn = publicCls.toJson(result, False)
        ' The response is flushed and closed right after the JSON is written, so only the JSON
        ' reaches the client.
        Me.Response.Write(lcaJsReturn)
        Me.Response.Flush()
        Me.Response.Close()
    End Sub
    ''' <summary>
    ''' Encodes a value for a single-quoted attribute; the Replace makes sure ' is written as
    ''' &amp;#39;, since all markup built here quotes attributes with '.
    ''' </summary>
    Private Shared Function AttrText(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(Convert.ToString(value)).Replace("'", "&#39;")
    End Function
    Private Sub pushErr_(ByVal num As Integer, ByVal desc As String)
        Me.errNumber = num
        Me.errDesc = desc
    End Sub
    ''' <summary>
    ''' Builds one tr per row of arrT. Element 0 of each row is a row-level table (s, height, width)
    ''' used for the row's leading th; elements 1..lLastC are the cells, each a Hashtable. Each td
    ''' carries x = sheet row (begin + r) and y = column index, e.g. r=2 in a slice starting at 100
    ''' gives x=102.
    ''' </summary>
    Private Sub MakeHtmlMain(ByRef sHtml As String, ByRef arrT As ArrayList, ByVal begin As Int64, ByVal sh As Integer)
        Dim col As Int64
        Dim style As editStyle

        Dim lLastR As Int64 = arrT.Count - 1
        '不知道列宽，取构体的第一个吧
        Dim lLastC As Int64 = arrT(0).count - 1
        Dim hash As Hashtable
        Dim r As Int64

        Dim sBd As New StringBuilder
        Dim sT As New StringBuilder
        For r = 0 To lLastR

            Dim arr As ArrayList = arrT(r)
            hash = arr(0)
            sBd.Append("<tr")

            ' A hidden row collapses to zero height but keeps its place; otherwise a stored height
            ' is applied to the tr.
            If hash.ContainsKey("s") AndAlso hash("s") = editStyle.hidden Then
                sBd.Append(" style='visibility:hidden;height:0pt;'")
            ElseIf hash.ContainsKey("height") Then
                sBd.Append(" style='height:" & hash("height") & ";'")
            End If
            sBd.Append(">")
            sBd.Append("<th name='th'")
            Dim sStyle As String = ""
            If hash.ContainsKey("height") Then
                sStyle &= "height:" & hash("height") & ";"
            End If
            If hash.ContainsKey("width") Then
                sStyle &= "width:" & hash("width") & ";"
            End If
            If sStyle.Length > 0 Then sBd.Append(" style='" & sStyle & "'")
            sBd.Append("></th>")
            For col = 1 To lLastC
                hash = arr(col)
                sBd.Append("<td x=" + (begin + r).ToString() + " y=" + col.ToString())

                '输出cell的变量，添加一些和其他不同的内容。比如border，styles等
                If hash.ContainsKey("css") Then
                    sBd.Append(" class='" & AttrText(hash("css")) & "'")
                End If

                ' Cells without s get -1, which keeps v off the cell through the style >= 0 test
                ' below.
                If hash.ContainsKey("s") Then
                    style = CType(hash("s"), editStyle)
                Else
                    style = -1
                End If
                Dim lAuto As String = ""
                If hash.ContainsKey("auto") Then
                    sBd.Append(" auto='" & AttrText(hash("auto")) & "'")
                End If
                ' sHide, hidden and slave cells are written as self-closing td with no content; a
                ' slave cell also carries its rowSpan and colSpan values.
                If style = editStyle.sHide Then
                    sBd.Append(" style='display:none;' />")

                ElseIf style = editStyle.hidden Then
                    sBd.Append(" style='visibility:hidden;' />")
                ElseIf style = editStyle.slave Then
                    '说明有合并单元格关系
                    If hash.ContainsKey("rowSpan") Then
                        sBd.Append(" rowSpan='" & hash("rowSpan") & "'")
                    End If
                    If hash.ContainsKey("colSpan") Then
                        sBd.Append(" colSpan='" & hash("colSpan") & "'")
                    End If

                    sBd.Append(" />")

                Else
                    '是一个正常的单元格
                    If hash.ContainsKey("v") AndAlso style >= 0 Then
                        sBd.Append(" v='" & AttrText(hash("v")) & "'")
                    End If
                    Dim i As Integer
                    ' Every attribute name in cell.moAtts that the cell holds is copied through
                    ' under the same name, with its value encoded.
                    For i = 0 To cell.moAtts.Length - 1
                        If hash.ContainsKey(cell.moAtts(i)) Then
                            sBd.Append(" " + cell.moAtts(i) + "='" & AttrText(hash(cell.moAtts(i))) & "'")
                        End If
                    Next
                    sBd.Append(">")

                    Dim iBt As Integer
                    ' bt selects the content builder: 6 goes to ExcelView.MakeImg, 7 to MakeHref,
                    ' and any other value, including a missing bt (taken as 2), goes to MakeTxt.
                    If hash.ContainsKey("bt") Then
                        iBt = CInt(hash("bt"))
                    Else
                        iBt = 2
                    End If

                    If iBt = 6 Then '  图片

                        sBd.Append(ExcelView.MakeImg(hash, sh, begin + r, col, arrT, mRm))

                    ElseIf iBt = 7 Then
                        '超链接
                        sBd.Append(ExcelView.MakeHref(hash, Me))
                    Else
                        sBd.Append(ExcelView.MakeTxt(hash, begin + r, col, thisBookKey))
                    End If
                    sBd.Append("</td>")
                End If
            Next col
            sBd.Append("</tr>")
        Next r
        sHtml = sBd.ToString()

    End Sub
    ''' <summary>
    ''' Builds the row-number column: one tr per row with a th showing the sheet row number begin +
    ''' r, e.g. 100, 101, ... for a slice starting at 100. Each th is sized from the row's element
    ''' 0, the same source MakeHtmlMain uses, so the rows line up.
    ''' </summary>
    Private Sub MakeHtmlLeft(ByRef sHtml As String, ByRef arr As ArrayList, ByVal begin As Int64)
        '不知道行高，就取定位的第一个吧
        Dim lLastR As Int64 = arr.Count - 1
        Dim lLastC As Int64 = arr(0).count - 1

        Dim hash As Hashtable

        Dim r As Int64
        Dim sideH As New StringBuilder
        Dim sT As New StringBuilder
        For r = 0 To lLastR
            Dim rr As ArrayList = CType(arr(r), ArrayList)
            hash = rr(0)
            sideH.Append("<tr")
            If hash.ContainsKey("s") AndAlso hash("s") = editStyle.hidden Then
                sideH.Append(" style='visibility:hidden;height:0pt;'")
            End If
            sideH.Append(">")
            sideH.Append("<th name='th'")
            Dim sStyle As String = ""
            If hash.ContainsKey("height") Then
                sStyle &= "height:" & hash("height") & ";"
            End If
            If hash.ContainsKey("width") Then
                sStyle &= "width:" & hash("width") & ";"
            End If
            If sStyle.Length > 0 Then sideH.Append(" style='" & sStyle & "'")
            sideH.Append(">")
            sideH.Append((begin + r).ToString())
            sideH.Append("</th>")
            sideH.Append("</tr>")
        Next r
        sHtml = sideH.ToString()
    End Sub
End Class
