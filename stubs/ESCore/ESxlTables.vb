' Stand-in for ESCore's template tables (ESxlTables, ESxlTable), read from the server stand-in's store.
Imports ESCommon

Public Enum CESEnum_TabStyle
    esTbStyle_SingleRow = 1
    esTbStyle_RowOriented = 2
    esTbStyle_ColOriented = 3
    esTbStyle_CrossSheet = 4
    estRefData = 5
    ' The same styles as the pickers name them (a unit a row, a column, a cross table), and as fill styles.
    kesOneRowUnit = 2
    kesOneColUnit = 3
    kesOneR1CntLvlDown = 4
    CeTab_None = 1
    CeTab_Row = 2
    CeTab_Col = 3
    CeTab_AllRegion = 4
End Enum

Public Structure CESType_FilterXlTable
    Public createdOnly As Boolean
    Public excludeHidden As Boolean
End Structure

Partial Public Class ESxlTable
    Friend mRow As DataRow

    Public ReadOnly Property Id() As Integer
        Get
            Return CInt(mRow("id"))
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property

    Public ReadOnly Property [Alias]() As String
        Get
            Return CStr(mRow("alias"))
        End Get
    End Property

    Public ReadOnly Property style() As CESEnum_TabStyle
        Get
            Return CType(CInt(mRow("style")), CESEnum_TabStyle)
        End Get
    End Property
End Class

''' <summary>The tables of a template, 1-based.</summary>
Partial Public Class ESxlTables
    Inherits ESCommon.ESObject

    Implements IEnumerable
    Private mState As CESType_ConnState
    Private mItems As New List(Of ESxlTable)
    Private mFilter As CESType_FilterXlTable

    Public Sub connect(ByVal state As CESType_ConnState, Optional ByVal conn As dhRichClient3.cConnection = Nothing)
        mState = state
    End Sub

    Public Sub setFilter(ByRef filter As CESType_FilterXlTable)
        mFilter = filter
    End Sub

    Public Function GetAll(ByVal rtId As String, Optional ByVal conn As dhRichClient3.cConnection = Nothing) As Boolean
        mItems.Clear()
        For Each r As DataRow In Store.Query("select * from xlTables where rtId = @p0 order by id", rtId).Rows
            mItems.Add(New ESxlTable With {.mRow = r})
        Next
        Return True
    End Function

    ''' <summary>The tables the user may see of a template (all of them), table tId (when given) first.</summary>
    Public Function setUserAuthData(ByVal rtId As String, ByVal userId As Integer, ByVal tId As Integer, ByVal b4 As Boolean) As Boolean
        If tId > 0 Then mItems = mItems.OrderBy(Function(t) If(t.Id = tId, 0, 1)).ToList()
        Return True
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function item(ByVal index As Integer) As ESxlTable
        Return mItems(index - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mItems.GetEnumerator()
    End Function
End Class
