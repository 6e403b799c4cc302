Namespace ESWeb10
Partial Public Module PubWeb
    ''' <summary>
    ''' 集合差：a 中不在 b 里的项，仍以 sep 连接。例：f_setMinus("1,2,3", "2", ",") = "1,3"。
    ''' </summary>
    Public Function f_setMinus(ByVal a As String, ByVal b As String, ByVal sep As String) As String
        ' Empty items in a are dropped. Duplicates and order are kept: "1,1,,2" minus "2" gives
        ' "1,1". An empty b removes nothing.
        Dim l As New List(Of String)
        For Each s As String In Split(a, sep)
            If s <> "" AndAlso Array.IndexOf(Split(b, sep), s) < 0 Then l.Add(s)
        Next
        Return String.Join(sep, l)
    End Function
End Module
End Namespace
