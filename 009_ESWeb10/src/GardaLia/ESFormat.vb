' Turns raw field values into display text using format rules held in XML elements. The
' constructor indexes each format element under every field id listed in its comma-separated flds
' attribute. getValByStyle finds a format, either by field id or by first resolving the field that
' covers a sheet cell, and passes it to FormatVal. FormatVal branches on the element's t attribute
' into date/time, number or percent formatting. Date rules go through myFormatDateTime and
' getDbnum1, which spells 0 to 9999 with resource digit and unit strings. Results come back
' through the ByRef sV and sTxt parameters.
Imports System.Xml


Namespace GardaLia
Public Class ESFormat
    ''' <summary>
    ''' Several keys can point to the same element, because every id in one flds list maps to that
    ''' element.
    ''' </summary>
    Dim m_hFormat As Hashtable 'Key==flds ,value is the xmlnode;
    ''' <summary>
    ''' A null root or a root with no children leaves the table empty, so every later lookup takes
    ''' the no-format path in getValByStyle.
    ''' </summary>
    Public Sub New(ByVal stsRoot As XmlElement)
        m_hFormat = New Hashtable
        m_hFormat.Clear()
        If stsRoot Is Nothing Then
            Exit Sub
        End If
        If stsRoot.ChildNodes.Count = 0 Then
            Exit Sub
        End If
        Dim iLen As Integer
        Dim js() As String
        Dim i As Integer
        Dim tpElem As XmlElement
        ' The typed loop variable casts each child node to XmlElement, so the root is expected to
        ' hold element children only.
        For Each tpElem In stsRoot.ChildNodes
            If tpElem.GetAttribute("flds") <> "" Then
                ' Pieces are not trimmed, so flds="A1,B2" gives keys A1 and B2, but "A1, B2" gives
                ' A1 and " B2".
                js = tpElem.GetAttribute("flds").Split(","c)
                iLen = js.Length
                For i = 0 To iLen - 1
                    ' Hashtable.Add throws when a key is already present, so a field id may appear
                    ' in only one flds list across all children.
                    m_hFormat.Add(js(i).ToString, tpElem)
                Next
            End If
         Next
    End Sub
    ''' <summary>
    ''' sTxt starts as a copy of sV, so with no format, or a format that does not set it, the
    ''' display text is the raw value.
    ''' </summary>
    Public Sub getValByStyle(ByVal sFldId As String, ByRef sV As String, ByRef sTxt As String)
        Dim bGet As Boolean = False
        Dim tpNode As XmlElement
        sTxt = sV
        If m_hFormat.ContainsKey(sFldId) = True Then
            tpNode = CType(m_hFormat.Item(sFldId), XmlElement)
        Else
            tpNode = Nothing
        End If
        If tpNode Is Nothing = False Then
            FormatVal(tpNode, sV, sTxt)
            bGet = True
        End If
        If bGet = False Then
            If IsNumeric(sV) = True Then
                ' This handles only an uppercase E after the first character. For example,
                ' "1.23E+3" becomes "1230" in both sV and sTxt, and "1E-16" rounds to "0".
                If sV.IndexOf("E") > 0 Then
                    sV = Math.Round(CDbl(sV), 15).ToString
                    sTxt = sV
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Resolves the field that owns cell (r, c) on sheet sh, then formats as the id-based overload
    ''' does.
    ''' </summary>
    Public Sub getValByStyle(ByVal tpRoot As XmlElement, ByVal sh As Integer, ByVal r As Long, ByVal c As Long, ByRef sV As String, ByRef sTxt As String)
        Dim tpNode As XmlElement
        Dim sFldId As String = ""
        ' The bounds are inclusive on both ends, so r=5 matches r1=3 and r2=5. When ranges
        ' overlap, the first matching f in document order wins.
        tpNode = CType(tpRoot.SelectSingleNode("ts/t/f[@sh='" & CStr(sh) & "' and @r1<=" & CStr(r) & " and @r2>=" & CStr(r) & " and @c1<=" & CStr(c) & " and @c2>=" & CStr(c) & "]"), XmlElement)
        If tpNode Is Nothing = False Then
            sFldId = tpNode.GetAttribute("i")
        End If
        ' When no field covers the cell, the id is empty. That id finds a format only if some flds
        ' list held an empty entry, such as "A,,B".
        getValByStyle(sFldId, sV, sTxt)
    End Sub
    ''' <summary>
    ''' Handles number style when the Number path fails. d sets the decimals, c=1 turns on group
    ''' separators, and m is a prefix symbol. Missing attributes mean 0 decimals, no separator and
    ''' no prefix.
    ''' </summary>
    Private Function myFormatNumber(oNode As XmlElement, ByVal sV As String) As String
        Dim iNumDigitsAfterDecimal As Integer = 0
        Dim iUseSeparator As Integer = 0
        Dim sMoneySymbol As String = ""
        If IsNumeric(sV) = False Then
            Return sV
        End If
        If oNode.Attributes.GetNamedItem("d") Is Nothing = False Then
            iNumDigitsAfterDecimal = CInt(oNode.GetAttribute("d"))
        End If
        If oNode.Attributes.GetNamedItem("c") Is Nothing = False Then
            iUseSeparator = CInt(oNode.GetAttribute("c"))
        End If
        If oNode.Attributes.GetNamedItem("m") Is Nothing = False Then
            sMoneySymbol = oNode.GetAttribute("m")
        End If
        ' Math.Round on a Double rounds halves to even, so "2.5" with no d becomes "2" and "3.5"
        ' becomes "4".
        sV = CStr(Math.Round(CDbl(sV), iNumDigitsAfterDecimal))
        Dim sTxt As String
        ' N inserts group separators and F does not, both in the current culture. For example,
        ' 1234.567 with d=2 gives "1,234.57" under N and "1234.57" under F in an en-US culture.
        If iUseSeparator = 1 Then
            sTxt = (CDbl(sV)).ToString("N" & CStr(iNumDigitsAfterDecimal))
        Else
            sTxt = (CDbl(sV)).ToString("F" & CStr(iNumDigitsAfterDecimal))
        End If
        If sMoneySymbol <> "" Then
            sTxt = sMoneySymbol & "" & sTxt
        End If
        Return sTxt
    End Function
    ''' <summary>
    ''' Applies the whole style table in one place. When the value does not fit the style, it
    ''' returns early and leaves sTxt as the caller passed it.
    ''' </summary>
    Private Sub getVal_old(ByVal oNode As XmlElement, ByRef sV As String, ByRef sTxt As String)
        Dim iNumDigitsAfterDecimal As Integer = 0
        Dim iUseSeparator As Integer = 0
        Dim sMoneySymbol As String = ""
        Dim sValTmp As String = sV
        ' CInt fails on an empty string, so the element must carry a numeric t attribute.
        Dim iStyle As Integer = CInt(oNode.GetAttribute("t"))
        Dim sFmtRule As String
        If iStyle = 0 Then
        ElseIf iStyle = 1 Then 'Number;
            If IsNumeric(sV) = False Then
                Exit Sub
            End If
            If oNode.Attributes.GetNamedItem("d") Is Nothing = False Then
                iNumDigitsAfterDecimal = CInt(oNode.GetAttribute("d"))
            End If
            If oNode.Attributes.GetNamedItem("c") Is Nothing = False Then
                iUseSeparator = CInt(oNode.GetAttribute("c"))
            End If
            If oNode.Attributes.GetNamedItem("m") Is Nothing = False Then
                sMoneySymbol = oNode.GetAttribute("m")
            End If
            ' Unlike FormatVal, this writes the rounded value back into the caller's sV.
            sV = CStr(Math.Round(CDbl(sV), iNumDigitsAfterDecimal))
            If iUseSeparator = 1 Then
                sTxt = (CDbl(sV)).ToString("N" & CStr(iNumDigitsAfterDecimal))
            Else
                sTxt = (CDbl(sV)).ToString("F" & CStr(iNumDigitsAfterDecimal))
            End If
            If sMoneySymbol <> "" Then
                sTxt = sMoneySymbol & "" & sTxt
            End If
        ElseIf iStyle = 2 Then 'Percent;

            If IsNumeric(sV) = False Then
                Exit Sub
            End If
            If oNode.Attributes.GetNamedItem("d") Is Nothing = False Then
                iNumDigitsAfterDecimal = CInt(oNode.GetAttribute("d"))
            End If
            ' The p format multiplies by 100, so 0.125 with d=1 shows 12.5 followed by the
            ' culture's percent sign.
            sTxt = (CDbl(sV)).ToString("p" & CStr(iNumDigitsAfterDecimal))
        ElseIf iStyle = 3 Then 'DateAndTime;
            If IsDate(sV) = False Then
                Exit Sub
            End If
            sFmtRule = oNode.GetAttribute("s")
            Dim sNfl As String = oNode.GetAttribute("nfl")
            ' In .NET custom date patterns, m means minutes and M means months, so for d rules
            ' every lowercase m in nfl becomes a month specifier.
            If Left(sFmtRule, 1) = "d" Then
                sNfl = Replace(sNfl, "m", "M")
            End If
            Select Case sFmtRule
                Case "d1"
                    ' The year is spelled digit by digit without units, while month and day use
                    ' place units. Resource strings S00248 to S00250 follow each part.
                    sTxt = getDbnum1(Year(CDate(sV)), False) & Resources.res.S00248 & getDbnum1(Month(CDate(sV)), True) & Resources.res.S00249 & getDbnum1(Day(CDate(sV)), True) & Resources.res.S00250
                Case "d2"
                    sTxt = getDbnum1(Year(CDate(sV)), False) & Resources.res.S00248 & getDbnum1(Month(CDate(sV)), True) & Resources.res.S00249
                Case "d3"
                    sTxt = getDbnum1(Month(CDate(sV)), True) & Resources.res.S00249 & getDbnum1(Day(CDate(sV)), True) & Resources.res.S00250
                Case "d4"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d5"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d6"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d7"
                    sTxt = CStr(Weekday(CDate(sV)))
                    ' Weekday counts Sunday as 1, and WeekdayName reads that number the same way.
                    sTxt = WeekdayName(CInt(sTxt), False, FirstDayOfWeek.Sunday)
                Case "d8"
                    sTxt = CStr(Weekday(CDate(sV)))
                    sTxt = Right(WeekdayName(CInt(sTxt), True, FirstDayOfWeek.Sunday), 1)
                Case "d9"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d10"
                    ' This undoes the month substitution for the time part and maps AM/PM to the
                    ' .NET designator tt.
                    sNfl = Replace(sNfl, "h:MM AM/PM", "h:mm tt")
                    sTxt = Format(CDate(sV), sNfl)
                Case "d11"
                    ' Turns a 12-hour h:MM produced by the substitution into 24-hour H:mm.
                    sNfl = Replace(sNfl, "h:MM", "H:mm")
                    sTxt = Format(CDate(sV), sNfl)
                Case "d12"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d13"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d14"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d15"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d16"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d17"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d18"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d19"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d20"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d21"
                    sTxt = Format(CDate(sV), sNfl)
                Case "d22"
                    sTxt = Format(CDate(sV), sNfl)
                Case "t1"
                    ' Every lowercase h in the pattern becomes H, so all hour specifiers switch to
                    ' the 24-hour clock.
                    sNfl = Replace(sNfl, "h", "H")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t2"
                    sNfl = Replace(sNfl, "AM/PM", "tt")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t3"
                    sNfl = Replace(sNfl, "h", "H")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t4"
                    sNfl = Replace(sNfl, "AM/PM", "tt")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t5"
                    sNfl = Replace(sNfl, "h", "H")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t6"
                    sNfl = Replace(sNfl, "h", "H")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t7"
                    ' The resource string S00269 in the pattern is swapped for tt so Format emits
                    ' the culture's AM/PM designator.
                    sNfl = Replace(sNfl, Resources.res.S00269, "tt")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t8"
                    sNfl = Replace(sNfl, Resources.res.S00269, "tt")
                    sTxt = Format(CDate(sV), sNfl)
                Case "t9"
                    sTxt = getDbnum1(Hour(CDate(sV)), True) & Resources.res.S00251 & getDbnum1(Minute(CDate(sV)), True) & Resources.res.S00252
                Case "t10"
                    ' %h forces a single-character custom pattern, which gives the 12-hour hour,
                    ' so 14:05 spells hour 2 after the designator.
                    sTxt = Format(CDate(sV), "tt") & getDbnum1(CInt(Format(CDate(sV), "%h")), True) & Resources.res.S00251 & getDbnum1(Minute(CDate(sV)), True) & Resources.res.S00252
                Case Else
                    ' Any unlisted s value falls back to the culture's short date.
                    sTxt = FormatDateTime(CDate(sV), DateFormat.ShortDate)

            End Select
           
        End If
    End Sub


    ''' <summary>
    ''' Spells v using resource strings. Negative numbers use their absolute value, 0 gives the zero
    ''' digit, and five or more digits return plain decimal text.
    ''' </summary>
    Private Function getDbnum1(ByVal v As Integer, ByVal hasUnit As Boolean) As String
        Dim iDigi(0 To 9) As String
        Dim iPos(0 To 3) As String
        Dim iTC(0 To 3, 0 To 4) As String
        Dim sOneChar As String
        Dim i As Integer
        Dim p As Integer


        For i = 0 To 9
            ' Digit n is read from resource S00(254+n), so the names run from S00254 to S00263.
            iDigi(i) = CStr(Resources.res.ResourceManager.GetObject("S00" & (254 + i).ToString))
        Next
        ' The place units are ones (no unit), tens, hundreds and thousands, indexed by p from the
        ' right.
        iPos(0) = ""
        iPos(1) = Resources.res.S00264
        iPos(2) = Resources.res.S00265
        iPos(3) = Resources.res.S00266
        v = Math.Abs(v)
        Dim sv As String
        Dim iLen As Integer
        Dim iLen2 As Integer
        If v = 0 Then
            getDbnum1 = iDigi(0)
            Exit Function
        End If
        sv = CStr(v)
        iLen = Len(sv)
        ' This limit keeps p within the four slots of iPos.
        If iLen > 4 Then  'Larger than 9999;
            Return CStr(v)
        End If
        p = -1
        ' Reads digits from the rightmost, so for 305, p=0 holds 5, p=1 holds 0 and p=2 holds 3.
        For i = iLen To 1 Step -1
            sOneChar = Mid(sv, i, 1)
            p = p + 1
            iTC(0, p) = sOneChar
            iTC(1, p) = iDigi(CInt(sOneChar))
            iTC(2, p) = iPos(p)
        Next
        ' A trailing zero emits nothing with units, so 300 yields only three followed by the
        ' hundreds unit.
        iLen2 = p
        sv = ""
        ' With units, each nonzero digit is followed by its place unit, and a run of inner zeros
        ' gives one zero digit, so 305 gives three, hundreds, zero, five. Without units, 2024
        ' becomes four digit strings.
        For i = iLen2 To 0 Step -1
            If hasUnit = True Then
                If iTC(0, i) <> "0" Then
                    sv = sv & iTC(1, i) & iTC(2, i)
                ElseIf i > 0 AndAlso iTC(0, i - 1) <> "0" Then
                    sv = sv & iTC(1, i)
                End If
            Else
                sv = sv & iTC(1, i)
            End If
        Next
        ' The digit one (S00255) followed by the tens unit (S00264) loses its first character, so
        ' 15 spells tens then five.
        If sv.Length >= 2 Then
            If Left(sv, 2) = Resources.res.S00255 & Resources.res.S00264 Then
                sv = Mid(sv, 2)
            End If
        End If
        Return sv
    End Function
    ''' <summary>
    ''' Holds the same rule table as the date branch of getVal_old, but returns the text. A value
    ''' that is not a date returns an empty string.
    ''' </summary>
    Private Function myFormatDateTime(ByVal s As String, ByVal sNfl As String, ByVal sV As String) As String
        Dim sTxt As String = ""
        If IsDate(sV) = False Then
            Return ""
        End If
        ' Only rules whose name starts with d get the m-to-M change, so t rules keep m as minutes.
        If Left(s, 1) = "d" Then
            sNfl = Replace(sNfl, "m", "M")
        End If
        Select Case s
            Case "d1"
                sTxt = getDbnum1(Year(CDate(sV)), False) & Resources.res.S00248 & getDbnum1(Month(CDate(sV)), True) & Resources.res.S00249 & getDbnum1(Day(CDate(sV)), True) & Resources.res.S00250
            Case "d2"
                sTxt = getDbnum1(Year(CDate(sV)), False) & Resources.res.S00248 & getDbnum1(Month(CDate(sV)), True) & Resources.res.S00249
            Case "d3"
                sTxt = getDbnum1(Month(CDate(sV)), True) & Resources.res.S00249 & getDbnum1(Day(CDate(sV)), True) & Resources.res.S00250
            Case "d4"
                sTxt = Format(CDate(sV), sNfl)
            Case "d5"
                sTxt = Format(CDate(sV), sNfl)
            Case "d6"
                sTxt = Format(CDate(sV), sNfl)
            Case "d7"
                sTxt = CStr(Weekday(CDate(sV)))
                sTxt = WeekdayName(CInt(sTxt), False, FirstDayOfWeek.Sunday)
            Case "d8"
                sTxt = CStr(Weekday(CDate(sV)))
                ' Keeps only the last character of the abbreviated weekday name.
                sTxt = Right(WeekdayName(CInt(sTxt), True, FirstDayOfWeek.Sunday), 1)
            Case "d9"
                sTxt = Format(CDate(sV), sNfl)
            Case "d10"
                sNfl = Replace(sNfl, "h:MM AM/PM", "h:mm tt")
                sTxt = Format(CDate(sV), sNfl)
            Case "d11"
                sNfl = Replace(sNfl, "h:MM", "H:mm")
                sTxt = Format(CDate(sV), sNfl)
            Case "d12"
                sTxt = Format(CDate(sV), sNfl)
            Case "d13"
                sTxt = Format(CDate(sV), sNfl)
            Case "d14"
                sTxt = Format(CDate(sV), sNfl)
            Case "d15"
                sTxt = Format(CDate(sV), sNfl)
            Case "d16"
                sTxt = Format(CDate(sV), sNfl)
            Case "d17"
                sTxt = Format(CDate(sV), sNfl)
            Case "d18"
                sTxt = Format(CDate(sV), sNfl)
            Case "d19"
                sTxt = Format(CDate(sV), sNfl)
            Case "d20"
                sTxt = Format(CDate(sV), sNfl)
            Case "d21"
                sTxt = Format(CDate(sV), sNfl)
            Case "d22"
                sTxt = Format(CDate(sV), sNfl)
            Case "t1"
                sNfl = Replace(sNfl, "h", "H")
                sTxt = Format(CDate(sV), sNfl)
            Case "t2"
                sNfl = Replace(sNfl, "AM/PM", "tt")
                sTxt = Format(CDate(sV), sNfl)
            Case "t3"
                sNfl = Replace(sNfl, "h", "H")
                sTxt = Format(CDate(sV), sNfl)
            Case "t4"
                sNfl = Replace(sNfl, "AM/PM", "tt")
                sTxt = Format(CDate(sV), sNfl)
            Case "t5"
                sNfl = Replace(sNfl, "h", "H")
                sTxt = Format(CDate(sV), sNfl)
            Case "t6"
                sNfl = Replace(sNfl, "h", "H")
                sTxt = Format(CDate(sV), sNfl)
            Case "t7"
                sNfl = Replace(sNfl, Resources.res.S00269, "tt")
                sTxt = Format(CDate(sV), sNfl)
            Case "t8"
                sNfl = Replace(sNfl, Resources.res.S00269, "tt")
                sTxt = Format(CDate(sV), sNfl)
            Case "t9"
                sTxt = getDbnum1(Hour(CDate(sV)), True) & Resources.res.S00251 & getDbnum1(Minute(CDate(sV)), True) & Resources.res.S00252
            Case "t10"
                sTxt = Format(CDate(sV), "tt") & getDbnum1(CInt(Format(CDate(sV), "%h")), True) & Resources.res.S00251 & getDbnum1(Minute(CDate(sV)), True) & Resources.res.S00252
            Case Else
                sTxt = FormatDateTime(CDate(sV), DateFormat.ShortDate)
        End Select
        Return sTxt
    End Function
    ''' <summary>
    ''' Style 0, and any t value other than 1, 2 or 3, leaves sTxt as the caller set it. sV is never
    ''' changed here.
    ''' </summary>
    Public Sub FormatVal(ByVal oNode As XmlElement, ByRef sV As String, ByRef sTxt As String)
        ' The element must have a numeric t attribute, because CInt of the empty string from a
        ' missing one throws.
        Dim iStyle As Integer = CInt(oNode.GetAttribute("t"))
        Dim sFmtRule As String
        If iStyle = 0 Then
            Exit Sub
        End If
        Dim sNfl As String = oNode.GetAttribute("nfl")
        If iStyle = 3 Then 'DateAndTime;
            If IsDate(sV) = True Then
                sFmtRule = oNode.GetAttribute("s")
                sTxt = myFormatDateTime(sFmtRule, sNfl, sV)
            Else
                ' A non-date clears the text, unlike number style, which shows the raw value.
                sTxt = ""
            End If
        ElseIf iStyle = 1 Then 'Number;
            If IsNumeric(sV) = False Then
                sTxt = sV
                Exit Sub
            End If
            Try
                Dim oNumber As Object
                ' The object is late-bound, so numberFormat is resolved at run time against
                ' whatever Number exposes.
                oNumber = New Number(sV)
                oNumber.numberFormat(sNfl)
                sTxt = oNumber.ToString
            Catch
                ' Any exception from building, formatting or printing the Number falls back to the
                ' d, c and m attributes.
                sTxt = myFormatNumber(oNode, sV)
            End Try
            Exit Sub
        ElseIf iStyle = 2 Then 'Percent;

            ' A non-numeric value keeps sTxt as passed, which getValByStyle has already set to the
            ' raw value.
            If IsNumeric(sV) = False Then
                Exit Sub
            End If
            Dim iNumDigitsAfterDecimal As Integer = 0
            If oNode.Attributes.GetNamedItem("d") Is Nothing = False Then
                iNumDigitsAfterDecimal = CInt(oNode.GetAttribute("d"))
            End If
            sTxt = (CDbl(sV)).ToString("p" & CStr(iNumDigitsAfterDecimal))
        End If
    End Sub

End Class
End Namespace
