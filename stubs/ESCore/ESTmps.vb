' Stand-in for ESCore's template lists, read from the server stand-in's store: the templates (ESTmps,
' filtered by CESType_FilterTmp) and the template classes (ESTmpClass, items ESTmpClassItem).
Imports ESCommon

''' <summary>userId with hasData: the templates in which the user has work waiting; canFill -1: any template.</summary>
Public Structure CESType_FilterTmp
    Public userId As Object
    Public hasData As Integer
    Public canFill As Integer
End Structure

Partial Public Class ESTmp
    Friend Sub Fill(ByVal r As DataRow)
        mRow = r
    End Sub

    ''' <summary>The name of the template's class.</summary>
    Public ReadOnly Property ClassName() As String
        Get
            Return CStr(If(Store.Scalar("select name from tmpClasses where id = @p0", mRow("classId")), ""))
        End Get
    End Property
End Class

''' <summary>Templates, 1-based.</summary>
Partial Public Class ESTmps
    Inherits ESCommon.ESList(Of ESTmp)

    Private mState As CESType_ConnState
    Private mFilter As CESType_FilterTmp

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public Sub setFilter(ByVal filter As CESType_FilterTmp)
        mFilter = filter
    End Sub

    Public Function GetAll() As Boolean
        Dim sql As String = "select * from tmps"
        If mFilter.hasData <> 0 Then sql &= " where rtId in (select c.rtId from cases c join workItems w on w.rcId = c.rcId where w.userId = @p0 and w.state = 0)"
        mItems.Clear()
        For Each r As DataRow In Store.Query(sql & " order by rtId", mFilter.userId).Rows
            Dim t As New ESTmp
            t.Fill(r)
            t.GetProp_Local(Nothing, CStr(r("rtId")))
            mItems.Add(t)
        Next
        Return True
    End Function
End Class

Partial Public Class ESTmpsClass
    Inherits ESTmps
End Class

''' <summary>A template class; FullName is the path of names from the top, joined by commas.</summary>
Partial Public Class ESTmpClassItem
    Public Id As Integer
    Public Name As String
    Public FullName As String
    Public SuperId As Integer
End Class

''' <summary>Template classes, 1-based, each after its superior.</summary>
Partial Public Class ESTmpClass
    Inherits ESCommon.ESList(Of ESTmpClassItem)

    Private mState As CESType_ConnState

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>The classes below superId (0: all of them).</summary>
    Public Function GetAll(ByVal superId As Integer, ByVal b2 As Boolean) As Boolean
        mItems.Clear()
        Add(Store.Query("select * from tmpClasses order by id"), superId, "")
        Return True
    End Function

    Private Sub Add(ByVal t As DataTable, ByVal superId As Integer, ByVal path As String)
        For Each r As DataRow In t.Select("parentId = " & superId)
            Dim c As New ESTmpClassItem With {.Id = CInt(r("id")), .Name = CStr(r("name")), .SuperId = superId}
            c.FullName = If(path = "", c.Name, path & "," & c.Name)
            mItems.Add(c)
            Add(t, c.Id, c.FullName)
        Next
    End Sub
End Class

Partial Public Class ESTmpClassClass
    Inherits ESTmpClass
End Class
