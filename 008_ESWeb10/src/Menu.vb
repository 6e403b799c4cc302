Imports System.Web
Imports System.Text

''' <summary>
''' 左侧菜单：按分组列出菜单项，每项是打开到 Session("target") 框架的链接。
''' aMenu(0, i) = 分组名称，aMenu(1, i) = 菜单项名称，aMenu(2, i) = 地址；名称为空的列不显示。
''' </summary>
Public Class Menu
    ''' <param name="iOpen">初始展开的分组序号（从 0 起）</param>
    Public Sub ShowTree(ByVal page As System.Web.UI.Page, ByVal aMenu(,) As String, ByVal iOpen As Integer)
        Dim sb As New StringBuilder
        Dim sGroup As String = Nothing
        Dim iGroup As Integer = -1
        Dim sTarget As String = CStr(page.Session("target"))
        ' Rows are walked in order, and a new group starts whenever the group name differs from
        ' the previous kept row, so the items of one group must be adjacent or the group is shown
        ' twice.
        For i As Integer = 0 To UBound(aMenu, 2)
            If aMenu(1, i) = "" Then Continue For
            If aMenu(0, i) <> sGroup Then
                ' The previous group's list is closed before a new one opens; iGroup -1 means none
                ' is open yet.
                If iGroup >= 0 Then sb.Append("</ul></details>")
                iGroup += 1
                sGroup = aMenu(0, i)
                ' iGroup counts groups from 0 in the order they appear, and only the group whose
                ' count equals iOpen is rendered open.
                sb.Append("<details class=""menu""" & If(iGroup = iOpen, " open", "") & "><summary>" & HttpUtility.HtmlEncode(sGroup) & "</summary><ul>")
            End If
            sb.Append("<li><a href=""" & HttpUtility.HtmlAttributeEncode(aMenu(2, i)) & """ target=""" & HttpUtility.HtmlAttributeEncode(sTarget) & """>" &
                      HttpUtility.HtmlEncode(aMenu(1, i)) & "</a></li>")
        Next
        ' Closes the last group; when every row was skipped nothing but an empty literal is added
        ' to the form.
        If iGroup >= 0 Then sb.Append("</ul></details>")
        page.Form.Controls.Add(New System.Web.UI.LiteralControl(sb.ToString()))
    End Sub
End Class
