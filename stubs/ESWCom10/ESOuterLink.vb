' Stand-in for ESWCom10's user-defined links (ESOuterLink) and their access lists (ESOuterLinkAcl of
' CESType_OuterLinkAci: a role, within some departments), kept by the server stand-in.
Imports ESCommon

Public Structure CESType_OuterLinkAci
    Public roleId As String
    Public roleName As String
    Public deptIds As String
    Public deptNames As String
End Structure

''' <summary>Access entries, 1-based.</summary>
Partial Public Class ESOuterLinkAcl
    Inherits ESCommon.ESList(Of CESType_OuterLinkAci)

    Public Sub Add(ByVal aci As CESType_OuterLinkAci)
        mItems.Add(aci)
    End Sub
End Class

Partial Public Class ESOuterLinkAclClass
    Inherits ESOuterLinkAcl
End Class

Partial Public Class ESOuterLink
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Public Id As Integer
    Public name As String = ""
    Public url As String = ""
    Public Desc As String = ""
    Public ClassId As Integer
    Public ClassName As String = ""
    Public ClassFullName As String = ""
    Public ifShow As Boolean
    Public ifOpen As Boolean
    Public Paras As String = ""
    Public CreUid As Object
    Public CreUName As Object
    Public CreTime As Date
    Public Acl As New ESOuterLinkAcl

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Friend Sub Fill(ByVal r As DataRow)
        Id = CInt(r("id")) : name = CStr(r("name")) : url = CStr(r("url")) : Desc = CStr(r("descr")) : ClassId = CInt(r("classId"))
        ClassName = CStr(r("className")) : ClassFullName = CStr(r("classFullName")) : Paras = CStr(r("paras"))
        ifShow = CInt(r("ifShow")) <> 0 : ifOpen = CInt(r("ifOpen")) <> 0
        Acl = New ESOuterLinkAcl
        For Each a As DataRow In Store.Query("select * from outerLinkAcls where linkId = @p0 order by rowid", r("id")).Rows
            Acl.Add(New CESType_OuterLinkAci With {.roleId = CStr(a("roleId")), .roleName = CStr(a("roleName")), .deptIds = CStr(a("deptIds")), .deptNames = CStr(a("deptNames"))})
        Next
    End Sub

    ''' <summary>Finds a link by id (key 1).</summary>
    Public Function GetOne(ByVal key As Integer, ByVal id As Integer) As Boolean
        Dim t As DataTable = Store.Query("select * from outerLinks where id = @p0", id)
        If t.Rows.Count = 0 Then
            Return Fail(301, "链接 " & id & " 不存在。")
        End If
        Fill(t.Rows(0))
        Return True
    End Function

    Public Function Add() As Boolean
        Return Write(CInt(Store.Scalar("select coalesce(max(id), 0) + 1 from outerLinks")), True)
    End Function

    Public Function Update(ByVal id As Integer) As Boolean
        Return Write(id, False)
    End Function

    Private Function Write(ByVal id As Integer, ByVal isNew As Boolean) As Boolean
        Dim dba As New IDBAccessor
        If isNew Then
            dba.Exec("insert into outerLinks (id, name, creUid, creUName, creTime) values (@p0, @p1, @p2, @p3, @p4)",
                     id, name, CStr(CreUid), CStr(CreUName), CreTime.ToString("yyyy-MM-dd HH:mm:ss"))
        End If
        dba.Exec("update outerLinks set name = @p0, url = @p1, descr = @p2, classId = @p3, className = @p4, classFullName = @p5, " &
                 "ifShow = @p6, ifOpen = @p7, paras = @p8 where id = @p9", name, url, Desc, ClassId, ClassName, ClassFullName,
                 If(ifShow, 1, 0), If(ifOpen, 1, 0), Paras, id)
        dba.Exec("delete from outerLinkAcls where linkId = @p0", id)
        For i As Integer = 1 To Acl.Count
            With Acl.Item(i)
                dba.Exec("insert into outerLinkAcls (linkId, roleId, roleName, deptIds, deptNames) values (@p0, @p1, @p2, @p3, @p4)",
                         id, CInt(.roleId), .roleName, .deptIds, .deptNames)
            End With
        Next
        dba.CommitTrans()
        Return True
    End Function
End Class

Partial Public Class ESOuterLinkClass
    Inherits ESOuterLink
End Class
