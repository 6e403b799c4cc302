Namespace ESWeb10
''' <summary>字段的基本类型（标准列表字段的 BaseType）</summary>
Public Enum enumFldType
    ''' <summary>
    ''' This value is a stored base-type code, so it must not be renumbered.
    ''' </summary>
    ebString = 2
End Enum

''' <summary>字段的基本类型，条件中按日期比较的两种</summary>
Public Enum ebFldTypes
    ''' <summary>
    ''' Conditions compare fields with these two codes as dates.
    ''' </summary>
    ebTypeDate = 3
    ebTypeDateTime = 4
End Enum
End Namespace
