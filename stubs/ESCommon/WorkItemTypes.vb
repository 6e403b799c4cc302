' Stand-in for ESCommon's operator structure and for ADO's DataTypeEnum (the field types a
' record set reports; ADO's values).

''' <summary>Who commits a work item (the caller's own user when left empty).</summary>
<Serializable()> Public Structure CESType_Operator
    Public userId As Integer
End Structure

Public Enum DataTypeEnum
    adDouble = 5
    adDate = 7
End Enum
