Option Strict Off

Partial Public Class Main_todoViews
    ''' <summary>
    ''' 批量处理（同待办列表）：勾选的工作逐项标记打开，lNum 为勾选数，lNoNum 为打开失败数，
    ''' lDealNum 为打开数；全部取出后交给 todoBatch.aspx 一并填写。
    ''' </summary>
    Protected Sub btnBatchDowi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBatchDowi.Click
        Dim isOpened As Boolean, isReadOnly As Boolean, hasReadOnly As Boolean
        Dim sRcIds As String = "", sWiIds As String = ""
        Dim objESM As New ESCore.ESM
        objESM.connect(thisConn.m_state)
        lNum = 0 : lNoNum = 0 : lDealNum = 0
        ' The checkbox is the first control of the checkbox column; unchecked rows are skipped
        ' before they are counted.
        For Each item As System.Web.UI.WebControls.DataGridItem In dbGrid1.Items
            If Not CType(item.Cells(colHeader.chkbox).Controls(0), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked Then Continue For
            lNum += 1
            ' The ids are read from the cell text, offset by the miFixCol leading columns.
            Dim wiId As String = item.Cells(thisColIndex.wiId + miFixCol).Text
            Dim rcId As String = item.Cells(thisColIndex.rcId + miFixCol).Text
            ' MarkOpen returns its outcome through isOpened and isReadOnly; a failed call is only
            ' counted and the loop goes on with the next row.
            If Not objESM.MarkOpen(rcId, wiId, isOpened, isReadOnly, True) Then
                lNoNum += 1
            Else
                lDealNum += 1
                ' A single read-only item among those opened is enough to stop the whole batch
                ' below.
                hasReadOnly = hasReadOnly Or isReadOnly
                inc.pubfunc.f_appItemToList(wiId, sWiIds, ",")
                inc.pubfunc.f_appItemToList(rcId, sRcIds, ",")
            End If
        Next
        ' The checks run in this order, so a read-only item is reported before the case of nothing
        ' opened; when no row was checked lDealNum is 0 and the second message shows.
        If hasReadOnly Then
            errWindow.errDebug(Me, "", mRm.GetString("S01006"), True)
            Exit Sub
        End If
        If lDealNum = 0 Then
            errWindow.errDebug(Me, "", mRm.GetString("S01007"), True)
            Exit Sub
        End If
        ' Only after both checks pass are all opened items checked out together, passed as the
        ' comma lists built above.
        If Not objESM.CheckOut(sRcIds, sWiIds) Then
            errWindow.errDebug(Me, objESM.errNumber - vbObjectError, objESM.errDescription, True)
            Exit Sub
        End If
        Dim js As String = "../main/todoBatch.aspx?tid=" & Server.UrlEncode(CStr(Session("tid1"))) & "&rtid=" & Server.UrlEncode(CStr(Session("repref"))) &
            "&swiIds=" & Server.UrlEncode(sWiIds) & "&srcIds=" & Server.UrlEncode(sRcIds)
        ' The address goes to the client-side BatchDowiClick, encoded as a JavaScript string so
        ' quotes in it cannot break the script.
        innerScript(Me, "BatchDowiClick('" & System.Web.HttpUtility.JavaScriptStringEncode(js) & "')", "JavaScript", "showMsgClientScript", True, 1)
    End Sub
End Class
