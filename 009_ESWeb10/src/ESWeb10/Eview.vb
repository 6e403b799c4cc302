Imports System.Web.UI

Namespace ESWeb10
''' <summary>
''' Serializable, so every field type, including BookProp and the items in ArrV, must be
''' serializable as well.
''' </summary>
<System.Serializable()> Public Structure BookData
    Public TpXml() As Byte
    Public LockArea() As Byte
    Public InputVars As String
    Public ArrV As ArrayList
    Public printProp() As Byte
    Public thisBook As BookProp
End Structure

<System.Serializable()> Public Structure connInfo
    Public UserLoginName As String, connCount As Integer, addLogOnLogout As Boolean
    Public AcctDay As Integer, HasWorkFlow As Boolean
    Public workByReplacer As Boolean, replacerId As Long
    Public replacerName As String
    ''' <summary>
    ''' These fields are marked non-CLS-compliant so that their external types need not be.
    ''' </summary>
    <System.CLSCompliant(False)> Public m_state As ESCommon.CESType_ConnState

    <System.CLSCompliant(False)> Public m_login As ESCommon.CESType_LoginState
    <System.CLSCompliant(False)> Public conn As dhRichClient3.cConnection
End Structure


''' <summary>
''' Negative values hide or lock the cell, and zero and above choose an editor. No member uses -2.
''' </summary>
Public Enum editStyle
    DisplayNone = -5
    VisibitiHidden = -4
    hiddenV = -3
    cantEdit = -1
    textbox = 0
    dropdown = 1
    tree = 2
    list = 3
End Enum
Public Enum CESEnum_CompOp
    opEqual = 1
    opNotEqual = 2
    opGT = 3
    opGE = 4
    opLT = 5
    opLE = 6
    opBetween = 7
    opLike = 8
    opNotNull = 9
    opNull = 10
End Enum

<System.Serializable()> Public Structure colIndex
    Dim rcId As Integer, lstFiller As Integer, wiId As Integer, lockState As Integer, dlDate As Integer, state1 As Integer, canUpdate As Integer, CanDelete As Integer
    Dim canExport As Integer, canPrint As Integer, isFirst As Integer, noticeState As Integer
End Structure

Public Enum CESEnum_DefaultWin
    none = 0
    myWork = 1
    repFill = 2
    OpenTmp = 3
    newRep = 4
End Enum

Public Enum CesEnum_ShowDoneWiType
    CesShowDoneWiAll = 0
    CesShowDoneWiNo = 1
    CesShowDoneWiFilter = 2
End Enum
End Namespace
