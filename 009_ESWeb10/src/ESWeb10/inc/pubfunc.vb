' Holds shared constants for the web application, plus two helpers for separator-joined string
' lists. The constants cover log kinds, report rounding, book status letters, query sources,
' collection cycles, access masks, field types, cell attribute defaults and event timing. Both
' helpers wrap the list and the item in the separator before searching, so only whole items match.
' f_appItemToList changes the caller's string through ByRef, while f_itemExists only reads it.
Namespace ESWeb10.inc
Public Module pubfunc

    ''''''''''''''''''''''''''''''''''''''''''''
    '运行日志类型
    Public Const esLogOp = 1
    Public Const esLogErr = 2
    Public Const esLogBak = 3

    Public Const esRepOther = 0     '报表取整类型
    Public Const esRepSheet = 1
    Public Const esRepBook = 2
    Public Const esRepReport = 3

    Public Const esColorSelected = &HC0
    Public Const esColorDefault = &H80000008

    Public Const esFocusBtnColor = &HFFFFC8
    'Book StatusFlag
    Public Const esBKTemp As String = "T"
    Public Const esBKCase As String = "C"
    Public Const esBKBook As String = "B"
    Public Const esBKWi As String = "W"

    '历史库查询条件取min
    Public Const esMin As Double = -2147483648.0#
    '查询条件的来源格式
    Public Const esById = 1
    Public Const esByName = 2
    Public Const esByNo = 3
    Public Const esByRt = 4

    '查询条件所应用的匹配类型
    '匹配
    Public Const esByPattern As Integer = 3

    '用户登录方式
    '登录时按登录名匹配
    Public Const esByLogin As Integer = 3

    '数据采集周期
    Public Const esCycleYear = 1
    Public Const esCycleSemiYear = 2
    Public Const esCycleQuarter = 3
    Public Const esCycleMonth = 4
    Public Const esCycleSemiMonth = 5
    Public Const esCycleTenDay = 6
    Public Const esCycleWeek = 7
    Public Const esCycleDay = 8
    Public Const esCycleWorkShift = 9
    Public Const esCycleNo = 0

    '报表统计类型
    Public Const esRepGenMonth = 0
    Public Const esRepFinMonth = 1

    '实时数据库变量状态
    Public Const esRTStateStop = 0 '停用
    Public Const esRTStateUse = 1 '启用

    '作业授权mask
    Public Const esACWrite = 1 '写入
    Public Const esACRead = 2 '计算读取
    Public Const esACCreate = 3 '生成
    Public Const esACDesign = 4 '设计

    '作业异常处理流向分类    
    Public Const esGiveTo = 1
    Public Const esGetFrom = 2

    '逻辑库表变量状态
    Public Const esDTStateInitial = 0
    Public Const esDTStateCreated = 1
    Public Const esDTStateStop = 2

    ''''''''''''''''''''''''''''''''''''''''''''
    '逻辑库字段类型
    Public Const esTypeNum = 1
    Public Const esTypeString = 2
    Public Const esTypeDate = 3
    Public Const esTypeLogic = 4
    Public Const esTypeVar = 5
    Public Const esTypeNone = 0
    Public Const esTypePic = 6
    Public Const esTypeLink = 7

    '关键字分类
    Public Const esGlWord As Integer = 1
    Public Const esGlSubject As Integer = 2

    '报表设计时，单元格属性设定
    Public Const CFtr_assigned As Integer = 0
    Public Const CFtr_fixed As Integer = 1
    Public Const CFtr_calculated As Integer = 2
    '工作项状态
    Public Const wiState_wait As Integer = 0
    Public Const wiState_open As Integer = 1
    Public Const wiState_close As Integer = 2

    'rn(row number)/1
    Public Const AttRn As Integer = 1
    'cn(column number)/1
    Public Const AttCn As Integer = 1
    'Autowrap
    Public Const AttAutowrap As Integer = 0
    'Font/宋体
    Public Const AttFont As String = "宋体"
    'FontSize/10pt
    Public Const AttFontsize As String = "10pt"
    'Align/left
    Public Const AttAlign As String = "left"
    'VAlign/bottom
    Public Const AttValign As String = "bottom"
    'Class/td0000
    Public Const AttClass As String = "td0000"
    'bgcolor/#FFFFFF
    Public Const AttBgcolor As String = "#FFFFFF"
    'fontcolor/#000000
    Public Const AttFontcolor As String = "#000000"
    'Enabled/ ＝1可編輯，<>1僅可鎖定
    Public Const AttEnabled As Integer = 1

    Public Const esManual As Integer = 0
    Public Const esAuto As Integer = 1
    Public Const esWhenNew As Integer = 2
    Public Const esWhenOpen As Integer = 3
    Public Const esWhenRead As Integer = 4
    Public Const esBeforeSave As Integer = 5
    ''' <summary>
    ''' These two reuse the values 0 and 1 of esManual and esAuto, so a stored number alone does not
    ''' show which group of codes it belongs to.
    ''' </summary>
    Public Const esWhenSave As Integer = 0
    Public Const esWhenDelete As Integer = 1

    ''''''''''''''''''''''''''''''''''''''''''''
    '工作流程状态
    Public Enum wi_state1 As Integer
        Normal = 0
        saveTemp = 1
        untread = 2
    End Enum

    ''''''''''''''''''''''''''''''''''''''''''''
    '产生自动化对象选项
    Public Enum esPrintProp As Integer
        eCopies = 0
        eRange = 1
        eTarget = 2
    End Enum

    ''''''''''''''''''''''''''''''''''''''''''''
    Public Function f_appItemToList(ByVal itemName As String, ByRef itemList As String, Optional ByVal splitChar As String = ",", Optional ByVal ignoreChkRepeat As Boolean = False) As Boolean
        Dim bExists As Integer
        ' A Nothing or empty list simply becomes the item, with no leading separator and no
        ' duplicate check.
        If itemList Is Nothing OrElse itemList.Length = 0 Then
            itemList = itemName
        Else
            If Not ignoreChkRepeat Then
                ' Wrapping both sides in the separator matches whole items only: list "a,bc" with
                ' item "b" searches ",b," in ",a,bc,", finds nothing, and the list becomes
                ' "a,bc,b".
                bExists = InStr(1, splitChar + itemList + splitChar, splitChar + itemName + splitChar)
            End If

            ' When ignoreChkRepeat is True the search is skipped and bExists keeps its default 0,
            ' so the item is appended even if it repeats.
            If bExists = 0 Then
                itemList += splitChar + itemName
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Reports whether itemName is one whole item of itemList; itemList is passed ByRef but is not
    ''' changed.
    ''' </summary>
    Public Function f_itemExists(ByVal itemName As String, ByRef itemList As String, Optional ByVal splitChar As String = ",") As Boolean
        
        ' A Nothing or empty list has no items, so the answer is False before any search is made.
        If itemList Is Nothing OrElse itemList.Length = 0 Then
            Return False
        Else
            ' InStr returns a 1-based position or 0, so any positive result means a match: list
            ' "x,y" with item "y" searches ",y," in ",x,y," and gets 3, giving True.
            Return InStr(splitChar + itemList + splitChar, splitChar + itemName + splitChar) > 0
        End If
       
    End Function

End Module
End Namespace
