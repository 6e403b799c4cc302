Imports System.Text

Namespace ESWeb10
''' <summary>
''' 公用函数：单元格编号与属性、计算结果、字符转换、日期数值转换、会话数据的编码
''' </summary>
Public Module PubWeb
    ''' <summary>会话数据的编码方式</summary>
    Public Enum esSec_op
        EN_DECRYPT = 0
        kos_clnConvert = 1
    End Enum

    ''' <summary>mode 2: 双引号加倍，以放入双引号括起的字符串</summary>
    Public Function instead(ByVal s As String, ByVal mode As Integer) As String
        ' Nothing becomes "". Only mode 2 changes the text: a"b becomes a""b. Any other mode
        ' returns s unchanged.
        If s Is Nothing Then Return ""
        If mode = 2 Then Return s.Replace("""", """""")
        Return s
    End Function

    ''' <summary>单元格属性，没有时返回默认值</summary>
    Public Function getProp(ByVal h As Hashtable, ByVal key As String, ByVal defaultV As Object) As Object
        ' A null table or a missing key gives defaultV. A key that is present but holds Nothing
        ' returns Nothing, not the default.
        If h Is Nothing OrElse Not h.ContainsKey(key) Then Return defaultV
        Return h(key)
    End Function

    ''' <summary>设置单元格属性</summary>
    Public Sub appendProp(ByVal h As Hashtable, ByVal key As String, ByVal value As Object)
        ' The Hashtable indexer adds the key or overwrites its existing value.
        h(key) = value
    End Sub

    ''' <summary>单元格编号：表页_行_列</summary>
    Public Function joinId(ByVal sh As Integer, ByVal r As Long, ByVal c As Long) As String
        ' Sheet, row and column are joined with "_", so (1, 5, 3) gives "1_5_3". parseId splits
        ' this text back apart.
        Return sh & "_" & r & "_" & c
    End Function

    ''' <summary>
    ''' This is the inverse of joinId. Fewer than three parts, or a part that is not a number,
    ''' throws.
    ''' </summary>
    Public Sub parseId(ByVal id As String, ByRef sh As Integer, ByRef r As Integer, ByRef c As Integer)
        Dim a() As String = id.Split("_"c)
        sh = CInt(a(0))
        r = CInt(a(1))
        c = CInt(a(2))
    End Sub

    ''' <summary>计算结果中一个单元格（t 为 0 起的表页）的变化，没有时加入</summary>
    Private Function resultCell(ByVal arrResult As Hashtable, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer) As Hashtable
        ' The joinId key makes each cell appear once in arrResult. Later PushV, PushCss and PushDv
        ' calls for the same cell fill the same Hashtable instead of adding new entries.
        Dim key As String = joinId(sh, r, c)
        If Not arrResult.ContainsKey(key) Then
            Dim h As New Hashtable
            h("t") = sh
            h("r") = r
            h("c") = c
            arrResult(key) = h
        End If
        Return arrResult(key)
    End Function

    Public Sub PushV(ByRef arrResult As Hashtable, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal v As Object, ByVal txt As Object)
        ' Each call overwrites any v and txt already recorded for this cell. Keys set by other
        ' calls, such as css, are kept.
        Dim h As Hashtable = resultCell(arrResult, sh, r, c)
        h("v") = v
        h("txt") = txt
    End Sub

    Public Sub PushCss(ByRef arrResult As Hashtable, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal css As String)
        resultCell(arrResult, sh, r, c)("css") = css
    End Sub

    ''' <summary>数据有效性的结果：输入提示、出错警告及 ok（False 表示数据无效）</summary>
    Public Sub PushDv(ByRef arrResult As Hashtable, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal it As String, ByVal im As String,
            ByVal alertStyle As Integer, ByVal et As String, ByVal em As String, ByVal isType As Boolean, ByVal ibType As Boolean, ByVal ieType As Boolean,
            ByVal ime As Integer, ByVal ok As Boolean)
        ' Each call replaces the cell's whole dv table. Nothing from an earlier validation result
        ' is merged in.
        Dim dv As New Hashtable
        dv("it") = it
        dv("im") = im
        dv("as") = alertStyle
        dv("et") = et
        dv("em") = em
        dv("is") = isType
        dv("ib") = ibType
        dv("ie") = ieType
        dv("ime") = ime
        dv("ok") = ok
        resultCell(arrResult, sh, r, c)("dv") = dv
    End Sub

    ''' <summary>日期序列数转为日期文字</summary>
    Public Function numToDate(ByVal s As String) As String
        ' CDbl and ToString both follow the current culture. Text that is not a number throws.
        Return Date.FromOADate(CDbl(s)).ToString()
    End Function

    ''' <summary>日期转为日期序列数</summary>
    Public Function dateToNum(ByVal sDate As String) As Double
        ' The date text is parsed with the current culture, and unparseable text throws. Together
        ' with numToDate it converts between dates and OLE Automation serial numbers.
        Return CDate(sDate).ToOADate()
    End Function

    ''' <summary>把放入会话的文字编码为字节（Decrypt 还原）</summary>
    Public Function Encrypt(ByVal s As String) As Byte()
        ' The bytes are the UTF-8 form of the text. Nothing is stored as zero bytes.
        Return Encoding.UTF8.GetBytes(If(s, ""))
    End Function

    Public Function Decrypt(ByVal b() As Byte, Optional ByVal op As esSec_op = esSec_op.EN_DECRYPT) As String
        ' A null array gives "", matching Encrypt's treatment of Nothing.
        If b Is Nothing Then Return ""
        Return Encoding.UTF8.GetString(b)
    End Function

    ''' <summary>删除目录中两天前的文件（图表、下载等临时文件）</summary>
    Public Sub DeleteOldFileInDir(ByVal path As String)
        If Not System.IO.Directory.Exists(path) Then Exit Sub
        For Each f As String In System.IO.Directory.GetFiles(path)
            Try
                ' A file is deleted when its last write is more than 48 hours before the moment it
                ' is checked. An IOException, such as a locked file, skips that file only. Other
                ' exceptions, such as denied access, stop the loop.
                If System.IO.File.GetLastWriteTime(f) < Now.AddDays(-2) Then System.IO.File.Delete(f)
            Catch ex As System.IO.IOException
            End Try
        Next
    End Sub

    ''' <summary>列号的字母：1 为 A，27 为 AA</summary>
    Public Function ColCombiner(ByVal c As Long) As String
        Dim s As String = ""
        ' Each pass takes the lowest base-26 digit, with 1 to 26 mapping to A to Z. For example,
        ' 28 gives (27 Mod 26) = 1, "B", then c = 1 gives "A", producing "AB". Zero or a negative
        ' number gives "".
        While c > 0
            s = Chr(65 + CInt((c - 1) Mod 26)) & s
            c = (c - 1) \ 26
        End While
        Return s
    End Function

    ''' <summary>单元格地址，如 (3, 2) 为 B3</summary>
    Public Function CellCombiner(ByVal r As Long, ByVal c As Long) As String
        ' The column letters come first, then the row number.
        Return ColCombiner(c) & r
    End Function

    ''' <summary>单元格：moAtts 为输出到页面 td 上的属性</summary>
    Public Class cell
        Public Shared moAtts() As String = {"s", "fid", "bt", "rowSpan", "colSpan"}
    End Class

    ''' <summary>页面按名字引入的单元格输出函数（ESWeb10.ExcelView）</summary>
    Public Class ExcelView
        Public Shared Function MakeImg(ByRef oCell As Hashtable, ByVal sheetNo As Integer, ByVal r As Long, ByVal c As Long, ByVal arrT As ArrayList, ByVal mRm As System.Resources.ResourceManager) As String
            ' These members pass straight through to the namespace-level ExcelView with the same
            ' arguments, so pages can reach it through PubWeb.
            Return ESWeb10.ExcelView.MakeImg(oCell, sheetNo, r, c, arrT, mRm)
        End Function

        Public Shared Function MakeHref(ByRef oCell As Hashtable, ByVal page As System.Web.UI.Page) As String
            Return ESWeb10.ExcelView.MakeHref(oCell, page)
        End Function

        Public Shared Function MakeTxt(ByRef oCell As Hashtable, ByVal r As Long, ByVal c As Long, ByVal kk As String) As String
            Return ESWeb10.ExcelView.MakeTxt(oCell, r, c, kk)
        End Function
    End Class
End Module
End Namespace
