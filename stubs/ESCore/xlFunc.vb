' Stand-in for ESCore's cell-address helper (xlFunc): A1-style addresses of a cell or a range
' (rows and columns 1-based).
Partial Public Class xlFunc
    Public Function CellCombiner(ByVal row As Integer, ByVal col As Integer) As String
        Dim s As String = ""
        Do While col > 0
            s = Chr(65 + (col - 1) Mod 26) & s
            col = (col - 1) \ 26
        Loop
        Return s & row
    End Function

    Public Function rngAddress(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As String
        If r1 = r2 AndAlso c1 = c2 Then Return CellCombiner(r1, c1)
        Return CellCombiner(r1, c1) & ":" & CellCombiner(r2, c2)
    End Function
End Class
