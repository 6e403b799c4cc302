' Stand-in for ESCore's template files and lists as the download, export and left-frame pages read
' them: the template's workbook file (ESTmp.GetTmpFile, written with ClosedXML from the template's
' sheet XML), the downloadable templates (ESTmps filter, Prop.canDownLoad), the export rights
' (ESxlTables.canExportRep), the group values of a template's records
' (ESxlTable.GetGrpTree) and a view's fields (ESQry.fld); from the server stand-in's store.
Imports ESCommon

Partial Public Structure CESType_TmpProp
    Public canDownLoad As Integer
End Structure

Partial Public Class ESTmp
    ''' <summary>The path of the template's class names from the top, joined by ",".</summary>
    Public ReadOnly Property ClassFullName() As String
        Get
            Dim path As String = ""
            Dim t As DataTable = Store.Query("select name, parentId from tmpClasses where id = @p0", mRow("classId"))
            While t.Rows.Count > 0
                path = CStr(t.Rows(0)("name")) & If(path = "", "", "," & path)
                t = Store.Query("select name, parentId from tmpClasses where id = @p0", t.Rows(0)("parentId"))
            End While
            Return path
        End Get
    End Property

    ''' <summary>
    ''' Writes template rtId as a workbook to filePath plus the extension it returns in ext: each sheet
    ''' of the template's sheet XML (bk/sh) with its fixed texts, merged cells, column widths and row heights.
    ''' </summary>
    Public Function GetTmpFile(ByVal rtId As String, ByVal filePath As String, ByVal p3 As String, ByVal p4 As Object, ByVal p5 As Object,
                               ByRef ext As String, ByVal b7 As Boolean, ByVal b8 As Boolean) As Boolean
        If Not GetOne(rtId, 1) Then Return False
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(If(CStr(mRow("css")) = "", "<WebContent/>", CStr(mRow("css"))))
        Using wb As New ClosedXML.Excel.XLWorkbook
            For Each sh As Xml.XmlElement In doc.SelectNodes("/WebContent/bk/sh")
                Dim ws As ClosedXML.Excel.IXLWorksheet = wb.Worksheets.Add(If(sh.GetAttribute("n") <> "", sh.GetAttribute("n"), "Sheet" & sh.GetAttribute("i")))
                For Each c As Xml.XmlElement In sh.SelectNodes("cols/c")
                    ws.Column(CInt(c.GetAttribute("i"))).Width = Val(c.GetAttribute("w")) / 5.25
                Next
                For Each r As Xml.XmlElement In sh.SelectNodes("rows/r")
                    ws.Row(CInt(r.GetAttribute("i"))).Height = Val(r.GetAttribute("h"))
                Next
                For Each c As Xml.XmlElement In sh.SelectNodes("cells/c")
                    Dim r1 As Integer = CInt(c.GetAttribute("r")), c1 As Integer = CInt(c.GetAttribute("c"))
                    If c.HasAttribute("v") Then ws.Cell(r1, c1).Value = c.GetAttribute("v")
                    Dim rs As Integer = If(c.HasAttribute("rs"), CInt(c.GetAttribute("rs")), 1), cs As Integer = If(c.HasAttribute("cs"), CInt(c.GetAttribute("cs")), 1)
                    If rs > 1 OrElse cs > 1 Then ws.Range(r1, c1, r1 + rs - 1, c1 + cs - 1).Merge()
                Next
            Next
            If wb.Worksheets.Count = 0 Then wb.Worksheets.Add(rtName)
            ext = "xlsx"
            wb.SaveAs(filePath.Replace("\"c, IO.Path.DirectorySeparatorChar) & "." & ext)
        End Using
        Return True
    End Function
End Class

Partial Public Class ESxlTables
    ''' <summary>The user's export and print rights on template rtId (ESTmpAci.OfUser).</summary>
    Public Function canExportRep(ByVal userId As Object, ByVal rtId As String, ByRef canExport As Boolean, ByRef canPrint As Boolean, ByVal b5 As Boolean) As Boolean
        Dim a As ESTmpAci = ESTmpAci.OfUser(rtId, CInt(Val(userId)))
        canExport = a.export
        canPrint = a.prt
        Return True
    End Function
End Class

Partial Public Class ESxlTable
    ''' <summary>
    ''' The values of the template's grouping fields (xlFields.grp, in that order; columns named by the
    ''' fields) in its records: all of them (flag 0), or those with work items of the user waiting (1) or done (2).
    ''' </summary>
    Public Function GetGrpTree(ByVal userId As Object, ByVal flag As Integer, ByVal taskId As Long, ByRef notGrpTId As String, ByVal p5 As Object) As IRecordset
        Dim cols As New List(Of String)
        For Each f As DataRow In Store.Query("select id, name from xlFields where tId in (select id from xlTables where rtId = @p0) and grp > 0 order by grp", mRow("rtId")).Rows
            cols.Add("coalesce((select d.v from caseData d where d.rcId = c.rcId and d.fldId = " & CInt(f("id")) & " and d.rowNo = 1), '') as """ & CStr(f("name")).Replace("""", "") & """")
        Next
        If cols.Count = 0 Then Return New IRecordset()
        Dim where As String = If(flag = 0, "", " and c.rcId in (select rcId from workItems where userId = @p1 and state = " & If(flag = 1, 0, 2) & ")")
        Return New IRecordset(Store.Query("select distinct " & String.Join(", ", cols) & " from cases c where c.rtId = @p0" & where & " order by 1",
                                          mRow("rtId"), CInt(Val(userId))))
    End Function
End Class

''' <summary>A column of a view: FldId its 1-based number (the view reads "F" and the number as that column).</summary>
Public Structure ESQryFld
    Public FldId As Integer
    Public Name As String
End Structure

Partial Public Class ESQry
    Public Function fld(ByVal name As Object) As ESQryFld
        Dim cols As DataColumnCollection = Store.Query("select * from (" & CStr(mRow("sqlText")) & ") where 0").Columns
        Return New ESQryFld With {.FldId = cols.IndexOf(CStr(name)) + 1, .Name = CStr(name)}
    End Function
End Class
