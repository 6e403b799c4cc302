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
''' Negative values hide or lock the cell, and zero and above choose an editor. Several names share
''' a value: the parts name the same styles differently.
''' </summary>
Public Enum editStyle
    DisplayNone = -5
    sHide = -5
    HideCell = -5
    VisibitiHidden = -4
    hiddenV = -3
    hidden = -3
    NoneNoneRow = -3
    slave = -2
    MergeCell = -2
    cantEdit = -1
    disableEdit = -1
    Normal = -1
    textbox = 0
    dropdown = 1
    tree = 2
    list = 3
    treeselect = 4
    newImg = 4
    searchText = 5
    canWrite = 5
    ''' <summary>The depth given to a formula whose order of calculation is unknown: after all others.</summary>
    SumByM2 = 99
End Enum

''' <summary>Base type of a cell (bt): how it is shown.</summary>
Public Enum editType
    Txt = 2
    Image = 6
    Link = 7
End Enum

''' <summary>Style of a template table (t@s): the direction it grows in.</summary>
Public Enum esTabStyle
    ExpandVertical = 2
    ExpandHorizontal = 3
    ExpandBoth = 4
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

''' <summary>Shared enums of the pages: the kinds of data source of a standard tree.</summary>
Public Class GlobalVar
    Public Enum CeTreeValType
        CeTree_valSet = 1
        CeTree_table = 2
    End Enum
End Class
End Namespace
