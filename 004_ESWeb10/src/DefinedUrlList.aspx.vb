Imports System.Web.UI.WebControls

''' <summary>
''' The user-defined links of the administration menu, a page at a time and sorted by a column, with an
''' add entry and an edit entry per link. DefinedUrl.aspx comes back here with the page (0-based) and
''' sort ("field asc|desc") it was opened from: sSendDgridCurPage, sSendDgridSortExp.
''' </summary>
Public Class DefinedUrlList
    Inherits ESBasePage
    Protected WithEvents grd As DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not IsPostBack Then
            ViewState("CurrentPageIndex") = CInt(Val(Request.QueryString("sSendDgridCurPage") & ""))
            ViewState("sDgridSortExp") = Request.QueryString("sSendDgridSortExp") & ""
            BuildGrd()
        End If
    End Sub

    Public Sub PageChange(ByVal sender As Object, ByVal e As DataGridPageChangedEventArgs)
        ViewState("CurrentPageIndex") = e.NewPageIndex
        BuildGrd()
    End Sub

    ''' <summary>A column clicked again turns its order round; another column sorts ascending.</summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        If ViewState("sDgridSortExp") = e.SortExpression & " asc" Then
            ViewState("sDgridSortExp") = e.SortExpression & " desc"
        Else
            ViewState("sDgridSortExp") = e.SortExpression & " asc"
        End If
        BuildGrd()
    End Sub

    Private Sub BuildGrd()
        Dim links As New ESWCom10.ESOuterLinks
        Dim dt As New DataTable
        Dim dv As DataView
        Dim i As Integer
        links.conn(thisConn.m_state)
        If Not links.GetAll() Then
            errWindow.errDebug(Me, links.errNumber, links.errDescription, True)
            Exit Sub
        End If
        dt.Columns.Add("name") : dt.Columns.Add("url") : dt.Columns.Add("className") : dt.Columns.Add("isView") : dt.Columns.Add("editUrl")
        For i = 1 To links.Count
            With links.Item(i)
                dt.Rows.Add(.name, .url, .ClassFullName, IIf(.ifShow, mRm.GetString("S00491"), mRm.GetString("S00492")),
                    "DefinedUrl.aspx?sType=EditRs&sUrlID=" & .Id & "&sSendDgridCurPage=" & ViewState("CurrentPageIndex") &
                    "&sSendDgridSortExp=" & Server.UrlEncode(ViewState("sDgridSortExp")))
            End With
        Next
        dv = New DataView(dt)
        dv.Sort = ViewState("sDgridSortExp")
        grd.PageSize = CType(Session("GridStyleStructure"), ESWeb10.inc.styleInfo).pageSize
        ' A page past the end (links deleted since) shows the last one.
        grd.CurrentPageIndex = Math.Max(0, Math.Min(CInt(ViewState("CurrentPageIndex")), Math.Ceiling(dt.Rows.Count / grd.PageSize) - 1))
        grd.DataSource = dv
        grd.DataBind()
    End Sub
End Class
