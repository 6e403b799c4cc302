Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ESWeb10
''' <summary>
''' 页面上的 DataGrid（web.config 的 tagMapping 把 asp:DataGrid 映射到本类）。Mono 的 DataGrid 把表格样式的视图状态
''' 存在第 10 项，读回时却当作列集合，样式改过（宽度、间距）的表格一回发就出错；这里把样式状态另存，读回时自己恢复。
''' </summary>
Public Class DataGridOnMono
    Inherits DataGrid

    Protected Overrides Function SaveViewState() As Object
        Dim s() As Object = CType(MyBase.SaveViewState(), Object())
        If s Is Nothing Then Return Nothing
        Dim style As Object = s(9)
        s(9) = Nothing
        Return New Pair(s, style)
    End Function

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Dim p As Pair = CType(savedState, Pair)
        If p Is Nothing Then Return
        MyBase.LoadViewState(p.First)
        If p.Second IsNot Nothing Then CType(ControlStyle, IStateManager).LoadViewState(p.Second)
    End Sub
End Class
End Namespace
