Namespace GardaLia
''' <summary>
''' 按数字格式（如 #,##0.00）显示一个数
''' </summary>
Public Class Number
    Private mV As Double
    Private mFormat As String = ""

    Public Sub New(ByVal s As String)
        ' CDbl parses using the current culture and throws on non-numeric text.
        mV = CDbl(s)
    End Sub

    Public Sub numberFormat(ByVal nfl As String)
        mFormat = nfl
    End Sub

    Public Overrides Function ToString() As String
        ' Until numberFormat is called, the empty format gives default general formatting.
        Return mV.ToString(mFormat)
    End Function
End Class
End Namespace
