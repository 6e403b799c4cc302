' Stand-in for ESCore's template lists: all templates (ESTmps) and the template classes
' (ESTmpClass), read from the server stand-in's store.
Imports ESCommon

Partial Public Class ESTmp
    ''' <summary>The name of the template's class.</summary>
    Public ReadOnly Property ClassName() As String
        Get
            Return CStr(If(Store.Scalar("select name from tmpClasses where id = @p0", mRow("classId")), ""))
        End Get
    End Property
End Class

''' <summary>All templates, 1-based.</summary>
Partial Public Class ESTmps
    Private mState As CESType_ConnState
    Private mIds As New List(Of String)

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public Function GetAll() As Boolean
        mIds.Clear()
        For Each r As DataRow In Store.Query("select rtId from tmps order by classId, rtId").Rows
            mIds.Add(CStr(r(0)))
        Next
        Return True
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return mIds.Count
        End Get
    End Property

    Public Function item(ByVal index As Integer) As ESTmp
        Dim t As New ESTmp
        t.conn(mState)
        t.GetProp_Local(Nothing, mIds(index - 1))
        Return t
    End Function
End Class

Partial Public Class ESTmpsClass
    Inherits ESTmps
End Class

''' <summary>The template classes, 1-based; FullName is the path of class names from the top, joined by ",".</summary>
Partial Public Class ESTmpClass
    Private mState As CESType_ConnState
    Private mItems As New List(Of ESTmpClassItem)

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>Loads all classes (every caller asks from the top, superId 0).</summary>
    Public Function GetAll(ByVal superId As Integer, ByVal b2 As Boolean) As Boolean
        Dim t As DataTable = Store.Query("select id, name, parentId from tmpClasses order by id")
        mItems.Clear()
        For Each r As DataRow In t.Rows
            Dim path As String = CStr(r("name"))
            Dim p As Integer = CInt(r("parentId"))
            While p <> 0
                Dim pr() As DataRow = t.Select("id = " & p)
                If pr.Length = 0 Then Exit While
                path = CStr(pr(0)("name")) & "," & path
                p = CInt(pr(0)("parentId"))
            End While
            mItems.Add(New ESTmpClassItem(CStr(r("name")), path))
        Next
        Return True
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function item(ByVal index As Integer) As ESTmpClassItem
        Return mItems(index - 1)
    End Function
End Class

Partial Public Class ESTmpClassClass
    Inherits ESTmpClass
End Class

Partial Public Class ESTmpClassItem
    Private ReadOnly mName As String
    Private ReadOnly mFullName As String

    Public Sub New(ByVal name As String, ByVal fullName As String)
        mName = name
        mFullName = fullName
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            Return mFullName
        End Get
    End Property
End Class
