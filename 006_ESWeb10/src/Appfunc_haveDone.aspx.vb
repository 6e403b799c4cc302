Imports ESCommon
Imports System.Web.UI.WebControls

''' <summary>
''' 已办工作: the user's finished work items, of the template tid / repref (the left tree's nodes) or of
''' all; with ifHasCond=1 only those finished between the dates DoWiCond stored. Each opens its record
''' read-only.
''' </summary>
Public Class Appfunc_haveDone
    Inherits ESBasePage
    Protected WithEvents dbGrid1 As DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        ' A tid of 0, which is also what a missing or non-numeric value gives, reads the user's
        ' work items of all templates; any other value reads the data of the first table of that
        ' template.
        Dim tid As Integer = Val(Request.QueryString("tid") & "")
        Dim repref As String = Request.QueryString("repref") & ""
        Dim rs As IRecordset
        If tid = 0 Then
            Dim wis As New ESCore.ESWorkItems
            wis.connect(thisConn.m_state)
            rs = wis.GetList(thisConn.m_state.userId, 2, Nothing, 0, 1, GetShowField(Me, thisConn, "works"), "", 0, thisConn.replacerId)
            If wis.errNumber <> 0 Then
                ' The reported number has vbObjectError taken off, so the component's own code is
                ' shown; the table branch below does the same.
                errWindow.errDebug(Me, wis.errNumber - vbObjectError, wis.errDescription, True)
                Exit Sub
            End If
        Else
            Dim tabs As New ESCore.ESxlTables
            If Not getTabs_(Me, tabs, thisConn, repref, tid) Then Exit Sub
            rs = tabs.item(1).GetData(thisConn.m_state.userId, publicCls.makeGrpFilter(Request.QueryString("fldId"), Request.QueryString("fldV")), "", tid, 0, 1, "", GetShowField(Me, thisConn, "work"), 2, ESCore.CESEnum_wiState1.wi_State_Nil)
            If tabs.item(1).errNumber <> 0 Then
                errWindow.errDebug(Me, tabs.item(1).errNumber - vbObjectError, tabs.item(1).errDescription, True)
                Exit Sub
            End If
        End If

        ' The dates: "from,to" (an end that is no date does not narrow), or "all".
        Dim range() As String = Split(IIf(Request.QueryString("ifHasCond") = "1", getComFilter(thisConn, Me), "all") & ",", ",")
        Dim dt As New DataTable
        Dim i, iComDate As Integer
        Dim comDate As Object
        Dim dr As DataRow
        ' Columns are copied in recordset order, and iComDate remembers where the finish date is;
        ' if no field is named _comDate it stays 0 and the first field is compared instead.
        For i = 0 To rs.FieldCount - 1
            dt.Columns.Add(rs.FieldName(i))
            If rs.FieldName(i) = "_comDate" Then iComDate = i
        Next
        dt.Columns.Add("_url")
        Do While Not rs.EOF
            comDate = rs.Fields(iComDate)
            ' The "," added before splitting makes sure range(1) exists: "all" becomes "all" and
            ' "", and a single date with no comma leaves range(1) empty, which is no date and so
            ' sets no upper bound. Each bound that is a date is compared inclusively.
            If range(0) = "all" OrElse ((Not IsDate(range(0)) OrElse CDate(comDate) >= CDate(range(0))) AndAlso (Not IsDate(range(1)) OrElse CDate(comDate) <= CDate(range(1)))) Then
                dr = dt.NewRow()
                For i = 0 To rs.FieldCount - 1
                    dr(i) = rs.Fields(i)
                Next
                ' The first two fields are taken as the record id and the work item id; the link
                ' opens main.aspx read-only and names haveDone.aspx as the page to return to, with
                ' tid carried along.
                dr("_url") = "main.aspx?repref=" & Server.UrlEncode(repref) & "&rcId=" & Server.UrlEncode(rs.Fields(0)) & "&wiId=" & Server.UrlEncode(rs.Fields(1)) &
                    "&aepUrl=../Appfunc/haveDone.aspx&tid1=" & tid & "&isReadOnly=1"
                dt.Rows.Add(dr)
            End If
            rs.moveNext()
        Loop
        dbGrid1.DataSource = New DataView(dt)
        ' The handler is attached before DataBind so it runs for every item as it is bound.
        AddHandler dbGrid1.ItemDataBound, AddressOf grid_itemDataBound
        dbGrid1.DataBind()
    End Sub

    ''' <summary>The key columns (named "_" and their place) stay out of sight.</summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)
        Dim i As Integer
        ' Cell i is paired with table column i-1, so the grid is expected to hold one leading cell
        ' ahead of the data columns; header, item and footer rows are hidden alike for columns
        ' whose name starts with "_".
        For i = 1 To e.Item.Cells.Count - 1
            If CType(dbGrid1.DataSource, DataView).Table.Columns(i - 1).ColumnName.StartsWith("_") Then e.Item.Cells(i).Visible = False
        Next
    End Sub
End Class
