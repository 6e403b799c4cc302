' Stand-in for the server product's ESCal10 library (Calculator): evaluates the formula text it
' is given with ClosedXML's formula engine, and encodes messages between the site's own parts.
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Calculator
    ''' <summary>
    ''' Evaluates an Excel formula whose cell references were replaced by values; #date# literals
    ''' become date serials. Returns the result as text.
    ''' </summary>
    Public Function Calculate(ByVal str1 As String, ByVal iBaseType As Integer, ByVal p3 As Boolean) As String
        If String.IsNullOrWhiteSpace(str1) Then Return ""
        Dim expr As String = Regex.Replace(str1, "#([^#""]+)#", Function(m) CDate(m.Groups(1).Value).ToOADate().ToString(Globalization.CultureInfo.InvariantCulture))
        If expr.StartsWith("=") Then expr = expr.Substring(1)
        Dim v As Object
        Try
            v = ClosedXML.Excel.XLWorkbook.EvaluateExpr(expr)
        Catch ex As ClosedXML.Excel.CalcEngine.ExpressionParseException
            ' An operand left out (an empty cell put into the formula) gives an empty result.
            Return ""
        End Try
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", Globalization.CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function EncryptMessage(ByVal s As String, ByVal key As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(If(s, "")))
    End Function

    Public Function DecryptMessage(ByVal s As String, ByVal key As String) As String
        Return Encoding.UTF8.GetString(Convert.FromBase64String(If(s, "")))
    End Function
End Class

Partial Public Class CalculatorClass
    Inherits Calculator
End Class
