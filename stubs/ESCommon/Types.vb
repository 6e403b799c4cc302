' Stand-in for the server product's ESCommon library: the shared structures and enums.

<Serializable()> Public Structure CESType_ConnState
    Public server As String
    Public port As Integer
    Public db As String
    Public userId As String
    Public userName As String
    Public sesId As String
    Public workDir As String
End Structure

<Serializable()> Public Structure CESType_LoginState
    Public userId As Object
    Public userLogin As String
    Public userName As String
    Public agentId As Long
    Public agentName As String
    Public chargeDeptId As String
    Public edition As Short
    Public isAdmin As Boolean
    Public isDeptAdmin As Object
    Public isDesigner As Object
    Public isNoticeAdmin As Object
    Public isProcessAdmin As Boolean
    Public workAsAgent As Integer
End Structure

Public Enum CESEnum_AppNo
    ES_SA = 1
    ESAGENT = 2
    Excel = 3
    ES_AppNo_Query = 4
End Enum

Public Enum CESEnum_Edition
    Standard = 1
    Professional = 2
    Enterprise = 3
    ES_CUSTOMER_EDITION = 4
End Enum

Public Enum CESEnum_LogType
    ltLogin = 1
    ltOperate = 2
    ltDesign = 3
    ltSystem = 4
    ltError = 5
End Enum

Public Enum CESEnum_File
    CESF_NOT_LOGIN = 0
    CESF_SIMPLE_LOGIN = 1
    CESF_FULL_LOGIN = 2
End Enum

Public Enum CESEnum_SystemError
    CESR_sys_err = -1000
    CESR_file_save_err = -1001
End Enum
