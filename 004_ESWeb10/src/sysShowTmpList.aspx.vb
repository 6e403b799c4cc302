''' <summary>
''' The list frame of the template class tree: the templates of the class n ("T" and its id; "T-1", the
''' root, all of them), each opening its rights page sysTmpAuth.aspx.
''' </summary>
Public Class sysShowTmpList
    Inherits ESBasePage
    Protected WithEvents grd As System.Web.UI.WebControls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        Dim oClass As New ESCore.ESTmpClassClass
        Dim oTmps As New ESCore.ESTmpsClass
        Dim dt As New DataTable
        Dim sClass As String = ""
        Dim i As Integer
        ' The query value n is a letter followed by the class id, so Mid from position 2 drops the
        ' letter: "T5" gives 5 and "T-1" gives -1, while Val gives 0 for text that is not a
        ' number.
        Dim classId As Integer = Val(Mid(Request.QueryString("n") & "", 2))
        dt.Columns.Add("name") : dt.Columns.Add("url")
        oClass.conn(thisConn.m_state)
        oTmps.conn(thisConn.m_state)
        If Not oClass.GetAll(0, False) Then
            errWindow.errDebug(Me, oClass.errNumber, oClass.errDescription, True)
            Exit Sub
        End If
        ' Only the class name is kept, because templates are matched to their class by name below;
        ' if several classes share the id the last one wins, and if none has it sClass stays
        ' empty.
        For i = 1 To oClass.Count
            If oClass.item(i).Id = classId Then sClass = oClass.item(i).Name
        Next
        If Not oTmps.GetAll() Then
            errWindow.errDebug(Me, oTmps.errNumber, oTmps.errDescription, True)
            Exit Sub
        End If
        For i = 1 To oTmps.Count
            With oTmps.item(i)
                ' Class id -1 lists every template; any other id lists only templates whose class
                ' name equals the name found above.
                If classId = -1 Or .ClassName = sClass Then
                    dt.Rows.Add(.rtName, "sysTmpAuth.aspx?rtId=" & Server.UrlEncode(.rtId) & "&rtName=" & Server.UrlEncode(.rtName))
                End If
            End With
        Next
        grd.DataSource = New DataView(dt)
        grd.DataBind()
    End Sub
End Class
