Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ESWeb10
''' <summary>
''' Host fix (web.config's tagMapping puts it in place of every DataGrid of the pages) for two faults
''' of Mono's DataGrid: it saves its control style at view-state slot 9 but reads slot 9 back as its
''' generated columns, so a grid whose width or borders were set in code fails on the next postback;
''' and a HyperLinkColumn gives the selected row no link, so the row's controls are numbered otherwise
''' than when it was drawn and its buttons' postbacks find no control.
''' </summary>
Public Class MonoDataGrid
    Inherits DataGrid

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Dim p() As Object = TryCast(savedState, Object())
        Dim ctlStyle As Object = Nothing
        If p IsNot Nothing AndAlso p.Length = 11 Then
            ctlStyle = p(9)
            p(9) = Nothing
        End If
        MyBase.LoadViewState(savedState)
        If ctlStyle IsNot Nothing Then CType(ControlStyle, IStateManager).LoadViewState(ctlStyle)
    End Sub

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
End Namespace
