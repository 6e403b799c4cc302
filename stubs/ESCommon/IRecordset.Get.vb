' Stand-in for ESCommon.IRecordset: the get_ forms of its properties, as some callers write them.
Partial Public Class IRecordset
    Public Function get_FieldName(ByVal i As Integer) As String
        Return FieldName(i)
    End Function

    Public Function get_FieldType(ByVal i As Integer) As Integer
        Return FieldType(i)
    End Function

    Public Function get_Fields(ByVal i As Integer, Optional ByVal row As Object = "") As Object
        Return Fields(i, row)
    End Function

    Public Function get_RowFields(ByVal row As Integer, ByVal i As Integer) As Object
        Return RowFields(row, i)
    End Function
End Class
