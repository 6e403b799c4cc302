#If CESMANAGER = 0 Then
Namespace Excel
#End If
    ' Importing from Excel VBA type library
    Public Enum XlBorderWeight
        ''' <summary>
        ''' Weights grow with the value from hairline (1) through thin (2) to thick (4), and only
        ''' xlMedium breaks this order.
        ''' </summary>
        xlHairline = 1
        xlThin = 2
        xlThick = 4
        ''' <summary>
        ''' Values must stay equal to Excel's own constants, so xlMedium is -4138 and not 3.
        ''' </summary>
        xlMedium = -4138
    End Enum

    ''' <summary>
    ''' Declared Friend, unlike the public XlBorderWeight, so this enum and those below are visible
    ''' only inside their own assembly.
    ''' </summary>
    Friend Enum XlDVAlertStyle
        xlValidAlertStop = 1
        xlValidAlertWarning = 2
        xlValidAlertInformation = 3
    End Enum

    ''' <summary>
    ''' Value order is not calendar order: xlTomorrow is 6 and xlThisMonth is 9, so a range of
    ''' values does not match a span of days.
    ''' </summary>
    Friend Enum XlTimePeriods
        xlToday = 0
        xlYesterday = 1
        xlLast7Days = 2
        xlThisWeek = 3
        xlLastWeek = 4
        xlLastMonth = 5
        xlTomorrow = 6
        xlNextWeek = 7
        xlNextMonth = 8
        xlThisMonth = 9
    End Enum

    ''' <summary>
    ''' Values run from 0 to 10 with no gaps, and 0 means no control over input mode.
    ''' </summary>
    Friend Enum XlIMEMode
        xlIMEModeNoControl = 0
        xlIMEModeOn = 1
        xlIMEModeOff = 2
        xlIMEModeDisable = 3
        xlIMEModeHiragana = 4
        xlIMEModeKatakana = 5
        xlIMEModeKatakanaHalf = 6
        xlIMEModeAlphaFull = 7
        xlIMEModeAlpha = 8
        xlIMEModeHangulFull = 9
        xlIMEModeHangul = 10
    End Enum

    ''' <summary>
    ''' xlContains is 0, so it is the value of any unset field of this type.
    ''' </summary>
    Friend Enum XlContainsOperator
        xlContains = 0
        xlDoesNotContain = 1
        xlBeginsWith = 2
        xlEndsWith = 3
    End Enum
#If CESMANAGER = 0 Then
End Namespace
#End If
