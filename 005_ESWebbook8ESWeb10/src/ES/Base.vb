' Models a spreadsheet-style template as in-memory objects: cell ranges (xlRng), fields placed in
' ranges (xlField), tables that hold fields keyed by local name (xlTable), and a keyed set of
' tables (xlTables) that can search every table for a field by numeric id. Inside the conditional
' block, which compiles only when COPIES_OF_009 is defined, Table and Field read the same kind of
' information directly from template XML elements. Field.coordinatesEx turns a field's sheet, row
' and column attributes into "sheet:row:col" text, where the row or column becomes "n" or a span
' depending on field and table category. Name lookups work only with the "T" and "F" prefixed keys
' used when tables and fields are added.
Imports System.Xml
Imports dhRichClient3

#If COPIES_OF_009 Then
Namespace ES
    ''' <summary>
    ''' Wraps one table element of the template XML and only reads its attributes.
    ''' </summary>
    Public Class Table
        Private moTableNode As XmlElement
        ''' <summary>
        ''' Values compared with tableCategory, which lets Field.coordinatesEx decide whether rows
        ''' or columns repeat; they are Shared fields rather than constants, so any code can
        ''' reassign them.
        ''' </summary>
        Public Shared MAIN_TABLE As Short = 1
        Public Shared ROW_DEATIL_TABLE As Short = 2
        Public Shared COL_DEATIL_TABLE As Short = 3
        Public Shared CROSS_TABLE As Short = 4
        Sub New(ByVal tableNode As XmlElement)
            moTableNode = tableNode
        End Sub

        Public ReadOnly Property tableCategory() As Short
            Get
                ' The "s" attribute text is converted implicitly to Short, so the element must
                ' carry a numeric "s" attribute.
                Return moTableNode.GetAttribute("s")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Reads one field ("f") element of the template XML together with its parent table element;
    ''' the Table wrapper is built lazily by parentTable.
    ''' </summary>
    Public Class Field
        Private moTableNode As XmlElement
        Private moFieldNode As XmlElement
        Private moTable As Table
        Private msFieldId As String
        Private mlTId As Integer
        'start of category
        Public Shared PLAIN_FIELD As Short = &H0 '普通字段

        ''' <summary>
        ''' Category values read from the field's "hm" attribute; coordinatesEx handles a
        ''' cross-table row field like a row-detail table field, and a cross-table column field like
        ''' a column-detail one.
        ''' </summary>
        Public Shared CROSS_TABLE_ROW As Short = &H1 '交叉表行条件
        Public Shared CROSS_TABLE_COLUMN As Short = &H2 '交叉表列条件

        Sub New(ByVal templateRoot As XmlElement, ByVal fieldId As String)
            msFieldId = fieldId
            ' The id is spliced into the XPath text, so it must not contain a single quote; if no
            ' field matches, moFieldNode is Nothing and reading its ParentNode throws a
            ' NullReferenceException.
            moFieldNode = templateRoot.SelectSingleNode("ts/t/f[@i='" & fieldId & "']")
            moTableNode = moFieldNode.ParentNode
            ' The table id is the parent's "i" attribute converted implicitly to Integer, so it
            ' must be numeric.
            mlTId = moTableNode.GetAttribute("i")
        End Sub
        ''' <summary>
        ''' Builds the same state as the id-based constructor from an already located field element,
        ''' taking the id from its "i" attribute.
        ''' </summary>
        Sub New(ByVal fieldNode As XmlElement)
            moTableNode = fieldNode.ParentNode
            msFieldId = fieldNode.GetAttribute("i")
            moFieldNode = fieldNode
            mlTId = moTableNode.GetAttribute("i")
        End Sub

        Private Function isNull(ByVal o As String) As Boolean
            Return o Is Nothing Or o.Length = 0
        End Function

        Public ReadOnly Property tabId() As Integer
            Get
                Return mlTId
            End Get
        End Property
        ''' <summary>
        ''' Created on first access and cached in moTable, so repeated calls share one Table
        ''' wrapper.
        ''' </summary>
        Public ReadOnly Property parentTable() As Table
            Get
                If moTable Is Nothing Then
                    moTable = New Table(moTableNode)
                End If
                Return moTable
            End Get
        End Property
        ''' <summary>
        ''' GetAttribute returns an empty string for a missing attribute, so tree and tpara give
        ''' Nothing for both a missing and an empty attribute.
        ''' </summary>
        Public ReadOnly Property tree() As String
            Get
                If isNull(moFieldNode.GetAttribute("tree")) Then
                    Return Nothing
                Else
                    Return moFieldNode.GetAttribute("tree")
                End If
            End Get
        End Property
        Public ReadOnly Property tpara() As String
            Get
                If isNull(moFieldNode.GetAttribute("tpara")) Then
                    Return Nothing
                Else
                    Return moFieldNode.GetAttribute("tpara")
                End If
            End Get
        End Property

        Public ReadOnly Property coordinates() As String
            Get
                ' The parent's "sh" attribute minus one goes first, then the field's r1 and c1;
                ' for example sh=2, r1=5, c1=3 gives "1:5:3".
                Return CStr(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh") - 1) & ":" & moFieldNode.GetAttribute("r1") & ":" & moFieldNode.GetAttribute("c1")
            End Get
        End Property
        ''' <summary>
        ''' tId names the caller's table, and 0 means none. When tId is 0 or equals this field's
        ''' table id, the repeating dimension is written as "n"; when another table is named, the
        ''' fixed span r1-r2 or c1-c2 is written instead.
        ''' </summary>
        Public ReadOnly Property coordinatesEx(Optional ByVal tId As Integer = 0) As String
            Get
                '主表-普通字段
                If (fieldCategory = PLAIN_FIELD And parentTable.tableCategory = es.Table.MAIN_TABLE) Then
                    ' A plain field on a main table occupies a single fixed cell.
                    Return coordinates
                    '行明细表的字段; 交叉表行字段
                ElseIf fieldCategory = CROSS_TABLE_ROW Or parentTable.tableCategory = es.Table.ROW_DEATIL_TABLE Then
                    If Not ((tId <> 0) And (mlTId <> tId)) Then
                        Return CStr(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh") - 1) & ":" & "n" & ":" & moFieldNode.GetAttribute("c1")
                    Else
                        Return CStr(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh") - 1) & ":" & moFieldNode.GetAttribute("r1") & "-" & moFieldNode.GetAttribute("r2") & ":" & moFieldNode.GetAttribute("c1")
                    End If
                ElseIf fieldCategory = CROSS_TABLE_COLUMN Or parentTable.tableCategory = es.Table.COL_DEATIL_TABLE Then
                    ' Mirrors the row case on columns: with sh=1, r1=4, the same table gives
                    ' "0:4:n"; with c1=2, c2=6, another table gives "0:4:2-6".
                    If Not ((tId <> 0) And (mlTId <> tId)) Then
                        Return CStr(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh") - 1) & ":" & moFieldNode.GetAttribute("r1") & ":n"
                    Else
                        Return CStr(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh") - 1) & ":" & moFieldNode.GetAttribute("r1") & ":" & moFieldNode.GetAttribute("c1") & "-" & moFieldNode.GetAttribute("c2")
                    End If
                Else
                    ' Any other combination, such as a plain field in a cross table, falls back to
                    ' the single-cell coordinates.
                    Return coordinates
                End If
            End Get
        End Property
        Public ReadOnly Property fieldId() As String
            Get
                Return msFieldId
            End Get
        End Property
        'The type of field
        Public ReadOnly Property fieldCategory() As Short
            Get
                ' The "hm" attribute is converted implicitly to Short and compared with the
                ' category values above.
                Return moFieldNode.GetAttribute("hm")
            End Get
        End Property
    End Class

End Namespace
#End If

''' <param name="r1"></param>
''' <param name="c1"></param>
''' <param name="r2"></param>
''' <param name="c2"></param>
''' <param name="sheetIdx"></param>
''' <remarks> rng 区域，从0开始编号; sheetIdx 表示单元格所在的sheet的序号，也从0开始; 单元格均用坐标定位，这个变量用于sheet名称的变更 </remarks>
Public Class xlRng
    ''' <summary>
    ''' Top-left corner; r2 and c2 hold the bottom-right corner.
    ''' </summary>
    Public r1 As Integer
    Public c1 As Integer
    Public r2 As Integer
    Public c2 As Integer
    Public sheetIdx As Integer
    ''' <summary>
    ''' r1, c1 and sheetIdx change only for values above zero, so 0 or less keeps the current value;
    ''' r2 and c2 fall back to the resulting r1 and c1 when omitted or negative. Example: on a fresh
    ''' range, setRng(3, 2) gives r1=3, c1=2, r2=3, c2=2, sheetIdx=0.
    ''' </summary>
    Friend Sub setRng(r1_ As Integer, c1_ As Integer, Optional r2_ As Integer = -1, Optional c2_ As Integer = -1, Optional sheetIdx_ As Integer = -1)
        If r1_ > 0 Then r1 = r1_
        If c1_ > 0 Then c1 = c1_
        r2 = IIf(r2_ < 0, r1, r2_)
        c2 = IIf(c2_ < 0, c1, c2_)
        If sheetIdx_ > 0 Then sheetIdx = sheetIdx_
    End Sub
    ''' <summary>
    ''' Copies all five values out through ByRef parameters; callers that need only the top-left
    ''' cell can omit the optional ones.
    ''' </summary>
    Friend Sub getRngInfo(ByRef r1_ As Integer, ByRef c1_ As Integer, Optional ByRef r2_ As Integer = -1, Optional ByRef c2_ As Integer = -1, Optional ByRef sheetIdx_ As Integer = -1)
        r1_ = r1
        c1_ = c1
        r2_ = r2
        c2_ = c2
        sheetIdx_ = sheetIdx
    End Sub
    ''' <summary>
    ''' Address text comes from ESCore.xlFunc: CellCombiner for the top-left cell alone, or
    ''' rngAddress for the r1,c1 to r2,c2 span; sheetIdx is not part of it.
    ''' </summary>
    Friend Function address(Optional ByVal onlyLeftTopCell As Boolean = False) As String
        Dim xF As ESCore.xlFunc = New ESCore.xlFunc
        If onlyLeftTopCell Then
            address = xF.CellCombiner(r1, c1)
        Else
            address = xF.rngAddress(r1, c1, r2, c2)
        End If
    End Function
    ''' <summary>
    ''' Copies through setRng, so r1, c1 and sheetIdx below one stay at the new object's default of
    ''' 0; non-negative r2 and c2 copy as they are.
    ''' </summary>
    Friend Function clone() As xlRng
        clone = New xlRng
        clone.setRng(r1, c1, r2, c2, sheetIdx)
    End Function
End Class

''' <summary>
''' Plain data holder for one field's layout, type, validation, link and standard-value settings;
''' only the two ranges are properties.
''' </summary>
Public Class xlField
    Public fldId As Integer
    Public FldName As String
    Public LocalName As String
    Public BaseType As ESCommon.CESEnum_BaseType
    Public sheetId As Integer
    Public headMark As Integer
    Public stdName As String
    Public hasFormula As Boolean
    Public notNull As Boolean
    Public notNullPrompt As String
    Public l As Integer
    Public isLock As Boolean
    Public isHidden As Boolean

    Public linkType As ESCore.Enum_LinkType
    Public linkRtId As String
    Public linkRtName As String
    Public linkUrl As String
    Public linkPara As String
    Public linkEditMode As Integer
    Public triggerRule As String
    Public linkRtSql As String
    Public linkRtAciU As Integer
    Public stdObject As Object
    Public TreeSeparateFill As Boolean

    Public StdType As ESCore.CESEnum_StdType '标准数值类型,1-用户,2-机构,3-职位
    Public StdFilter As String '标准数值基于用户还是职位(1-用户;2-职位;3-岗位)
    Public StdFilterSpec As String '具体的职位或岗位的内容，多选时用逗号分隔(SQL语句片段)
    Public StdMia As Integer '标准数值起算机构(1-单位内;2-业务处理时的起算部门;3-本人所在部门...)
    Public ListFill As String
    Public NoClear As Boolean
    Public isMerge As Boolean '当前是在单元格区域中以合并单元格的情况登记的，还是在平的情况登记的?
    Public multiSelList As Boolean
    Public Parent As Object
    Public EditStyle As editStyle
    ''' <summary>
    ''' rng0 and rng start as separate empty ranges; the setters store the given object itself, so
    ''' an assigned xlRng stays shared with the caller.
    ''' </summary>
    Private m_rng0 As New xlRng
    Private m_rng As New xlRng

    Public Property rng0() As xlRng
        Get
            Return m_rng0
        End Get
        Set(ByVal value As xlRng)
            m_rng0 = value
        End Set
    End Property
    Public Property rng() As xlRng
        Get
            Return m_rng
        End Get
        Set(ByVal value As xlRng)
            m_rng = value
        End Set
    End Property

End Class

'2012-7-5 增加了处理多个表的情况。
Public Class xlTable
    Private m_lTabId As Integer
    Public TabName As String
    Private m_sLocalName As String '这个值是根据tabId计算的 ,为 "T" & tabId，不能单独赋值
    Public Style As ESCore.CESEnum_TabStyle
    Public rng0 As New xlRng
    Public rng As New xlRng
    Public RecNum0 As Integer
    Public RecNum As Integer
    Public iStep As Integer
    Public SheetId As Integer
    Public IsCross As Boolean
    ''' <summary>
    ''' Fields keyed by each field's LocalName; Collection keys ignore case, and adding a repeated
    ''' key raises an error.
    ''' </summary>
    Private m_cFlds As New Collection
    ''' <summary>
    ''' Backing values for ExtDownward and ExtRightward, stored as 1 or 0.
    ''' </summary>
    Private m_iExtendable, m_iExtendable1 As Integer
    Public fldsList As String
    Public MaxRn As Integer
    ''' <summary>
    ''' Setting tabId also resets LocalName to "T" plus the id, so 7 gives "T7"; a later LocalName
    ''' assignment overrides it until tabId is set again.
    ''' </summary>
    Property tabId() As Integer
        Get
            tabId = m_lTabId
        End Get
        Set(ByVal value As Integer)
            m_lTabId = value
            m_sLocalName = "T" & value
        End Set
    End Property
    Property LocalName() As String
        Get
            LocalName = m_sLocalName
        End Get
        Set(ByVal value As String)
            m_sLocalName = value
        End Set
    End Property
    ReadOnly Property fieldNum() As Integer
        Get
            Return m_cFlds.Count
        End Get
    End Property

    ''' <summary>
    ''' A numeric index reads by 1-based position and anything else reads by key; an unknown key
    ''' returns Nothing, but an out-of-range position raises the Collection's error.
    ''' </summary>
    Public Default ReadOnly Property fld(ByVal index) As xlField
        Get
            If IsNumeric(index) Or m_cFlds.Contains(index) Then
                Return m_cFlds.Item(index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend Sub addFld(ByVal itm As xlField)
        m_cFlds.Add(itm, itm.LocalName)
    End Sub
    Property ExtDownward() As Boolean
        Get
            ' True only when the stored value is exactly 1.
            ExtDownward = m_iExtendable = 1
        End Get
        Set(ByVal value As Boolean)
            m_iExtendable = IIf(value, 1, 0)
        End Set
    End Property
    Property ExtRightward() As Boolean
        Get
            ExtRightward = m_iExtendable1 = 1
        End Get
        Set(ByVal value As Boolean)
            m_iExtendable1 = IIf(value, 1, 0)
        End Set
    End Property

End Class
''' <summary>
''' table 集合
''' </summary>
Public Class xlTables
    ''' <summary>
    ''' Tables keyed by their LocalName, which is "T" plus the id unless it was assigned directly.
    ''' </summary>
    Private m_set As New Collection
    Private m_err As ESCommon.CESType_ErrInfo
    Public Function Count() As Integer
        Count = m_set.Count
    End Function
    Public Sub Remove(ByVal index)
        On Error Resume Next
        m_set.Remove(index)
    End Sub
    Public Function exists(ByVal index) As Boolean
        On Error Resume Next
        If m_set.Item(index) Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Errors are suppressed, so a missing key or position returns Nothing.
    ''' </summary>
    Public Function item(ByVal index) As xlTable
        On Error Resume Next
        Return m_set.Item(index)
    End Function
    ''' <summary>
    ''' The handler only ends the Sub, so a duplicate key (error 457) or any other Add error leaves
    ''' the set unchanged without raising.
    ''' </summary>
    Public Sub Add(ByVal itm As xlTable)
        On Error GoTo label
        m_set.Add(itm, itm.LocalName)
        Exit Sub
label:
        If Err.Number = 457 Then '已有相同的关键字,这种错误不需要报出异常
            On Error Resume Next
        End If
    End Sub

    Public Sub clear()
        On Error GoTo label
        Dim i As Integer
        ' Removes from the last position down, so each index stays valid while the count shrinks;
        ' a failure is stored in m_err instead of being raised.
        For i = m_set.Count To 1 Step -1
            m_set.Remove(i)
        Next
        Exit Sub
label:
        m_err.Number = Err.Number
        m_err.Description = Err.Description
        m_err.Source = Err.Source
    End Sub

    ''' <summary>
    ''' Searches the tables in order for a field keyed "F" plus the id (12 becomes "F12") and
    ''' returns the first hit, or Nothing when no table has it.
    ''' </summary>
    Public Function GetFld(ByVal rtfId As Integer) As xlField
        Dim aTab As xlTable
        Dim i As Integer
        Dim fld As xlField
        For i = 1 To m_set.Count
            aTab = m_set.Item(i)
            fld = aTab.fld("F" & rtfId)
            If Not fld Is Nothing Then
                GetFld = fld
                Exit For
            End If
        Next
    End Function
End Class

Public Class ESObjects
End Class

#If COPIES_OF_009 Then
Public Enum editStyle As Integer
    DisplayNone = -5
    VisibitiHidden = -4
    hiddenV = -3
    cantEdit = -1
    textbox = 0
    dropdown = 1
    tree = 2
    list = 3
End Enum
#End If
