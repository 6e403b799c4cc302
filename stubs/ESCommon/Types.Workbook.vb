' Stand-in for ESCommon's types that the spreadsheet-side workbook (part 005) declares: a field's base
' type (as the store's xlFields.bt) and an error record.
Public Enum CESEnum_BaseType
    estpNumber = 1
    estpString = 2
    estpDate = 3
End Enum

Public Structure CESType_ErrInfo
    Public Number As Integer
    Public Description As String
    Public Source As String
End Structure
