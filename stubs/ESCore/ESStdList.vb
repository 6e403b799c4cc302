' Stand-in for ESCore.ESStdList, a standard (pop-up) list: its data table and its fields,
' kept in the server stand-in's store (tables stdLists, stdListFlds).
Imports ESCommon

''' <summary>One field of a standard list (ESStdList.ListFld).</summary>
Partial Public Class ESStdListFld
    Friend mRow As DataRow

    Public ReadOnly Property FldId() As Integer
        Get
            Return CInt(mRow("fldId"))
        End Get
    End Property

    ''' <summary>The column of the list's data table.</summary>
    Public ReadOnly Property FldName() As String
        Get
            Return CStr(mRow("fldName"))
        End Get
    End Property

    Public ReadOnly Property dispName() As String
        Get
            Return CStr(mRow("dispName"))
        End Get
    End Property

    ''' <summary>1 number, 2 text, 3 date, 4 date and time.</summary>
    Public ReadOnly Property BaseType() As Integer
        Get
            Return CInt(mRow("baseType"))
        End Get
    End Property
End Class

''' <summary>The data table a standard list reads (ESStdList.ds).</summary>
Partial Public Class ESStdListDS
    Friend mRow As DataRow

    Public ReadOnly Property dtName() As String
        Get
            Return CStr(mRow("dtName"))
        End Get
    End Property

    Public ReadOnly Property dtId() As Integer
        Get
            Return CInt(mRow("dtId"))
        End Get
    End Property
End Class

Partial Public Class ESStdList
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mRow As DataRow
    Private mFlds As New List(Of ESStdListFld)

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>Finds a list by id (mode 1) or by name (mode 2).</summary>
    Public Function GetOne(ByVal mode As Integer, ByVal name As Object) As Boolean
        Dim t As DataTable = Store.Query("select * from stdLists where " & If(mode = 2, "name", "id") & " = @p0", CStr(name))
        If t.Rows.Count = 0 Then
            Return Fail(401, "标准列表 " & CStr(name) & " 不存在。")
        End If
        mErrNumber = 0
        mRow = t.Rows(0)
        mFlds.Clear()
        For Each r As DataRow In Store.Query("select * from stdListFlds where listId = @p0 order by seq", mRow("id")).Rows
            mFlds.Add(New ESStdListFld With {.mRow = r})
        Next
        Return True
    End Function

    Public Function CountListFld() As Integer
        Return mFlds.Count
    End Function

    ''' <summary>The fields, 1-based.</summary>
    Public Function ListFld(ByVal index As Integer) As ESStdListFld
        Return mFlds(index - 1)
    End Function

    Public ReadOnly Property ds() As ESStdListDS
        Get
            Return New ESStdListDS With {.mRow = mRow}
        End Get
    End Property
End Class
