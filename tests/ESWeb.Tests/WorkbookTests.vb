Imports System.IO
Imports System.Xml
Imports ESWeb10
Imports GardaLia
Imports Xunit

''' <summary>The seed's template 1 (费用报销单) opened, calculated, grown and saved through the workbook core.</summary>
Public Class WorkbookTests
    ''' <summary>
    ''' Connection and session state shared by every helper here; the constructor fills in its user
    ''' and session before the local database is built on it.
    ''' </summary>
    Private ReadOnly mConn As connInfo

    ''' <summary>A fresh store for the first test.</summary>
    Private Shared mFresh As Boolean

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this runs before every test, but the shared
    ''' flag lets only the first delete the store file named by the ServerStore setting.
    ''' </summary>
    Public Sub New()
        Dim st As Specialized.NameValueCollection = StoreSettings.Load()
        If Not mFresh Then File.Delete(ESCommon.Store.MapPath(st("ServerStore")))
        mFresh = True
        mConn.m_state.userId = "2"
        ' A fresh session id for each instance keeps one test's session apart from the next.
        mConn.m_state.sesId = Guid.NewGuid().ToString("N")
        localDB.NewDB(mConn, "")
    End Sub

    ''' <summary>A book of template 1: a new record, or record rcId opened for editing; detail rows (数量, 单价) passed in.</summary>
    Private Function Open(Optional ByVal rcId As String = "", Optional ByVal qty() As String = Nothing, Optional ByVal price() As String = Nothing) As BaseBook
        ' Each call builds a new WebBook, so every open gets its own book and BookProp.
        Dim wb As New WebBook(mConn, mConn.conn)
        Dim bp As New BookProp(True, "1", rcId, "")
        Dim trans As Hashtable = Nothing
        ' Detail rows go in only when qty is given, and price must then be given too, because New
        ' ArrayList(Nothing) throws; F7 carries the quantities and <F8> the prices, row by row.
        If qty IsNot Nothing Then
            trans = New Hashtable From {{"F7", New ArrayList(qty)}, {"<F8>", New ArrayList(price)}}
            bp.hasTransData = True
        End If
        Dim book As BaseBook = wb.NewBook(bp, 0, "", "", trans)
        ' An empty errDesc is the only sign that NewBook succeeded, so a failed open stops the
        ' test here.
        Assert.Equal("", wb.errDesc)
        Return book
    End Function

    Private Shared Function Cell(ByVal book As BaseBook, ByVal r As Integer, ByVal c As Integer) As Hashtable
        ' Sheet 0, row r, column c; the returned table holds keys such as v, txt, s, css, fid, bt
        ' and src.
        Return book.ArrV(0)(r)(c)
    End Function

    ''' <summary>Sets a cell as the page's edit would, and recalculates what depends on it.</summary>
    Private Shared Sub Edit(ByVal book As BaseBook, ByVal r As Integer, ByVal c As Integer, ByVal v As String)
        ' Builds a one-change JSON array for sheet 0; v is pasted in raw, so it must not contain a
        ' double quote or a backslash.
        inc.mainfunc.joinClnArrV(book.moArrV, "[{""t"":0,""r"":" & r & ",""c"":" & c & ",""v"":""" & v & """}]", False, Nothing, Nothing, True, book)
        ' The calculator takes sheet 1 for the cell that the arrays index as sheet 0; this marks
        ' the formula cells that depend on it, and CalFormulas runs only when some were marked.
        book.moCalculator.getNeedCalCellsByParam(1, r, c, book.mhFormulaCells)
        If book.NeedCalFormulas Then book.CalFormulas()
    End Sub

    <Fact>
    Public Sub NewBookHoldsTheSheetWithFormulasComputed()
        ' Two detail rows: 2×3 = 6 and 4×5.5 = 22, summed to 28 in the total on row 8.
        Dim book As BaseBook = Open(qty:={"2", "4"}, price:={"3", "5.5"})
        Assert.Equal(11, book.ArrV(0).Count)
        Assert.Equal("费用报销单", Cell(book, 1, 1)("txt"))
        Assert.Equal("张三", Cell(book, 2, 2)("v"))
        Assert.Equal(Today.ToString("yyyy-MM-dd"), Cell(book, 2, 6)("txt"))
        Assert.Equal("6", Cell(book, 5, 5)("v"))
        Assert.Equal("22", Cell(book, 6, 5)("v"))
        Assert.Equal("28", Cell(book, 8, 5)("v"))
        Assert.Equal("28.00", Cell(book, 8, 5)("txt"))
        Assert.Equal(CInt(editStyle.disableEdit), Cell(book, 8, 5)("s"))
        ' The title on row 1 spans six columns, so the cell it covers at column 2 is hidden.
        Assert.Equal(CInt(editStyle.sHide), Cell(book, 1, 2)("s"))
        Assert.Equal(6, Cell(book, 1, 1)("colSpan"))
        Assert.Equal("交通,住宿,餐饮,办公", String.Join(",", CType(localDB.getOpsHash(mConn.conn, book.BookProp.kk)("5"), ArrayList).ToArray()))
        ' Manual rule 1 here is the rule that the calculator test applies through Rule_Apply.
        Assert.Equal("1|设置预算", book.BookProp.RulesManul)

        Dim chart As XmlElement = book.moChartsRoot.SelectSingleNode("chart")
        ' Pointing the chart at a temp file lets the test read back the rendered image and check
        ' its width.
        chart.SetAttribute("fileName", Path.GetTempFileName())
        Assert.True(chartCLs.setChart(chart, book.ArrV))
        Assert.Equal(320, System.Drawing.Image.FromFile(chart.GetAttribute("fileName")).Width)
    End Sub

    <Fact>
    Public Sub SavedRecordOpensAgainWithItsValuesAndRows()
        ' Four rows at 10 each give a total of 100.
        Dim book As BaseBook = Open(qty:={"1", "2", "3", "4"}, price:={"10", "10", "10", "10"})
        ' Shorter lists leave the detail table on rows 5 to 7 with the total on row 8; a fourth
        ' row grows it to row 8 and moves the total to row 9.
        Assert.Equal(8, CInt(book.moTsNode.SelectSingleNode("t[@i=2]").Attributes("r2").Value))
        Edit(book, 3, 2, "出差")
        Assert.True(book.xl_2_localDb(), book.ErrDescription)
        Dim esm As New ESCore.ESM
        esm.connect(mConn.m_state, mConn.conn)
        Dim p As BookProp = book.BookProp
        ' The record is written to the book's local store first and then saved as a case; the
        ' reopened book below must see both.
        Assert.True(esm.CaseSave(p.kk, p.RtId, p.RcId, p.IsNew, p.WiId, p.wftId, p.wftName, False, 0, ""), esm.errDescription)

        Dim again As BaseBook = Open(rcId:=p.RcId)
        ' A reopened record gets a new kk, so the saved data has to follow RcId rather than kk.
        Assert.NotEqual(p.kk, again.BookProp.kk)
        Assert.Equal("出差", Cell(again, 3, 2)("v"))
        Assert.Equal("4", Cell(again, 8, 3)("v"))
        Assert.Equal("100", Cell(again, 9, 5)("v"))
        Assert.Equal("100.00", Cell(again, 9, 5)("txt"))
        Dim hasErr As Boolean
        Dim rc As New XmlDocument
        rc.LoadXml(again.makeRcXml(Nothing, True, False, False, hasErr))
        Assert.False(hasErr)
        ' rn counts the detail rows saved; field 4 in table 1 is the 事由 cell edited above.
        Assert.Equal("4", rc.SelectSingleNode("rc/d/t[@i=2]/@rn").Value)
        Assert.Equal("出差", rc.SelectSingleNode("rc/d/t[@i=1]/r/f[@i=4]/@v").Value)
        Assert.Equal(4, rc.SelectNodes("rc/d/ops[@sn=5]/o").Count)
    End Sub

    <Fact>
    Public Sub CalculatorRecomputesAppliesFormatsAndValidations()
        ' Rebuilding the book from its session copy checks that the calculator survives the trip
        ' the page makes.
        Dim book As New BaseBook(mConn, SessionCopy(Open(qty:={"2"}, price:={"3"})), True)
        ' Quantity 5 times price 3 gives 15 on row 5, and the total on row 8 follows.
        Edit(book, 5, 3, "5")
        Dim changed As New List(Of String)
        For Each h As Hashtable In book.ArrVResult
            changed.Add(h("r") & "," & h("c") & "=" & h("v"))
        Next
        Assert.Contains("5,5=15", changed)
        Assert.Contains("8,5=15", changed)

        ' A budget of 10 against a total of 15 gives 150%, and the format condition sets css to
        ' xwarn.
        Edit(book, 9, 2, "10")
        Dim fcs As New Hashtable
        book.moCalculator.getFmtConditionByParam(book.moFcsAllRoot, 1, 9, 2, fcs)
        book.moCalculator.appFmtCondition(fcs, book.mhResult)
        Assert.Equal("xwarn", Cell(book, 8, 5)("css"))
        Assert.Equal((1.5).ToString("p1"), Cell(book, 9, 4)("txt"))
        ' Setting the rule input 预算 to 100 and applying manual rule 1 writes 100 into the budget
        ' cell, so the ratio drops to 15%; reapplying the same conditions then gives css x3.
        book.moRulesInputsRoot.SelectSingleNode("InputVars[@id=1]/InputVar[@name='预算']").InnerText = "100"
        Dim rule As New Rules
        Assert.True(rule.Rule_Apply("manualApply", "1", Nothing, mConn, Nothing, book, False, False, False, -1, -1, -1, -1, -1))
        Assert.Equal("100", Cell(book, 9, 2)("v"))
        Assert.Equal((0.15).ToString("p1"), Cell(book, 9, 4)("txt"))
        book.moCalculator.appFmtCondition(fcs, book.mhResult)
        Assert.Equal("x3", Cell(book, 8, 5)("css"))

        ' Row 6 is an empty detail row; its price cell rejects 2.5 and accepts 7.
        For Each v As String In {"2.5", "7"}
            Edit(book, 6, 3, v)
            Dim dvs As New Hashtable
            book.moCalculator.getDataValidationByParam(book.moDvsAllRoot, 1, 6, 3, dvs)
            ' mhResult is cleared so that its 0_6_3 entry (sheet_row_col) holds only this
            ' validation's outcome.
            book.mhResult.Clear()
            book.moCalculator.appDataValidation(dvs, book.mhResult)
            Assert.Equal(v = "7", book.mhResult("0_6_3")("dv")("ok"))
        Next
    End Sub

    ''' <summary>The book as the page keeps it in the session.</summary>
    Private Shared Function SessionCopy(ByVal book As BaseBook) As BookData
        Dim d As BookData
        ' toSession fills d as the page does before storing the book in the session.
        book.toSession(d)
        Return d
    End Function

    <Fact>
    Public Sub FormatShowsNumbersPercentsAndDates()
        Dim sts As New XmlDocument
        ' getValByStyle picks the st whose flds holds its first argument, so styles 3 and 4 share
        ' t=3 but differ in s and nfl.
        sts.LoadXml("<sts><st t=""1"" nfl=""#,##0.00"" flds=""1""/><st t=""2"" d=""1"" flds=""2""/><st t=""3"" s=""d4"" nfl=""yyyy-mm-dd"" flds=""3""/><st t=""3"" s=""d3"" flds=""4""/></sts>")
        Dim f As New ESFormat(sts.DocumentElement)
        Dim txt As String = ""
        f.getValByStyle("1", "1234.5", txt)
        Assert.Equal((1234.5).ToString("#,##0.00"), txt)
        f.getValByStyle("2", "0.256", txt)
        Assert.Equal((0.256).ToString("p1"), txt)
        ' A date without padding comes out in the padded yyyy-mm-dd form, and text that is not a
        ' date comes out empty.
        f.getValByStyle("3", "2026-1-5", txt)
        Assert.Equal("2026-01-05", txt)
        f.getValByStyle("3", "abc", txt)
        Assert.Equal("", txt)
        f.getValByStyle("4", "2026-10-20", txt)
        Assert.Equal("十月二十日", txt)
    End Sub

    <Fact>
    Public Sub ExpandFormAndDelRCMoveTheTemplateAndFormulas()
        Dim book As BaseBook = Open(qty:={"1", "2", "3"}, price:={"1", "1", "1"})
        Edit(book, 9, 2, "12")
        ' Two rows are added at row 7 of table 2: the sheet grows from 11 to 13 rows, the table's
        ' end moves from 7 to 9, and the sum range ends on row 9.
        book.expandForm("r", 2, 7, book.moTsNode.SelectSingleNode("t[@i=2]"), True, False)
        Assert.Equal(13, book.ArrV(0).Count)
        Assert.Equal("9", book.moTsNode.SelectSingleNode("t[@i=2]/f[@i=7]/@r2").Value)
        Assert.Equal("10", book.moTsNode.SelectSingleNode("t/f[@i=11]/@r1").Value)
        Assert.Equal("9", book.moFsRoot.SelectSingleNode("fm/rcs/rc[@r1=5]/pc[@i=1]/@r1_n").Value)
        Assert.Equal("12", book.moBkRoot.SelectSingleNode("sh/@rn").Value)
        ' The budget moves from row 9 to row 11, and the new row 9 carries field 7 like the rows
        ' above it.
        Assert.Equal("12", Cell(book, 11, 2)("v"))
        Assert.Equal("7", Cell(book, 9, 3)("fid"))
        Edit(book, 9, 3, "4")
        Edit(book, 9, 4, "5")
        ' 1+2+3 from the old rows plus 4×5 = 20 gives 26, against a budget of 12.
        Assert.Equal("26", Cell(book, 10, 5)("v"))
        Assert.Equal((26 / 12).ToString("p1"), Cell(book, 11, 4)("txt"))

        ' Deleting the rows at 5 and 6 leaves 3 + 20 = 23 and pulls the table's end back to row 7.
        book.delRC("r", 2, 5, Nothing, 0, 5, 3)
        Assert.Equal(11, book.ArrV(0).Count)
        Assert.Equal("7", book.moTsNode.SelectSingleNode("t[@i=2]/f[@i=7]/@r2").Value)
        Assert.Equal("3", Cell(book, 5, 3)("v"))
        Assert.Equal("23", Cell(book, 8, 5)("v"))
        ' The row of a field deleted whole takes the field along (事由 does not move onto the next row).
        book.delRC("r", 1, 3, Nothing, 0, 3, 2)
        Assert.Null(book.moTsNode.SelectSingleNode("t/f[@i=4]"))
    End Sub

    <Fact>
    Public Sub EditedCellShowsItsNewTextOnRedrawAndInPrint()
        Dim book As BaseBook = Open(qty:={"2"}, price:={"50"})
        ' Without the extra arguments only the value changes; txt is refreshed by
        ' MakeArrv_PreRender, while makeRcXml below formats 70 itself without a redraw.
        inc.mainfunc.joinClnArrV(book.moArrV, "[{""t"":0,""r"":5,""c"":4,""v"":""60""}]")
        book.MakeArrv_PreRender()
        Assert.Equal("60.00", Cell(book, 5, 4)("txt"))
        inc.mainfunc.joinClnArrV(book.moArrV, "[{""t"":0,""r"":5,""c"":4,""v"":""70""}]")
        Dim hasErr As Boolean
        Assert.Contains("v=""70"" txt=""70.00""", book.makeRcXml(Nothing, False, False, False, hasErr))
    End Sub

    <Fact>
    Public Sub FilesAndPicturesStayWithTheRecord()
        Dim book As BaseBook = Open()
        Dim p As BookProp = book.BookProp
        ' As Appfunc/FileUpload.aspx puts a picture into 事由 and a file into 备注.
        For Each f As String() In {New String() {"case_pic", "3", "C:\site\chart\a1_p.png", Nothing}, New String() {"case_link", "10", "/site/chart/a2_报告.pdf", "报告.pdf"}}
            Dim cmd As Mono.Data.Sqlite.SqliteCommand = mConn.conn.NewCommand("insert into " & f(0) & " (kk, sh, r, c, path, display) values (@p0, 1, @p1, 2, @p2, @p3)")
            cmd.Parameters.AddWithValue("@p0", p.kk) : cmd.Parameters.AddWithValue("@p1", f(1)) : cmd.Parameters.AddWithValue("@p2", f(2)) : cmd.Parameters.AddWithValue("@p3", f(3))
            cmd.ExecuteNonQuery()
        Next
        Dim esm As New ESCore.ESM
        esm.connect(mConn.m_state, mConn.conn)
        ' AndAlso runs CaseSave only when xl_2_localDb succeeded.
        Assert.True(book.xl_2_localDb() AndAlso esm.CaseSave(p.kk, p.RtId, p.RcId, p.IsNew, p.WiId, p.wftId, p.wftName, False, 0, ""), esm.errDescription)

        Dim again As BaseBook = Open(rcId:=p.RcId)
        ' The picture keeps only its file name in src and v, and the file's site path becomes
        ' relative to the page.
        Assert.Equal({CInt(editType.Image), "a1_p.png", "a1_p.png"}, {Cell(again, 3, 2)("bt"), Cell(again, 3, 2)("src"), Cell(again, 3, 2)("v")})
        Assert.Equal({CInt(editType.Link), "../chart/a2_报告.pdf", "报告.pdf"}, {Cell(again, 10, 2)("bt"), Cell(again, 10, 2)("src"), Cell(again, 10, 2)("txt")})
    End Sub

    <Fact>
    Public Sub APictureOfAFieldOpensInTheFieldsCellAfterRowsMoved()
        Dim book As BaseBook = Open(qty:={"1", "2"}, price:={"1", "1"})
        ' Deleting the empty third detail row moves the budget to row 8 and 备注 to row 9.
        book.delRC("r", 1, 7, Nothing, 0, 7, 3)
        Edit(book, 8, 2, "100")
        ' FileUpload.aspx puts a picture into 备注 (field 14), on row 9 after the deleted row.
        Dim cmd As Mono.Data.Sqlite.SqliteCommand = mConn.conn.NewCommand("insert into case_pic (kk, rtfId, sh, r, c, path) values (@p0, '14', 1, 9, 2, 'a3_p.png')")
        cmd.Parameters.AddWithValue("@p0", book.BookProp.kk)
        cmd.ExecuteNonQuery()
        Dim p As BookProp = book.BookProp, esm As New ESCore.ESM
        esm.connect(mConn.m_state, mConn.conn)
        Assert.True(book.xl_2_localDb() AndAlso esm.CaseSave(p.kk, p.RtId, p.RcId, p.IsNew, p.WiId, p.wftId, p.wftName, False, 0, ""), esm.errDescription)

        ' Reopening brings back the three-row minimum, so 备注 sits on row 10 again and the picture
        ' follows its field 14 rather than the row 9 it was stored under.
        Dim again As BaseBook = Open(rcId:=p.RcId)
        Assert.Equal("a3_p.png", Cell(again, 10, 2)("src"))
        Assert.Equal("100", Cell(again, 9, 2)("v"))
    End Sub

    <Fact>
    Public Sub APicturePutInOrTakenOutShowsSoOnTheNextRedraw()
        Dim book As BaseBook = Open()
        Dim sql As String = "insert into case_pic (kk, rtfId, sh, r, c, path) values (@p0, '14', 1, 10, 2, 'a4_p.png')"
        ' The same cell is redrawn after the insert and again after the delete, so src must appear
        ' and then disappear without the book being reopened.
        For Each s As String In {sql, "delete from case_pic where kk = @p0"}
            Dim cmd As Mono.Data.Sqlite.SqliteCommand = mConn.conn.NewCommand(s)
            cmd.Parameters.AddWithValue("@p0", book.BookProp.kk)
            cmd.ExecuteNonQuery()
            book.MakeArrv_PreRender()
            Assert.Equal(If(s = sql, "a4_p.png", Nothing), Cell(book, 10, 2)("src"))
        Next
        Assert.Equal({2, ""}, {Cell(book, 10, 2)("bt"), Cell(book, 10, 2)("v")})
    End Sub

    <Fact>
    Public Sub AFileInADetailRowMovesWithItsRow()
        Dim book As BaseBook = Open(qty:={"1", "2", "3"}, price:={"1", "1", "1"})
        ' The file goes on row 7, the third detail row, whose quantity is 3.
        Dim cmd As Mono.Data.Sqlite.SqliteCommand = mConn.conn.NewCommand("insert into case_link (kk, rtfId, sh, r, c, path, display) values (@p0, '6', 1, 7, 2, 'a5_b.pdf', 'b.pdf')")
        cmd.Parameters.AddWithValue("@p0", book.BookProp.kk)
        cmd.ExecuteNonQuery()
        ' Adding a row at 5 and deleting it again moves the file's row to 8 and back to 7, and the
        ' file must follow each time.
        book.expandForm("r", 1, 5, book.moTsNode.SelectSingleNode("t[@i=2]"), True, False)
        book.delRC("r", 1, 5, Nothing, 0, 5, 2)
        book.MakeArrv_PreRender()
        Assert.Equal({"3", "b.pdf"}, {Cell(book, 7, 3)("v"), Cell(book, 7, 2)("txt")})
        ' Deleting the file's own row takes the file with it, so no src is left on the row that
        ' moves up into row 7.
        book.delRC("r", 1, 7, Nothing, 0, 7, 2)
        book.MakeArrv_PreRender()
        Assert.False(Cell(book, 7, 2).ContainsKey("src"))
    End Sub
End Class
