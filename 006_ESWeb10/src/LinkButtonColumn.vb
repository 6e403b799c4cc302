Imports System.Web.UI.WebControls

''' <summary>
''' 链接按钮列：Mono 的 ButtonColumn 生成的链接按钮类型名不是 DataGridLinkButton，而 dataQuery 按类型名
''' 识别按钮（删除确认、更新链接、菜单 id），本列生成同名的链接按钮。
''' </summary>
Public Class LinkButtonColumn
    Inherits ButtonColumn

    Public Overrides Sub InitializeCell(ByVal cell As TableCell, ByVal columnIndex As Integer, ByVal itemType As ListItemType)
        MyBase.InitializeCell(cell, columnIndex, itemType)
        ' Cells whose first control is not a LinkButton, or that have no controls, are left
        ' exactly as the base column built them.
        If cell.Controls.Count = 0 OrElse Not TypeOf cell.Controls(0) Is LinkButton Then Exit Sub
        Dim old As LinkButton = CType(cell.Controls(0), LinkButton)
        cell.Controls.Clear()
        ' The replacement keeps only the text, command name and validation setting of the original
        ' button; any other property set on it is not carried over.
        cell.Controls.Add(New DataGridLinkButton With {.Text = old.Text, .CommandName = old.CommandName, .CausesValidation = old.CausesValidation})
    End Sub
End Class

Public Class DataGridLinkButton
    Inherits LinkButton
End Class
