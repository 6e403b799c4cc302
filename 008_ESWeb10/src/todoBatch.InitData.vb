Option Strict Off
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Main_todoBatch
    ''' <summary>
    ''' 批量处理的字段表：模板（ViewState rtid）中表（ViewState tid）的字段，每个字段一行：
    ''' 单元格 0 为字段 Id（隐藏），单元格 1 为勾选框与字段名，单元格 2 为要填入的值。
    ''' 每次请求都重建，回发的勾选与值按控件 Id 还原。必填字段的 Id 记入 fldNotNull（以逗号分隔）。
    ''' </summary>
    Private Sub InitData()
        ' The rows are rebuilt from scratch on every call, so the controls must get the same IDs
        ' each time for posted checks and values to be restored into them.
        tbbatch.Rows.Clear()
        Dim tabs As New ESCore.ESxlTables
        ' Nothing is built when the tables cannot be read or there are none; only the first
        ' table's fields are listed.
        If Not getTabs_(Me, tabs, thisConn, CStr(Me.ViewState("rtid")), CInt(Val(Me.ViewState("tid")))) OrElse tabs.Count = 0 Then Exit Sub
        Dim tab As ESCore.ESxlTable = tabs.item(1)
        For i As Integer = 1 To tab.Fields.Count
            Dim fld As ESCore.ESxlField = tab.Fields.item(i)
            ' fldNotNull grows with a leading comma, for example ",3,7" after required fields 3
            ' and 7, and it is not reset in this method.
            If fld.required Then fldNotNull &= "," & fld.Id
            Dim row As New TableRow
            Dim cell As New TableCell
            cell.Controls.Add(New HiddenField With {.ID = "fld" & fld.Id, .Value = CStr(fld.Id)})
            row.Cells.Add(cell)
            cell = New TableCell
            cell.Controls.Add(New HtmlInputCheckBox With {.ID = "chk" & fld.Id})
            cell.Controls.Add(New Label With {.Text = fld.Name & "："})
            row.Cells.Add(cell)
            cell = New TableCell
            cell.Controls.Add(New HtmlInputText With {.ID = "txt" & fld.Id})
            row.Cells.Add(cell)
            tbbatch.Rows.Add(row)
        Next
    End Sub
End Class
