' Stand-in for ESCore's record manager (ESM): the pictures and files put into a record's cells, the
' session's local case_pic / case_link rows, kept with the record in the server store's caseFiles.
Imports ESCommon

Partial Public Class ESM
    Private Shared ReadOnly FileTables() As String = {"case_pic", "case_link"}
    Private Const FileCols As String = "no, state, name, type, path, rtfId, sh, r, c, display, fileName"

    ''' <summary>At a save (run: a statement of its transaction): the record's files become those of the local record kk.</summary>
    Private Sub SaveFiles(ByVal run As Action(Of String, Object()), ByVal kk As String, ByVal rcId As String)
        run("delete from caseFiles where rcId = @p0", {rcId})
        For Each tb As String In FileTables
            For Each r As DataRow In LocalQuery("select " & FileCols & " from " & tb & " where kk = @p0", kk).Rows
                run("insert into caseFiles (rcId, tb, " & FileCols & ") values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)",
                    New Object() {rcId, tb}.Concat(r.ItemArray).ToArray())
            Next
        Next
    End Sub

    ''' <summary>At an open: the record's files go to the local tables under the record's new key kk.</summary>
    Private Sub OpenFiles(ByVal rcId As String, ByVal kk As String)
        For Each r As DataRow In Store.Query("select tb, " & FileCols & " from caseFiles where rcId = @p0", rcId).Rows
            LocalExec("insert into " & CStr(r("tb")) & " (kk, " & FileCols & ") values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)",
                      New Object() {kk}.Concat(r.ItemArray.Skip(1)).ToArray())
        Next
    End Sub
End Class
