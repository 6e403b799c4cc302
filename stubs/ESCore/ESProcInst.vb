' Stand-in for ESCore's ESProcInst (coclass ESProcInstClass): the process schedule of the record that
' a work item belongs to, from the server stand-in's store.
Imports System.Security
Imports ESCommon

Public Interface ESProcInst
    Sub connect(ByVal state As CESType_ConnState)
    Function getSchedule(ByVal wiId As String, ByRef wiInfoXml As String, ByRef myWorkItem As String, ByVal i4 As Integer) As Boolean
End Interface

Partial Public Class ESProcInstClass
    Implements ESProcInst
    Private mState As CESType_ConnState

    Public Sub connect(ByVal state As CESType_ConnState) Implements ESProcInst.connect
        mState = state
    End Sub

    ''' <summary>The record's work items in order: &lt;schedule rcId&gt;&lt;wi wiId tName user state creDate comDate/&gt;...</summary>
    Public Function getSchedule(ByVal wiId As String, ByRef wiInfoXml As String, ByRef myWorkItem As String, ByVal i4 As Integer) As Boolean Implements ESProcInst.getSchedule
        Dim rcId As Object = Store.Scalar("select rcId from workItems where wiId = @p0", wiId)
        If rcId Is Nothing OrElse IsDBNull(rcId) Then Return False
        Dim t As DataTable = Store.Query("select w.wiId, w.tName, ifnull(u.name, '') as userName, w.state, w.creDate, w.comDate from workItems w " &
                                         "left join users u on u.id = w.userId where w.rcId = @p0 order by w.creDate, w.wiId", rcId)
        Dim sb As New System.Text.StringBuilder("<schedule rcId=""" & SecurityElement.Escape(CStr(rcId)) & """>")
        For Each r As DataRow In t.Rows
            sb.Append("<wi")
            For Each c As DataColumn In t.Columns
                sb.Append(" " & c.ColumnName & "=""" & SecurityElement.Escape(If(IsDBNull(r(c)), "", CStr(r(c)))) & """")
            Next
            sb.Append("/>")
        Next
        wiInfoXml = sb.Append("</schedule>").ToString()
        myWorkItem = wiId
        Return True
    End Function
End Class
