' Stand-in for ESCommon's DBPub and IDBAccessor on the server stand-in's store: a unit of work. The
' statements given to a DBA made by CreateDBA run together, in one transaction, at CommitTrans; a DBA
' never committed changes nothing.
Imports Mono.Data.Sqlite

Partial Public Class DBPub
    Public Function CreateDBA(ByVal state As CESType_ConnState) As IDBAccessor
        Return New IDBAccessor
    End Function
End Class

Partial Public Class IDBAccessor
    Private ReadOnly mSteps As New List(Of KeyValuePair(Of String, Object()))

    Public Sub New()
    End Sub

    ''' <summary>Queues a statement whose values are @p0, @p1, ...</summary>
    Public Sub Exec(ByVal sql As String, ByVal ParamArray args() As Object)
        mSteps.Add(New KeyValuePair(Of String, Object())(sql, args))
    End Sub

    Public Sub CommitTrans()
        Using cn As SqliteConnection = Store.Open(), tr As SqliteTransaction = cn.BeginTransaction()
            For Each s As KeyValuePair(Of String, Object()) In mSteps
                Using cmd As SqliteCommand = cn.CreateCommand()
                    cmd.Transaction = tr
                    cmd.CommandText = s.Key
                    For i As Integer = 0 To s.Value.Length - 1
                        cmd.Parameters.AddWithValue("@p" & i, If(s.Value(i), DBNull.Value))
                    Next
                    cmd.ExecuteNonQuery()
                End Using
            Next
            tr.Commit()
        End Using
        mSteps.Clear()
    End Sub
End Class
