' Stand-in for ESCommon's local-database access (DBPub, IDBAccessor, CESType_dbCol): plain
' select, insert and delete on a local SQLite connection (dhRichClient3.cConnection), each
' column condition or value given as one CESType_dbCol.
Imports Mono.Data.Sqlite

Public Enum CESEnum_DataType
    [Integer] = 2
    [String] = 8
End Enum

''' <summary>One column of a condition or of a row: its name, value and comparison.</summary>
Public Structure CESType_dbCol
    Public name As String
    Public value As Object
    Public dataType As CESEnum_DataType
    Public op As String
End Structure

Partial Public Class DBPub
    Public Function CreateDBA_Local(ByVal conn As dhRichClient3.cConnection) As IDBAccessor
        Return New IDBAccessor(conn)
    End Function

    ''' <summary>Fills one column; op is the comparison of a condition ("=" unless given).</summary>
    Public Sub SetDbCol(ByRef dbCol As CESType_dbCol, ByVal value As Object, ByVal name As String, Optional ByVal dataType As CESEnum_DataType = CESEnum_DataType.String,
            Optional ByVal p5 As Boolean = False, Optional ByVal op As String = "=", Optional ByVal p7 As Boolean = False, Optional ByVal p8 As Boolean = False)
        dbCol.name = name
        dbCol.value = value
        dbCol.dataType = dataType
        dbCol.op = If(String.IsNullOrEmpty(op), "=", op)
    End Sub
End Class

Partial Public Class DBPubClass
    Inherits DBPub
End Class

''' <summary>Table access on one local connection; unset elements of a column array are skipped.</summary>
Partial Public Class IDBAccessor
    Private ReadOnly mConn As dhRichClient3.cConnection

    Public Sub New(ByVal conn As dhRichClient3.cConnection)
        mConn = conn
    End Sub

    Private Shared Function Cols(ByVal dbCol() As CESType_dbCol) As List(Of CESType_dbCol)
        Dim l As New List(Of CESType_dbCol)
        If dbCol IsNot Nothing Then
            For Each c As CESType_dbCol In dbCol
                If Not String.IsNullOrEmpty(c.name) Then l.Add(c)
            Next
        End If
        Return l
    End Function

    Private Function Where(ByVal cmd As SqliteCommand, ByVal l As List(Of CESType_dbCol)) As String
        Dim w As New List(Of String)
        For i As Integer = 0 To l.Count - 1
            w.Add("""" & l(i).name & """ " & If(l(i).op, "=") & " @w" & i)
            cmd.Parameters.AddWithValue("@w" & i, If(l(i).value, DBNull.Value))
        Next
        Return If(w.Count = 0, "", " where " & String.Join(" and ", w))
    End Function

    Public Function SelectTable(ByVal table As String, ByVal fields As String, ByVal dbCol() As CESType_dbCol) As IRecordset
        Using cmd As SqliteCommand = mConn.NewCommand("")
            cmd.CommandText = "select " & fields & " from """ & table & """" & Where(cmd, Cols(dbCol))
            Dim t As New DataTable
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                t.Load(rd)
            End Using
            Return New IRecordset(t)
        End Using
    End Function

    Public Sub InsertTable(ByVal table As String, ByVal dbCol() As CESType_dbCol, Optional ByVal p3 As String = "", Optional ByVal p4 As String = "")
        Dim l As List(Of CESType_dbCol) = Cols(dbCol)
        Using cmd As SqliteCommand = mConn.NewCommand("")
            Dim names As New List(Of String), vals As New List(Of String)
            For i As Integer = 0 To l.Count - 1
                names.Add("""" & l(i).name & """")
                vals.Add("@v" & i)
                cmd.Parameters.AddWithValue("@v" & i, If(l(i).value, DBNull.Value))
            Next
            cmd.CommandText = "insert into """ & table & """ (" & String.Join(",", names) & ") values (" & String.Join(",", vals) & ")"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub DeleteTable(ByVal table As String, ByVal dbCol() As CESType_dbCol, Optional ByVal p3 As String = "", Optional ByVal p4 As String = "")
        Using cmd As SqliteCommand = mConn.NewCommand("")
            cmd.CommandText = "delete from """ & table & """" & Where(cmd, Cols(dbCol))
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class

Partial Public Class _IDBAccessor
    Inherits IDBAccessor

    Public Sub New(ByVal conn As dhRichClient3.cConnection)
        MyBase.New(conn)
    End Sub
End Class
