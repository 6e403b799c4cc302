' Stand-in for ESCommon.IRecordset: the accessor names under which interop callers reach its
' indexed members.
Partial Public Class IRecordset
    Public Function get_FieldName(ByVal i As Integer) As String
        Return FieldName(i)
    End Function

    Public Function get_FieldType(ByVal i As Integer) As Integer
        Return FieldType(i)
    End Function
End Class
