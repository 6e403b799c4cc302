' Stand-in for ESCore's rules (ESRules, ESRuleQry, CESType_FilterRule), read from the server
' stand-in's store (table rules).
Imports ESCommon

Public Enum Enum_esRuleOp
    esOpNew = 1
    esOpEdit = 2
    esrop_saveByXl_new = 3
    esrop_saveByXl_edit = 4
End Enum

Public Enum Enum_esRuleType
    esrule_filterSave = 2
End Enum

''' <summary>Which rules ESRules loads: of these templates (comma list), this type, task and operation (0: any).</summary>
Public Structure CESType_FilterRule
    Public rtIds As String
    Public RuleType As String
    Public wftId As Integer
    Public Op As Integer
End Structure

Partial Public Class ESRuleQry
    Friend mRow As DataRow

    Public ReadOnly Property RuleId() As String
        Get
            Return CStr(mRow("ruleId"))
        End Get
    End Property

    Public ReadOnly Property RuleName() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property

    ''' <summary>The operations the rule runs on, a comma list.</summary>
    Public ReadOnly Property Op() As String
        Get
            Return CStr(mRow("op"))
        End Get
    End Property

    Public ReadOnly Property appMenu() As Boolean
        Get
            Return CInt(mRow("appMenu")) <> 0
        End Get
    End Property

    Public ReadOnly Property InputVars() As String
        Get
            Return CStr(mRow("inputVars"))
        End Get
    End Property

    ''' <summary>What the rule does: the fields it sets (sets/set@i = formula).</summary>
    Public ReadOnly Property Spec() As String
        Get
            Return CStr(mRow("spec"))
        End Get
    End Property
End Class

''' <summary>The rules that match the filter, 1-based.</summary>
Partial Public Class ESRules
    Inherits ESCommon.ESList(Of ESRuleQry)

    Private mState As CESType_ConnState
    Private mFilter As CESType_FilterRule

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public Sub setFilter(ByRef filter As CESType_FilterRule)
        mFilter = filter
    End Sub

    ''' <summary>The rules of the filter's templates, type and task that run on the filter's operation.</summary>
    Public Function GetAll(ByVal b1 As Boolean) As Boolean
        Load(mFilter.Op)
        Return True
    End Function

    ''' <summary>The rules of the filter's templates, type and task, whatever their operations.</summary>
    Public Function GetAllRuleQrys(ByVal conn As dhRichClient3.cConnection) As Boolean
        Load(0)
        Return True
    End Function

    Private Sub Load(ByVal op As Integer)
        mItems.Clear()
        Dim rtIds As New List(Of String)(Split(If(mFilter.rtIds, ""), ","))
        For Each r As DataRow In Store.Query("select * from rules where ruleType = @p0 and (wftId = 0 or wftId = @p1) order by ruleId",
                                             CInt(Val(mFilter.RuleType)), mFilter.wftId).Rows
            If Not rtIds.Contains(CStr(r("rtId"))) Then Continue For
            If op <> 0 AndAlso Array.IndexOf(CStr(r("op")).Split(","c), CStr(op)) < 0 Then Continue For
            mItems.Add(New ESRuleQry With {.mRow = r})
        Next
    End Sub
End Class

Partial Public Class ESRulesClass
    Inherits ESRules
End Class
