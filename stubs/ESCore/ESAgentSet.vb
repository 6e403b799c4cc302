' Stand-in for ESCore.ESAgentSet: a user's deputies (table agents), read and written as
' <AgentUsers><AgentUser AgentUserID AgentSphere TmpIDs/>...</AgentUsers>.
Imports System.Xml
Imports ESCommon

Partial Public Class ESAgentSet
    Inherits ESCommon.ESObject

    Public Property ClientID() As Integer
    Public Property AgentUsers() As String = ""
    Public Property BeginTime() As String = ""
    Public Property DueTime() As String = ""
    Public Property CreateTime() As Date
    Public Property State() As Integer
    ''' <summary>0: no end date; 1: the deputies stop at DueTime.</summary>
    Public Property style() As Integer

    ''' <summary>Loads the deputies of userId; AgentUsers is "" when there are none.</summary>
    Public Function GetCurrent(ByVal userId As Integer, ByVal b2 As Boolean) As Boolean
        Dim t As DataTable = Store.Query("select * from agents where clientId = @p0 order by rowid", userId)
        ClientID = userId
        AgentUsers = ""
        If t.Rows.Count = 0 Then Return True
        Dim doc As New XmlDocument
        Dim root As XmlElement = doc.CreateElement("AgentUsers")
        For Each r As DataRow In t.Rows
            Dim e As XmlElement = doc.CreateElement("AgentUser")
            e.SetAttribute("AgentUserID", CStr(r("agentUserId")))
            e.SetAttribute("AgentSphere", CStr(r("sphere")))
            e.SetAttribute("TmpIDs", CStr(r("tmpIds")))
            root.AppendChild(e)
        Next
        AgentUsers = root.OuterXml
        With t.Rows(0)
            BeginTime = If(TypeOf .Item("beginTime") Is DBNull, "", CStr(.Item("beginTime")))
            DueTime = If(TypeOf .Item("dueTime") Is DBNull, "", CStr(.Item("dueTime")))
            style = CInt(.Item("style"))
            State = CInt(.Item("state"))
        End With
        Return True
    End Function

    ''' <summary>
    ''' Replaces the deputies of ClientID with those of AgentUsers, from BeginTime to DueTime (none with
    ''' style 0); the dates are kept as yyyy-MM-dd HH:mm:ss, the form they are compared in.
    ''' </summary>
    Public Function Save() As Boolean
        Dim doc As New XmlDocument
        doc.LoadXml(AgentUsers)
        Dim b, d As Date
        If Not Date.TryParse(BeginTime, b) OrElse (style = 1 AndAlso Not Date.TryParse(DueTime, d)) Then Return Fail(312, "代理的起止日期不正确。")
        Dim due As Object = If(style = 1, CObj(d.ToString("yyyy-MM-dd HH:mm:ss")), DBNull.Value)
        Store.Exec("delete from agents where clientId = @p0", ClientID)
        For Each e As XmlElement In doc.DocumentElement.ChildNodes
            Store.Exec("insert into agents (clientId, agentUserId, sphere, tmpIds, beginTime, dueTime, createTime, style, state) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                       ClientID, CInt(e.GetAttribute("AgentUserID")), CInt(Val(e.GetAttribute("AgentSphere"))), e.GetAttribute("TmpIDs"),
                       b.ToString("yyyy-MM-dd HH:mm:ss"), due, CreateTime.ToString("yyyy-MM-dd HH:mm:ss"), style, State)
        Next
        Return True
    End Function

    ''' <summary>Removes all deputies of ClientID.</summary>
    Public Function Revoke() As Boolean
        Store.Exec("delete from agents where clientId = @p0", ClientID)
        Return True
    End Function
End Class
