' Stand-in for ESCore's ESM: handling several work items at once (DealWis), on the server stand-in's store.
Imports System.Xml

Partial Public Class ESM
    ''' <summary>
    ''' Writes the same field values (dataXml: Datas/Data with Id = field id, v = value) into the
    ''' records rcIds and commits their work items wiIds (comma lists, pairwise), each passed on to
    ''' its next task's users as a saved record's is (a work item of no task is only committed).
    ''' </summary>
    Public Function DealWis(ByVal rtId As Object, ByVal wiIds As Object, ByVal dataXml As String, ByVal rcIds As Object) As Boolean
        Dim wis() As String = Split(CStr(wiIds), ","), rcs() As String = Split(CStr(rcIds), ",")
        Dim datas As XmlNodeList = Nothing
        If dataXml <> "" Then
            Dim d As New XmlDocument
            d.LoadXml(dataXml)
            datas = d.DocumentElement.SelectNodes("Data")
        End If
        For i As Integer = 0 To Math.Min(wis.Length, rcs.Length) - 1
            If datas IsNot Nothing Then
                For Each n As XmlElement In datas
                    Dim tId As Object = ESCommon.Store.Scalar("select tId from xlFields where id = @p0", n.GetAttribute("Id"))
                    If ESCommon.Store.Exec("update caseData set v = @p3 where rcId = @p0 and tId = @p1 and rowNo = 1 and fldId = @p2",
                                           rcs(i), tId, n.GetAttribute("Id"), n.GetAttribute("v")) = 0 Then
                        ESCommon.Store.Exec("insert into caseData (rcId, tId, rowNo, fldId, v) values (@p0, @p1, 1, @p2, @p3)",
                                            rcs(i), tId, n.GetAttribute("Id"), n.GetAttribute("v"))
                    End If
                Next
            End If
            Dim task As DataRow = TaskOf(wis(i))
            If task Is Nothing Then
                If Not CommitWorkItem(Nothing, rcs(i), "", "", wis(i)) Then Return False
                Continue For
            End If
            Dim nextXml As String = "", nextWfts As String = ""
            If Not CheckNextWfts("", CStr(task("rtId")), rcs(i), Nothing, CInt(task("id")), nextXml) Then Return False
            If nextXml <> "" Then
                Dim d As New XmlDocument
                d.LoadXml(nextXml)
                Dim n As XmlElement = CType(d.DocumentElement.FirstChild, XmlElement)
                nextWfts = n.GetAttribute("Id") & "-" & n.GetAttribute("AssignedUsers")
            End If
            If Not (CheckSendOn(wis(i), nextWfts, False) AndAlso AdvanceWorkItem(wis(i), rcs(i), nextWfts, False)) Then Return False
        Next
        Return True
    End Function
End Class
