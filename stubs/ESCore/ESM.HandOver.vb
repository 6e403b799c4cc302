' Stand-in for ESCore.ESM's hand-over members: a user's waiting work and design rights go to another user.
Imports ESCommon

Partial Public Class ESM
    ''' <summary>The work of a template waiting for fromUserId goes to toUserId.</summary>
    Public Function HandoverJob(ByVal rtId As String, ByVal fromUserId As Object, ByVal toUserId As Integer, ByVal p4 As Object) As Boolean
        Store.Exec("update workItems set userId = @p0 where userId = @p1 and state = 0 and rcId in (select rcId from cases where rtId = @p2)",
                   toUserId, CInt(fromUserId), rtId)
        Return True
    End Function

    ''' <summary>The design rights of a user as &lt;acl&gt; with one tmp|std|dd|dt|qry element an object (name, cre, dgn, qry, rewrite, map).</summary>
    Public Function GetDesignAcl(ByVal userId As Object) As String
        Dim x As New System.Xml.XmlDocument
        x.AppendChild(x.CreateElement("acl"))
        For Each r As DataRow In Store.Query("select * from designAcls where userId = @p0 order by rowid", CInt(userId)).Rows
            Dim e As System.Xml.XmlElement = x.CreateElement(CStr(r("objType")))
            e.SetAttribute("name", CStr(r("name")))
            For Each a As String In New String() {"cre", "dgn", "qry", "rewrite", "map"}
                If Not IsDBNull(r(a)) Then e.SetAttribute(a, CStr(r(a)))
            Next
            x.DocumentElement.AppendChild(e)
        Next
        Return x.OuterXml
    End Function

    Public Function HandOverDesign(ByVal fromUserId As Object, ByVal toUserId As String) As Boolean
        Store.Exec("update designAcls set userId = @p0 where userId = @p1", CInt(toUserId), CInt(fromUserId))
        Return True
    End Function
End Class
