' Stand-in for the fields of ESCore's template tables (ESxlTable.Fields, ESxlField), read from the
' server stand-in's store.
Imports ESCommon

Partial Public Class ESxlField
    Friend mRow As DataRow

    Public ReadOnly Property Id() As Integer
        Get
            Return CInt(mRow("id"))
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property

    Public ReadOnly Property BaseType() As CESEnum_BaseType
        Get
            Return CType(CInt(mRow("baseType")), CESEnum_BaseType)
        End Get
    End Property
End Class

''' <summary>The fields of a table: item(i) 1-based, or item("F" &amp; id); Nothing when absent.</summary>
Partial Public Class ESxlFields
    Friend ReadOnly mItems As New List(Of ESxlField)

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function item(ByVal key As Object) As ESxlField
        If TypeOf key Is String AndAlso CStr(key).StartsWith("F") Then Return mItems.Find(Function(f) "F" & f.Id = CStr(key))
        If CInt(key) < 1 OrElse CInt(key) > mItems.Count Then Return Nothing
        Return mItems(CInt(key) - 1)
    End Function
End Class

Partial Public Class ESxlTable
    Public ReadOnly Property Fields() As ESxlFields
        Get
            Dim l As New ESxlFields
            For Each r As DataRow In Store.Query("select * from xlFields where tableId = @p0 order by id", Id).Rows
                l.mItems.Add(New ESxlField With {.mRow = r})
            Next
            Return l
        End Get
    End Property
End Class
