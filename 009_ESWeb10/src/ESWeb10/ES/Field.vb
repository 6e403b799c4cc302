' Wraps one field element of an XML template: it is found by id among the ts/t/f elements, or
' passed in directly, and its parent element is taken as the owning table. Coordinate strings take
' the form sheet:row:column, where the sheet is the table's "sh" attribute minus one.
' coordinatesEx replaces the row or column with "n" or with a range, depending on the field and
' table categories. The category constants here are matched against the field's "hm" attribute and
' the table's "s" attribute.
Imports System.Xml
Imports ESWeb10.ES
Imports System.Web

Namespace ESWeb10.ES
Public Class Field
    Private moTableNode As XmlElement
    Private moFieldNode As XmlElement
    Private moTable As Table
    Public Shared PLAIN_FIELD As Short = 0
    Public Shared CROSS_TABLE_ROW As Short = 1
    Public Shared CROSS_TABLE_COLUMN As Short = 2
    Private msFieldId As String
    Private mlTId As Integer
    Public Sub New(ByVal templateRoot As XmlElement, ByVal fieldId As String)
        msFieldId = fieldId
        ' The id is concatenated into a single-quoted XPath predicate, and the first matching
        ' field under any table is used; SelectSingleNode returns Nothing when nothing matches.
        moFieldNode = templateRoot.SelectSingleNode("ts/t/f[@i='" & fieldId & "']")
        moTableNode = moFieldNode.ParentNode
        ' The string attribute is implicitly converted to Integer, so an empty or non-numeric "i"
        ' throws here.
        mlTId = moTableNode.GetAttribute("i")
    End Sub
    Public Sub New(ByVal fieldNode As XmlElement)
        moTableNode = fieldNode.ParentNode
        msFieldId = fieldNode.GetAttribute("i")
        moFieldNode = fieldNode
        mlTId = moTableNode.GetAttribute("i")
    End Sub
    Private Function isNull(ByVal o As String) As Boolean
        Return o Is Nothing Or o.Length = 0
    End Function
    Public ReadOnly Property tabId As Integer
        Get
            Return mlTId
        End Get
    End Property
    Public ReadOnly Property parentTable() As Table
        Get
            ' The Table wrapper is created on first access and then cached for later calls.
            If moTable Is Nothing Then
                moTable = New Table(moTableNode)
            End If
            Return moTable
        End Get
    End Property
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
            ' Example: sh="3", r1="5" and c1="2" give "2:5:2"; the sheet becomes zero-based
            ' through CDbl minus 1.
            Return CDbl(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh")) - 1 & ":" & moFieldNode.GetAttribute("r1") & ":" & moFieldNode.GetAttribute("c1")
        End Get
    End Property
    Public ReadOnly Property coordinatesEx(Optional ByVal tId As Integer = 0) As String
        Get
            ' This test comes first, so a plain field in a main table always gets the fixed
            ' coordinates.
            If fieldCategory = PLAIN_FIELD And parentTable.tableCategory = Table.MAIN_TABLE Then
                Return coordinates
            ElseIf fieldCategory = CROSS_TABLE_ROW Or parentTable.tableCategory = Table.ROW_DEATIL_TABLE Then
                ' When read from its own table, or when no table is given, the row becomes "n"
                ' (sh=1, c1=4 gives "0:n:4"). From another table, the row span r1-r2 is used
                ' instead, for example "0:3-7:4".
                If tId = 0 OrElse mlTId = tId Then
                    Return CDbl(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh")) - 1 & ":n:" & moFieldNode.GetAttribute("c1")
                Else
                    Return CDbl(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh")) - 1 & ":" & moFieldNode.GetAttribute("r1") & "-" & moFieldNode.GetAttribute("r2") & ":" & moFieldNode.GetAttribute("c1")
                End If
            ElseIf fieldCategory = CROSS_TABLE_COLUMN Or parentTable.tableCategory = Table.COL_DEATIL_TABLE Then
                ' This mirrors the row case: "0:3:n" from its own table, or a column span such as
                ' "0:3:4-6" from another table.
                If tId = 0 OrElse mlTId = tId Then
                    Return CDbl(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh")) - 1 & ":" & moFieldNode.GetAttribute("r1") & ":n"
                Else
                    Return CDbl(CType(moFieldNode.ParentNode, XmlElement).GetAttribute("sh")) - 1 & ":" & moFieldNode.GetAttribute("r1") & ":" & moFieldNode.GetAttribute("c1") & "-" & moFieldNode.GetAttribute("c2")
                End If
            Else
                Return coordinates
            End If
        End Get
    End Property
    ''' <summary>The coordinates of the field as read from table tId (coordinatesEx).</summary>
    Default Public ReadOnly Property Item(ByVal tId As Integer) As String
        Get
            Return coordinatesEx(tId)
        End Get
    End Property
    Public ReadOnly Property fieldId() As String
        Get
            Return msFieldId
        End Get
    End Property
    Public ReadOnly Property fieldCategory() As Short
        Get
            Dim liCategory As Short
            ' Implicit string-to-Short conversion gives 0, 1 or 2 for comparison with PLAIN_FIELD,
            ' CROSS_TABLE_ROW and CROSS_TABLE_COLUMN.
            liCategory = moFieldNode.GetAttribute("hm")
            Return liCategory
        End Get
    End Property

End Class
End Namespace
