' Stand-in for ESCore's kind of standard value of a field: 1 user, 2 organisation, 3 position.
Public Enum CESEnum_StdType
    esStdUser = 1
    esStdOrg = 2
    esStdPosition = 3
End Enum
