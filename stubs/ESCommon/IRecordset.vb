' Stand-in for ESCommon.IRecordset, the server's record set: rows of a query, read
' forwards (EOF, moveNext, Fields) or by position (RowFields). Field indexes are 0-based.
Partial Public Class IRecordset
    Private mT As DataTable
    Private mRow As Integer
    Private mTotal As Integer

    Public Sub New()
        Me.New(New DataTable)
    End Sub

    Public Sub New(ByVal t As DataTable, Optional ByVal totalCount As Integer = -1)
        mT = t
        mTotal = If(totalCount < 0, t.Rows.Count, totalCount)
    End Sub

    Public ReadOnly Property EOF() As Boolean
        Get
            Return mRow >= mT.Rows.Count
        End Get
    End Property

    Public ReadOnly Property BOF() As Boolean
        Get
            Return mT.Rows.Count = 0 OrElse mRow < 0
        End Get
    End Property

    Public Sub moveNext()
        mRow += 1
    End Sub

    Public ReadOnly Property FieldCount() As Integer
        Get
            Return mT.Columns.Count
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            Return mT.Rows.Count
        End Get
    End Property

    Public ReadOnly Property TotalCount() As Integer
        Get
            Return mTotal
        End Get
    End Property

    Public Function FieldName(ByVal i As Integer) As String
        Return mT.Columns(i).ColumnName
    End Function

    ''' <summary>The value of field i in the current row, or in the given row.</summary>
    Public Function Fields(ByVal i As Integer, Optional ByVal row As Object = "") As Object
        Dim r As Integer = mRow
        If IsNumeric(row) Then r = CInt(row)
        Dim v As Object = mT.Rows(r)(i)
        If v Is DBNull.Value Then Return ""
        Return v
    End Function

    Public Function RowFields(ByVal row As Integer, ByVal i As Integer) As Object
        Return Fields(i, row)
    End Function

    Public Function FieldType(ByVal i As Integer) As Integer
        Return CInt(Type.GetTypeCode(mT.Columns(i).DataType))
    End Function
End Class
