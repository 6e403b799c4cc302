' Stand-in for ESCore's workflow task (ESwfTask), rights on a template (ESACMgr) and a template's
' printing settings (ESSheetProps), read from the server stand-in's store.
Imports ESCommon

Public Enum CESEnum_wftaskCoManner
    sequence = 0
    Task_singleOne = 0
End Enum

Partial Public Class ESwfTask
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mRow As DataRow

    Public Sub connect(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public Function GetOne(ByVal wftId As Integer, Optional ByVal p2 As Object = Nothing, Optional ByVal b3 As Boolean = False) As Boolean
        Dim t As DataTable = Store.Query("select * from wfTasks where id = @p0", wftId)
        If t.Rows.Count = 0 Then
            Return Fail(301, "流程节点 " & wftId & " 不存在。")
        End If
        mRow = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property flag() As CESEnum_wftaskCoManner
        Get
            Return CType(CInt(mRow("flag")), CESEnum_wftaskCoManner)
        End Get
    End Property

    Public ReadOnly Property canReturn() As Boolean
        Get
            Return CInt(mRow("canReturn")) <> 0
        End Get
    End Property

    Public ReadOnly Property saveCaption() As String
        Get
            Return CStr(mRow("saveCaption"))
        End Get
    End Property
End Class

Partial Public Class ESACMgr
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState

    Public Sub connect(ByVal state As CESType_ConnState, Optional ByVal conn As dhRichClient3.cConnection = Nothing)
        mState = state
    End Sub

    ''' <summary>The export and print rights of a user on a template (ESTmpAci.OfUser).</summary>
    Public Function UserTmpAcl(ByVal userId As Integer, ByVal rtId As String, Optional ByRef canExport As Boolean = False,
            Optional ByRef canPrint As Boolean = False, Optional ByVal b5 As Boolean = False) As Boolean
        Dim a As ESTmpAci = ESTmpAci.OfUser(rtId, userId)
        canExport = a.export
        canPrint = a.prt
        Return True
    End Function
End Class

Partial Public Class ESACMgrClass
    Inherits ESACMgr
End Class

''' <summary>The printing settings of a template's sheets (Prop: Nothing when it has none).</summary>
Partial Public Class ESSheetProps
    Private mState As CESType_ConnState
    Private mRtId As String
    Private mProp As ESXmlDoc

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public Sub init(ByVal rtId As String, Optional ByVal i2 As Integer = 0)
        mRtId = rtId
    End Sub

    Public Sub Load()
        Dim s As String = CStr(If(Store.Scalar("select printProp from tmps where rtId = @p0", mRtId), ""))
        mProp = If(s = "", Nothing, New ESXmlDoc(s))
    End Sub

    Public ReadOnly Property Prop() As ESXmlDoc
        Get
            Return mProp
        End Get
    End Property
End Class
