Partial Public Class Appfunc_dataQuery
End Class
