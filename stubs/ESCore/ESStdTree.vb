' Stand-in for ESCore's standard trees (ESStdTree: a tree from a query or from a set of values,
' ESStdValSet), the standard filters of a template's fields (ESxlField, ESRuleAgent) and the
' enums they use; from the server stand-in's store (tables stdTrees, stdTreeVals, xlFields).
Imports ESCommon

''' <summary>How a tree's query gives its nodes: one column a level, codes whose length gives the level, or fk, k, v.</summary>
Public Enum CESEnum_TreeStyle
    EN_DoubleTree = 0
    EN_DoubleTree_Sym = 1
    EN_SingleTree = 2
End Enum

Public Enum CESEnum_ColDataType
    kesUndefine = -1
    kesString = 1
End Enum

Public Structure CESType_StdValItem
    Public key As String
    Public val As String
    Public fkey As String
End Structure

''' <summary>The values of a tree (key, text, parent key), 1-based.</summary>
Partial Public Class ESStdValSet
    Friend mItems As New List(Of CESType_StdValItem)

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function item(ByVal i As Integer) As CESType_StdValItem
        Return mItems(i - 1)
    End Function
End Class

''' <summary>Where a tree's nodes come from: dsType 1 its values, 2 its query.</summary>
Partial Public Class ESStdTreeDS
    Friend mRow As DataRow

    Public ReadOnly Property dsType() As Integer
        Get
            Return CInt(mRow("dsType"))
        End Get
    End Property
End Class

Partial Public Class ESStdTree
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mRow As DataRow

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>Finds a tree by id (mode 1) or by name (mode 2).</summary>
    Public Function GetOne(ByVal mode As Integer, ByVal name As Object) As Boolean
        Dim t As DataTable = Store.Query("select * from stdTrees where " & If(mode = 2, "name", "id") & " = @p0", CStr(name))
        If t.Rows.Count = 0 Then
            Return Fail(501, "标准树 " & CStr(name) & " 不存在。")
        End If
        mErrNumber = 0
        mRow = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property Id() As Integer
        Get
            Return CInt(mRow("id"))
        End Get
    End Property

    ''' <summary>The user may also type a value that is not in the tree.</summary>
    Public ReadOnly Property mia() As Boolean
        Get
            Return CInt(mRow("mia")) <> 0
        End Get
    End Property

    Public ReadOnly Property multiSelect() As Boolean
        Get
            Return CInt(mRow("multiSelect")) <> 0
        End Get
    End Property

    Public ReadOnly Property leafOnly() As Boolean
        Get
            Return CInt(mRow("leafOnly")) <> 0
        End Get
    End Property

    Public ReadOnly Property style() As CESEnum_TreeStyle
        Get
            Return CType(CInt(mRow("style")), CESEnum_TreeStyle)
        End Get
    End Property

    ''' <summary>The code length of each level, a comma list (style EN_DoubleTree_Sym).</summary>
    Public ReadOnly Property codeLen() As String
        Get
            Return CStr(mRow("codeLen"))
        End Get
    End Property

    Public ReadOnly Property ds() As ESStdTreeDS
        Get
            Return New ESStdTreeDS With {.mRow = mRow}
        End Get
    End Property

    Public ReadOnly Property valSet() As ESStdValSet
        Get
            Dim s As New ESStdValSet
            For Each r As DataRow In Store.Query("select k, v, fk from stdTreeVals where treeId = @p0 order by seq", Id).Rows
                s.mItems.Add(New CESType_StdValItem With {.key = CStr(r(0)), .val = CStr(r(1)), .fkey = CStr(r(2))})
            Next
            Return s
        End Get
    End Property

    ''' <summary>The rows of the tree's query.</summary>
    Public Function Execute(ByVal rtId As String, ByVal kk As String) As IRecordset
        mErrNumber = 0
        Return New IRecordset(Store.Query(CStr(mRow("spec"))))
    End Function

    ''' <summary>The query of the tree (ESxlField.UpdFilterSpec).</summary>
    Friend ReadOnly Property spec() As String
        Get
            Return CStr(mRow("spec"))
        End Get
    End Property
End Class

Partial Public Class ESxlField
    Inherits ESCommon.ESObject

    Public Sub connect(ByVal state As CESType_ConnState)
    End Sub

    Public ReadOnly Property SheetId() As Integer
        Get
            Return CInt(mRow("sh"))
        End Get
    End Property

    ''' <summary>0 plain, 1 a row, 2 a column of a cross table.</summary>
    Public ReadOnly Property HeadMark() As Integer
        Get
            Return CInt(mRow("hm"))
        End Get
    End Property

    Public ReadOnly Property multiSelList() As Boolean
        Get
            Return CInt(mRow("multiSel")) <> 0
        End Get
    End Property

    ''' <summary>The tree fills only the part of the field's area from the picked cell.</summary>
    Public ReadOnly Property TreeSeparateFill() As Boolean
        Get
            Return CInt(mRow("treeSep")) <> 0
        End Get
    End Property

    ''' <summary>Which list fields fill which template fields: "listField-&gt;field,...".</summary>
    Public Property ListFill() As String
        Get
            Return CStr(mRow("listFill"))
        End Get
        Set(ByVal value As String)
            mRow("listFill") = value
        End Set
    End Property

    ''' <summary>The condition on the list's or tree's rows; {F&lt;field&gt;} stands for a field of the record.</summary>
    Public ReadOnly Property StdFilter() As String
        Get
            Return CStr(mRow("stdFilter"))
        End Get
    End Property

    ''' <summary>The query the condition gives, once UpdFilterSpec has made it.</summary>
    Public ReadOnly Property stdFilterSpec() As String
        Get
            Return CStr(mRow("stdFilterSpec"))
        End Get
    End Property

    ''' <summary>Makes and keeps the query of field id: the list's or tree's query under its condition.</summary>
    Public Function UpdFilterSpec(ByVal id As Integer, ByVal filter As String, ByVal rtId As String, ByVal listOrTree As Object,
                                  Optional ByVal isTree As Boolean = False) As String
        mErrNumber = 0
        Dim src As String = If(isTree, CType(listOrTree, ESStdTree).spec, CType(listOrTree, ESStdList).expSpec)
        Dim spec As String = "select * from (" & src & ") where " & filter
        Store.Exec("update xlFields set stdFilterSpec = @p0 where id = @p1", spec, id)
        Return spec
    End Function
End Class

Partial Public Class ESxlTables
    ''' <summary>The tables' properties as the rule agent takes them: their ids, a comma list.</summary>
    Public ReadOnly Property TabsProp() As String
        Get
            Return String.Join(",", mItems.ConvertAll(Function(t) CStr(t.Id)))
        End Get
    End Property
End Class

''' <summary>Runs a query whose {F&lt;field&gt;} stand for the values of an open record (its local tables).</summary>
Partial Public Class ESRuleAgent
    Inherits ESCommon.ESObject

    Private mKK As String = ""
    Private mConn As dhRichClient3.cConnection

    Public Sub connect(ByVal state As CESType_ConnState, ByVal conn As dhRichClient3.cConnection)
        mConn = conn
    End Sub

    Public Sub initForApply(ByVal rtId As String, ByVal userId As Object, ByVal rcId As String, ByVal kk As String,
                            ByVal wftName As String, ByVal tabsProp As Object)
        mKK = kk
    End Sub

    Public Function ApplySimple(ByVal spec As String) As IRecordset
        mErrNumber = 0
        Try
            Dim args As New List(Of Object)
            Return New IRecordset(Store.Query(BindFields(spec, mKK, mConn, args), args.ToArray()))
        Catch ex As Exception
            mErrNumber = vbObjectError + 601
            mErrDesc = ex.Message
            Return New IRecordset()
        End Try
    End Function

    ''' <summary>Puts a parameter for each {F&lt;field&gt;} of spec, its value the field's first row in record kk.</summary>
    Friend Shared Function BindFields(ByVal spec As String, ByVal kk As String, ByVal conn As dhRichClient3.cConnection, ByVal args As List(Of Object)) As String
        Return Text.RegularExpressions.Regex.Replace(spec, "\{F(\d+)\}",
            Function(m)
                Dim v As Object = ""
                Try
                    Dim tId As Object = Store.Scalar("select tId from xlFields where id = @p0", CInt(m.Groups(1).Value))
                    Dim cmd As Mono.Data.Sqlite.SqliteCommand = conn.NewCommand("select F" & CInt(m.Groups(1).Value) & " from T" & CInt(tId) & " where kk = @p0 order by rowNo limit 1")
                    cmd.Parameters.AddWithValue("@p0", kk)
                    v = If(cmd.ExecuteScalar(), "")
                Catch ex As Exception
                End Try
                args.Add(If(v Is DBNull.Value, "", v))
                Return "@p" & (args.Count - 1)
            End Function)
    End Function
End Class
