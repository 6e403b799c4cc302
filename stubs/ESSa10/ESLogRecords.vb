' Stand-in for ESSa10.ESLogRecords: the server's log lines, read from the server stand-in's store.
Imports ESCommon

''' <summary>LogType 1 asks for the applications' operation log (what ESM.AddLog writes);
''' a date of 1900-01-01 or earlier, and an empty rtId, Desc or userId, set no bound.</summary>
Public Structure CESType_FilterLog
    Public LogType As Integer
    Public startDate As Object
    Public endDate As Object
    Public rtId As Object
    Public Desc As Object
    Public userId As Object
End Structure

Partial Public Class ESLogRecords
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mFilter As CESType_FilterLog

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Public Sub setFilter(ByVal flt As CESType_FilterLog)
        mFilter = flt
    End Sub

    ''' <summary>Fields: 0 time, 1 operator, 2 function, 3 application, 4 session, 5 description, 6 template name;
    ''' ordered by ordByFld (the log page's column: description, logtime, repName, operator; ordBy 2 = descending),
    ''' else newest first.</summary>
    Public ReadOnly Property GetAll(Optional ByVal ordByFld As String = "", Optional ByVal ordBy As Integer = 0) As IRecordset
        Get
            Dim sql As String = "select l.logTime, coalesce(u.name, '') as operator, l.funcName, l.appNo, l.sesId, l.descr, coalesce(t.name, '') as repName" &
                " from logs l left join users u on u.id = l.userId left join tmps t on t.rtId = l.rtId where l.logType = @p0"
            Dim args As New List(Of Object)
            args.Add(If(mFilter.LogType = 1, CInt(CESEnum_LogType.ltOperate), mFilter.LogType))
            Dim lowest As New Date(1900, 1, 1)
            If IsDate(mFilter.startDate) AndAlso CDate(mFilter.startDate) > lowest Then
                sql &= " and l.logTime >= @p" & args.Count
                args.Add(CDate(mFilter.startDate).ToString("yyyy-MM-dd"))
            End If
            If IsDate(mFilter.endDate) AndAlso CDate(mFilter.endDate) > lowest Then
                sql &= " and l.logTime < @p" & args.Count
                args.Add(CDate(mFilter.endDate).Date.AddDays(1).ToString("yyyy-MM-dd"))
            End If
            If CStr(mFilter.rtId) <> "" Then
                sql &= " and l.rtId = @p" & args.Count
                args.Add(CStr(mFilter.rtId))
            End If
            If CStr(mFilter.Desc) <> "" Then
                sql &= " and (l.descr like @p" & args.Count & " or l.funcName like @p" & args.Count & ")"
                args.Add("%" & CStr(mFilter.Desc) & "%")
            End If
            If CStr(mFilter.userId) <> "" Then
                sql &= " and l.userId = @p" & args.Count
                args.Add(CStr(mFilter.userId))
            End If
            Dim order As String = "l.logTime desc"
            Select Case LCase(ordByFld)
                Case "description" : order = "l.descr"
                Case "logtime" : order = "l.logTime"
                Case "repname" : order = "repName"
                Case "operator" : order = "operator"
            End Select
            If ordBy = 2 AndAlso order <> "l.logTime desc" Then order &= " desc"
            Return New IRecordset(Store.Query(sql & " order by " & order & ", l.id desc", args.ToArray()))
        End Get
    End Property
End Class
