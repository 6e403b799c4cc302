' Stand-in for dhRichClient3.cConnection (a SQLite connection of the dhRichClient3 library),
' handing on to Mono.Data.Sqlite. Only the members that the project calls.
Imports Mono.Data.Sqlite

Partial Public Class cConnection
    Private mCn As SqliteConnection
    Private mTrans As New Stack(Of SqliteTransaction)

    ''' <summary>Creates the database file (if needed) and opens it.</summary>
    Public Function CreateNewDB(ByVal fileName As String) As Boolean
        Return OpenDB(fileName)
    End Function

    Public Function OpenDB(ByVal fileName As String) As Boolean
        mCn = New SqliteConnection("Data Source=" & fileName & ";Version=3;")
        mCn.Open()
        Return True
    End Function

    Public ReadOnly Property Connection() As SqliteConnection
        Get
            Return mCn
        End Get
    End Property

    Public Sub Execute(ByVal sSql As String)
        Using cmd As SqliteCommand = NewCommand(sSql)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function OpenRecordset(ByVal sSql As String) As cRecordset
        Using cmd As SqliteCommand = NewCommand(sSql)
            Dim t As New DataTable
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                t.Load(rd)
            End Using
            Return New cRecordset(t)
        End Using
    End Function

    Public Function NewCommand(ByVal sSql As String) As SqliteCommand
        Dim cmd As SqliteCommand = mCn.CreateCommand()
        cmd.CommandText = sSql
        If mTrans.Count > 0 Then cmd.Transaction = mTrans.Peek()
        Return cmd
    End Function

    Public Sub BeginTrans(Optional ByVal p1 As Object = Nothing)
        If mTrans.Count = 0 Then mTrans.Push(mCn.BeginTransaction()) Else mTrans.Push(mTrans.Peek())
    End Sub

    Public Sub CommitTrans(Optional ByVal p1 As Object = Nothing)
        Dim t As SqliteTransaction = mTrans.Pop()
        If mTrans.Count = 0 Then t.Commit()
    End Sub

    Public Sub RollbackTrans()
        Dim t As SqliteTransaction = mTrans.Pop()
        If mTrans.Count = 0 Then t.Rollback()
    End Sub

    Public ReadOnly Property TransactionStackCounter() As Integer
        Get
            Return mTrans.Count
        End Get
    End Property

    ''' <summary>Closes the connection.</summary>
    Public Sub Cancel()
        While mTrans.Count > 0
            RollbackTrans()
        End While
        If mCn IsNot Nothing Then mCn.Close()
    End Sub
End Class

Partial Public Class cRecordset
    Private mT As DataTable

    Public Sub New(ByVal t As DataTable)
        mT = t
    End Sub

    Public ReadOnly Property RecordCount() As Integer
        Get
            Return mT.Rows.Count
        End Get
    End Property

    ''' <summary>The rows as a 2-D array (field, row).</summary>
    Public Function GetRows() As Object
        Dim a(mT.Columns.Count - 1, mT.Rows.Count - 1) As Object
        For r As Integer = 0 To mT.Rows.Count - 1
            For c As Integer = 0 To mT.Columns.Count - 1
                a(c, r) = mT.Rows(r)(c)
            Next
        Next
        Return a
    End Function
End Class
