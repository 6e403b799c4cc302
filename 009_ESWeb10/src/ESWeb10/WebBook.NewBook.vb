Imports System.Xml

Namespace ESWeb10
    ''' <summary>WebBook 的另一部分：带入上一张表单的明细和传入的数据、树字段、记录 XML 的选项与文件</summary>
    Partial Public Class WebBook

        ''' <summary>
        ''' 新表单留下上一张表单（lastKK）的明细：扩行、扩列表格在本地库中的数据复制给 kk，
        ''' 其字段加入 sChangedFlds。
        ''' </summary>
        Private Sub noClear(ByVal lastKK As String, ByVal kk As String, ByRef bNoClearDetail As Boolean, ByRef sChangedFlds As String)
            For i As Integer = 1 To m_oESTabs.Count
                Dim tb As ESCore.ESxlTable = m_oESTabs.item(i)
                ' Only row-oriented and column-oriented tables are carried over. Tables of any
                ' other style keep whatever the new form already has and add nothing to
                ' sChangedFlds.
                If tb.style <> ESCore.CESEnum_TabStyle.esTbStyle_RowOriented And tb.style <> ESCore.CESEnum_TabStyle.esTbStyle_ColOriented Then Continue For
                ' dbCol has two elements, but only element 1 is filled. The same slot is reused
                ' below for kk, so the select condition on lastKK becomes the delete condition on
                ' kk.
                Dim dbCol(1) As ESCommon.CESType_dbCol
                DBPub.SetDbCol(dbCol(1), lastKK, "kk")
                ' Reads all rows of the previous form from local table T<Id>. When there are none,
                ' the table is skipped, so kk's own rows are neither deleted nor marked changed.
                Dim rst As ESCommon.IRecordset = m_oDba.SelectTable("T" & tb.Id, "*", dbCol)
                If rst.EOF Then Continue For
                DBPub.SetDbCol(dbCol(1), kk, "kk")
                ' The new form's existing rows are deleted first, so copying into the same kk
                ' twice does not duplicate its detail rows.
                m_oDba.DeleteTable("T" & tb.Id, dbCol, "", "")
                While Not rst.EOF
                    ' Each copy takes every column of the source row, with only kk replaced. For
                    ' example, (kk=A, rowNo=2, F5=x) becomes (kk=B, rowNo=2, F5=x).
                    Dim row(rst.FieldCount - 1) As ESCommon.CESType_dbCol
                    For j As Integer = 0 To rst.FieldCount - 1
                        DBPub.SetDbCol(row(j), If(rst.FieldName(j) = "kk", kk, rst.Fields(j)), rst.FieldName(j))
                    Next
                    m_oDba.InsertTable("T" & tb.Id, row, "", "")
                    rst.moveNext()
                End While
                ' This is set only when some table had rows to copy; otherwise it keeps the
                ' caller's value.
                bNoClearDetail = True
                ' Every field of a copied table is listed as changed, not only those holding
                ' values.
                For j As Integer = 1 To tb.Fields.count()
                    inc.pubfunc.f_appItemToList(CStr(tb.Fields.item(j).Id), sChangedFlds, ",")
                Next
            Next
        End Sub

        ''' <summary>
        ''' 传入的数据：键为字段（"F5" 或 "&lt;F5&gt;"），值为各行的值；写入本地库的表单 kk，字段加入 sChangedFlds。
        ''' </summary>
        Private Sub TransData(ByVal TransPara As Hashtable, ByRef sChangedFlds As String, ByVal kk As String)
            For Each key As Object In TransPara.Keys
                ' The key is reduced to a bare field number, matched below as "F" & fid against
                ' each table's fields.
                Dim fid As String = GetRtfIdInPara_(CStr(key))
                ' Every table that holds the field receives the values, not just the first one
                ' found.
                For i As Integer = 1 To m_oESTabs.Count
                    Dim tb As ESCore.ESxlTable = m_oESTabs.item(i)
                    If tb.Fields.item("F" & fid) Is Nothing Then Continue For
                    ' The value must be an ArrayList; its item n-1 goes to row n.
                    Dim vals As ArrayList = TransPara(key)
                    ' For values {a,b,c}, a row- or column-oriented table gets rows 1 to 3, while
                    ' any other table gets only a in row 1.
                    For n As Integer = 1 To vals.Count
                        localDB.setLocalValue(thisConn.conn, CStr(tb.Id), kk, n, fid, CStr(vals(n - 1)))
                        ' 单行表格只取第一个值
                        If tb.style <> ESCore.CESEnum_TabStyle.esTbStyle_RowOriented And tb.style <> ESCore.CESEnum_TabStyle.esTbStyle_ColOriented Then Exit For
                    Next
                    ' The field is appended once for each table that has it, using a comma
                    ' separator.
                    inc.pubfunc.f_appItemToList(fid, sChangedFlds, ",")
                Next
            Next
        End Sub

        ''' <summary>有树（@tree）的字段：树状选单为 treeselect，文字框为 searchText（可在树中查找）</summary>
        Private Sub GetTreeParas(ByVal tsNode As XmlElement, ByVal rtId As String)
            ' Edit styles are compared as the text of their enum numbers. A field whose style is
            ' neither tree nor textbox keeps its style.
            For Each f As XmlElement In tsNode.SelectNodes("t/f[@tree!='']")
                If f.GetAttribute("s") = CStr(CInt(editStyle.tree)) Then
                    f.SetAttribute("s", CInt(editStyle.treeselect))
                ElseIf f.GetAttribute("s") = CStr(CInt(editStyle.textbox)) Then
                    f.SetAttribute("s", CInt(editStyle.searchText))
                End If
            Next
        End Sub

        ''' <summary>表单 kk 的下拉选项：每个字段一个 &lt;ops sn="字段号"&gt;&lt;o&gt;选项&lt;/o&gt;...&lt;/ops&gt;</summary>
        Private Sub MakeRcRoot_ops(ByVal crNode As XmlElement, ByVal kk As String)
            ' Hashtable key order is not defined, so ops elements come out in no fixed field
            ' order. Options within one field keep the order getOpsHash read them in.
            Dim ops As Hashtable = localDB.getOpsHash(thisConn.conn, kk)
            For Each sn As Object In ops.Keys
                Dim opsNode As XmlElement = NewNode(crNode, "ops", "sn", sn)
                For Each o As Object In CType(ops(sn), ArrayList)
                    NewNode(opsNode, "o").InnerText = CStr(o)
                Next
            Next
        End Sub

        ''' <summary>
        ''' A links element is added even when the form has no case_link rows. Each row becomes a
        ''' link child whose attributes are its non-null columns.
        ''' </summary>
        Private Sub MakeRcRoot_links(ByVal RcRoot As XmlElement, ByVal kk As String)
            localDB.appendCaseFiles(NewNode(RcRoot, "links"), thisConn.conn, "case_link", "link", kk)
        End Sub

        ''' <summary>
        ''' This works like MakeRcRoot_links, reading case_pic into pic elements under pics.
        ''' </summary>
        Private Sub MakeRcRoot_pics(ByVal RcRoot As XmlElement, ByVal kk As String)
            localDB.appendCaseFiles(NewNode(RcRoot, "pics"), thisConn.conn, "case_pic", "pic", kk)
        End Sub
    End Class
End Namespace
