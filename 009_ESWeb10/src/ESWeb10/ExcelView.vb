Imports System.Web.HttpUtility
Imports Microsoft.VisualBasic

Namespace ESWeb10
''' <summary>
''' Shared helpers that turn one spreadsheet cell into an HTML fragment: an image, a hyperlink or
''' encoded text. The cell is a Hashtable keyed by short strings such as "v", "src", "s", "txt",
''' "colSpan", "rowSpan" and "link". Image and link markup point under ../chart/ and call page
''' script hooks (clickImage, createMenu, GotoLink), each guarded by an existence check where the
''' hook is optional. Image sizing reads column widths from row 0 of arrT and row heights from
''' column 0 of each row. stdType2TdStyle maps a numeric display type to an editStyle.
''' </summary>
Public Class ExcelView

    Shared Function stdType2TdStyle(ByVal stdType As Integer, Optional ByRef tdStyle As editStyle = editStyle.textbox) As editStyle
        '前端顯示方式：0 無、1 文字、2 數字、3 下拉式選單、4 樹狀選單、5 串行選單、6 圖表、7 動態圖表、8 日期、9文字區塊、10顏色、11 公式、12 超連結
        tdStyle = stdType
        Select Case stdType
            Case 3
                tdStyle = editStyle.dropdown
            Case 4
                tdStyle = editStyle.tree
            Case 5
                tdStyle = editStyle.list
            Case Else
                ' Every other positive type falls back to textbox, e.g. 8 (date) or 12
                ' (hyperlink).
                If stdType > 0 Then tdStyle = editStyle.textbox
        End Select
        Return tdStyle
    End Function
    Shared Function MakeImg(ByRef oCell As Hashtable, ByVal sheetNo As Integer, ByVal r As Long, ByVal c As Long, ByVal arrT As ArrayList, ByVal mRm As System.Resources.ResourceManager) As String
        Dim sVal As String
        ' No markup is produced unless the cell has a non-empty "v" and a "src" key.
        If getProp(oCell, "v", "") = "" Then Return ""
        If Not oCell.ContainsKey("src") Then Return ""

        Dim sKey As String = oCell("src")
        Dim sEvent, sStyle, sWidth, sHeight As String
        sEvent = ""
        sStyle = ""
        sVal = "<img class='contextmenu1' style='cursor:hand;' title='" & mRm.GetString("S00273") & "' onclick='if (window.clickImage) clickImage();' "

        ' An "s" value above -1 adds the hover menu hook; images pass 1 to createMenu, links pass
        ' 0.
        If CInt(oCell("s")) > -1 Then
            sVal &= "onmouseenter='if (window.createMenu) createMenu(1);' src='" & System.Web.HttpUtility.HtmlAttributeEncode("../chart/" & sKey) & "'"
        Else
            sVal &= "src='" & System.Web.HttpUtility.HtmlAttributeEncode("../chart/" & sKey) & "'"
        End If


        sStyle = "style='border:0;"
        Dim a, b, i As Long
        Dim dWidth, dHeight As Double
        sWidth = ""
        '計算寬度
        If Not oCell.ContainsKey("colSpan") Then
            ' A single-column image takes that column's width from row 0, or "100%" when none is
            ' set.
            sWidth = If(arrT(0)(c).containskey("width"), arrT(0)(c)("width"), "100%")
        Else
            a = c
            b = c + oCell("colSpan") - 1
            dWidth = 0
            For i = a To b
                If arrT(0)(i).containskey("width") Then
                    sWidth = arrT(0)(i)("width")
                    ' Width strings are taken to end in a two-letter unit such as "pt"; the unit
                    ' is cut off and the numbers summed, e.g. "40pt" + "50pt" = 90. Columns
                    ' without a width add nothing.
                    dWidth += sWidth.Substring(0, sWidth.Length - 2)
                End If
            Next
            If dWidth > 0 Then
                ' 10 is subtracted from the sum, so 90 becomes "80pt".
                sWidth = (dWidth - 10).ToString() & "pt"
            Else
                sWidth = "100%"
            End If
        End If
        If sWidth.Length > 0 Then sStyle &= "width:" & sWidth & ";"

        sHeight = ""
        '計算高度
        If Not oCell.ContainsKey("rowSpan") Then
            sHeight = If(arrT(r)(0).containskey("height"), arrT(r)(0)("height"), "100%")
        Else
            a = r
            b = r + oCell("rowSpan") - 1
            dHeight = 0
            For i = a To b
                If arrT(i)(0).containskey("height") Then
                    sHeight = arrT(i)(0)("height")
                    ' Heights follow the same pattern, less 6: "20pt" + "25pt" gives "39pt".
                    dHeight += sHeight.Substring(0, sHeight.Length - 2)
                End If
            Next
            If dHeight > 0 Then
                sHeight = (dHeight - 6).ToString() & "pt"
            Else
                sHeight = "100%"
            End If
        End If
        If sHeight.Length > 0 Then sStyle &= "height:" & sHeight & ";"

        sVal &= sStyle & "'></img>"
        Return sVal
    End Function
    Shared Function MakeHref(ByRef oCell As Hashtable, ByVal page As System.Web.UI.Page) As String
        Dim sVal As String
        If getProp(oCell, "v", "") = "" Then Return ""
        If Not oCell.ContainsKey("src") Then Return ""
        sVal = "<a href='"
        Dim sKey As String = oCell("src")
        Dim sEncodeUrl As String = System.Configuration.ConfigurationManager.AppSettings("LinkURLEncode")
        ' When the setting is missing or "1", src must start with "../chart/". That prefix is
        ' removed, the rest is path-encoded and the prefix is added back, e.g. "../chart/a b.pdf"
        ' becomes "../chart/a%20b.pdf".
        If sEncodeUrl Is Nothing OrElse sEncodeUrl = "1" Then
            sVal &= System.Web.HttpUtility.HtmlAttributeEncode("../chart/" & page.Server.UrlPathEncode(sKey.Substring(Len("../chart/"))))
        Else
            sVal &= System.Web.HttpUtility.HtmlAttributeEncode(sKey)
        End If
        sVal &= "'"
        sVal &= " id='" & System.Web.HttpUtility.HtmlAttributeEncode(CStr(oCell("v"))) & "'"

        sVal &= " Target='_blank'"
        sVal &= " class=contextmenu0"

        sVal &= " onclick='if (window.clickImage) clickImage();'"

        If CInt(oCell("s")) > -1 Then
            sVal &= " onmouseenter='if (window.createMenu) createMenu(0);'"
        End If
        sVal &= " >"
        sVal &= System.Web.HttpUtility.HtmlEncode(CStr(oCell("txt"))) & "</a>"
        Return sVal

    End Function

    Shared Function MakeTxt(ByRef oCell As Hashtable, ByVal r As Long, ByVal c As Long, ByVal kk As String) As String
        Dim sVal As String = ""
        If oCell.ContainsKey("txt") Then
            sVal = oCell("txt")
        End If
        ' Missing or empty text becomes one space, which renders as &nbsp; so the cell keeps
        ' content.
        If sVal Is Nothing OrElse sVal.Length = 0 Then sVal = " "
        ' Text is HTML-encoded before the tags are added. CRLF is replaced before LF so each line
        ' break yields one <br>.
        sVal = System.Web.HttpUtility.HtmlEncode(sVal).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>").Replace(" ", "&nbsp;")
        If oCell.ContainsKey("link") Then
            ' GotoLink receives the cell's link value unquoted, then the row, the column and kk
            ' quoted as a string.
            sVal = "<a href='#' onclick=""javascript:GotoLink(" & oCell("link") & "," & r & "," & c & ",'" & kk & "');"">" & sVal & "</a>"
        End If

        Return sVal
    End Function
End Class
End Namespace
