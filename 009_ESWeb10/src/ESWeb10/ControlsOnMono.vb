Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ESWeb10
''' <summary>
''' 页面上的 DataGrid（web.config 的 tagMapping 把 asp:DataGrid 映射到本类）。Mono 的 DataGrid 把表格样式的视图状态
''' 存在第 10 项，读回时却当作列集合，样式改过（宽度、间距）的表格一回发就出错；这里把样式状态另存，读回时自己恢复。
''' 没有数据源时 DataBind 清掉了行却留着 Items（Mono 的 items_list），这里一并清空。
''' 选中的行里 HyperLinkColumn 不生成链接，行内控件的编号与绘制时不同，行内按钮的回发找不到控件：选中行按普通行生成该列。
''' </summary>
Public Class DataGridOnMono
    Inherits DataGrid

    ''' <summary>
    ''' The base binding runs first. The private items_list is cleared only when neither DataSource
    ''' nor DataSourceID is set. If reflection finds no such field, GetField returns Nothing and
    ''' nothing further happens.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()
        If DataSource Is Nothing AndAlso DataSourceID = "" Then
            Dim f As Reflection.FieldInfo = GetType(DataGrid).GetField("items_list", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If f IsNot Nothing AndAlso f.GetValue(Me) IsNot Nothing Then CType(f.GetValue(Me), ArrayList).Clear()
        End If
    End Sub

    ''' <summary>
    ''' Slot 9, the tenth entry of the base state array, is the table style. It is taken out and
    ''' stored beside the array in a Pair, so the base loader never sees it. Null base state stays
    ''' null.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        Dim s() As Object = CType(MyBase.SaveViewState(), Object())
        If s Is Nothing Then Return Nothing
        Dim style As Object = s(9)
        s(9) = Nothing
        Return New Pair(s, style)
    End Function

    ''' <summary>
    ''' This reads the Pair shape written by SaveViewState. The base loads the array whose style
    ''' slot is empty, and the style state then goes straight into ControlStyle. Null state skips
    ''' both steps.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Dim p As Pair = CType(savedState, Pair)
        If p Is Nothing Then Return
        MyBase.LoadViewState(p.First)
        If p.Second IsNot Nothing Then CType(ControlStyle, IStateManager).LoadViewState(p.Second)
    End Sub

    ''' <summary>
    ''' Rows that are not selected are built by the base. For a selected row there is one cell per
    ''' column, given its column index. HyperLinkColumn cells are initialised as an ordinary Item so
    ''' they produce the same link and controls as in a normal row. Other columns still receive
    ''' SelectedItem.
    ''' </summary>
    Protected Overrides Sub InitializeItem(ByVal item As DataGridItem, ByVal columns() As DataGridColumn)
        If item.ItemType <> ListItemType.SelectedItem Then
            MyBase.InitializeItem(item, columns)
            Return
        End If
        For i As Integer = 0 To columns.Length - 1
            Dim cell As New TableCell
            columns(i).InitializeCell(cell, i, If(TypeOf columns(i) Is HyperLinkColumn, ListItemType.Item, item.ItemType))
            item.Cells.Add(cell)
        Next
    End Sub
End Class

''' <summary>
''' 页面上的 select runat=server（同样经 tagMapping）。Mono 的 HtmlSelect 在 DataBind 时即使没有数据源也清空选项，
''' 页面每次回发都调 Page.DataBind，代码加入的选项就丢了；没有数据源时这里保留原有选项。
''' </summary>
Public Class HtmlSelectOnMono
    Inherits HtmlSelect

    ''' <summary>
    ''' The current items are copied before the base binding clears them. They are re-added in their
    ''' original order only when there is no data source, so bound data still replaces them. An
    ''' empty list gives a zero-length copy.
    ''' </summary>
    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        Dim keep(Items.Count - 1) As ListItem
        Items.CopyTo(keep, 0)
        MyBase.OnDataBinding(e)
        If DataSource Is Nothing AndAlso DataSourceID = "" Then Items.AddRange(keep)
    End Sub
End Class
End Namespace
