Imports System.IO

Namespace ESWeb10
''' <summary>
''' 本地数据库：每个会话一个 SQLite 库，存放打开中表单的数据
''' </summary>
Public Module localDB
    Private ReadOnly CaseTables() As String = {
        "create table if not exists case_dd (kk text, rtfId text, sh integer, r integer, c integer, v text)",
        "create table if not exists case_dd_rf (kk text, rtfId text, sh integer, r integer, c integer, v text)",
        "create table if not exists case_dd_v (kk text, rtfId text, sh integer, r integer, c integer, v text)",
        "create table if not exists case_pic (kk text, no text, state integer, name text, type text, path text, rtfId text, sh integer, r integer, c integer, display text, fileName text)",
        "create table if not exists case_link (kk text, no text, state integer, name text, type text, path text, rtfId text, sh integer, r integer, c integer, display text, fileName text)"}

    ''' <summary>建立本会话的本地数据库（path 为空时在内存中），放入 thisConn.conn</summary>
    Public Sub NewDB(ByRef thisConn As connInfo, ByVal path As String)
        Dim conn As New dhRichClient3.cConnection
        If path = "" Then
            conn.CreateNewDB(":memory:")
        Else
            ' SQLite opens the file itself, so the path takes this system's separator
            path = path.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
            Directory.CreateDirectory(path)
            conn.CreateNewDB(System.IO.Path.Combine(path, "local_" & thisConn.m_state.sesId & ".db3"))
        End If
        For Each sql As String In CaseTables
            conn.Execute(sql)
        Next
        thisConn.conn = conn
    End Sub
End Module
End Namespace
