Imports System.IO

Namespace ESWeb10
''' <summary>
''' 本地数据库：每个会话一个 SQLite 库，存放打开中表单的数据
''' </summary>
Public Module localDB
    ''' <summary>
    ''' Each table is created with "if not exists", so reopening an existing session file keeps its
    ''' data. Only these case_ tables are made here; the T&lt;id&gt; tables written by setLocalValue
    ''' must already exist on the connection.
    ''' </summary>
    Private ReadOnly CaseTables() As String = {
        "create table if not exists case_dd (kk text, rtfId text, sh integer, r integer, c integer, v text)",
        "create table if not exists case_dd_rf (kk text, rtfId text, sh integer, r integer, c integer, v text)",
        "create table if not exists case_dd_v (kk text, rtfId text, sh integer, r integer, c integer, v text)",
        "create table if not exists case_pic (kk text, no text, state integer, name text, type text, path text, rtfId text, sh integer, r integer, c integer, display text, fileName text)",
        "create table if not exists case_link (kk text, no text, state integer, name text, type text, path text, rtfId text, sh integer, r integer, c integer, display text, fileName text)"}

    ''' <summary>建立本会话的本地数据库（path 为空时在内存中），放入 thisConn.conn</summary>
    Public Sub NewDB(ByRef thisConn As connInfo, ByVal path As String)
        Dim conn As New dhRichClient3.cConnection
        ' An empty path gives an SQLite in-memory database, whose data lasts only as long as this
        ' connection.
        If path = "" Then
            conn.CreateNewDB(":memory:")
        Else
            ' SQLite opens the file itself, so the path takes this system's separator
            path = path.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
            Directory.CreateDirectory(path)
            ' The file is named after the session id, so each session gets its own file, and the
            ' same id reopens the same file.
            conn.CreateNewDB(System.IO.Path.Combine(path, "local_" & thisConn.m_state.sesId & ".db3"))
        End If
        For Each sql As String In CaseTables
            conn.Execute(sql)
        Next
        thisConn.conn = conn
    End Sub

    Private Function newCmd(ByVal conn As dhRichClient3.cConnection, ByVal sql As String, ByVal ParamArray args() As Object) As Mono.Data.Sqlite.SqliteCommand
        Dim cmd As Mono.Data.Sqlite.SqliteCommand = conn.NewCommand(sql)
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>表单 kk 的下拉选项：字段编号（sn） → 选项列表</summary>
    Public Function getOpsHash(ByVal conn As dhRichClient3.cConnection, ByVal kk As String) As Hashtable
        Dim ret As New Hashtable
        ' Ordering by rowid keeps each field's options in insert order. Rows sharing an rtfId are
        ' gathered into one list, and a NULL v is stored as "".
        Using cmd As Mono.Data.Sqlite.SqliteCommand = newCmd(conn, "select rtfId, v from case_dd where kk = @p0 order by rowid", kk), rd As Mono.Data.Sqlite.SqliteDataReader = cmd.ExecuteReader()
            While rd.Read()
                Dim sn As String = rd.GetString(0)
                If Not ret.ContainsKey(sn) Then ret.Add(sn, New ArrayList)
                CType(ret(sn), ArrayList).Add(If(rd.IsDBNull(1), "", rd.GetString(1)))
            End While
        End Using
        Return ret
    End Function

    ''' <summary>表单 kk 在本地表 T&lt;tId&gt; 第 rowNo 行的字段 fid 设为 v（没有该行时加入）</summary>
    Friend Sub setLocalValue(ByVal conn As dhRichClient3.cConnection, ByVal tId As String, ByVal kk As String, ByVal rowNo As Integer, ByVal fid As String, ByVal v As String)
        ' Table and column names cannot be parameters, so the ids pass through CInt before being
        ' put into the SQL. "05" gives T5, and a non-numeric id throws.
        Dim tn As String = "T" & CInt(tId)
        ' A missing row is first inserted with only kk and rowNo, then one field is updated. The
        ' row's other fields stay NULL until later calls set them.
        If CLng(newCmd(conn, "select count(*) from " & tn & " where kk = @p0 and rowNo = @p1", kk, rowNo).ExecuteScalar()) = 0 Then
            newCmd(conn, "insert into " & tn & " (kk, rowNo) values (@p0, @p1)", kk, rowNo).ExecuteNonQuery()
        End If
        newCmd(conn, "update " & tn & " set F" & CInt(fid) & " = @p0 where kk = @p1 and rowNo = @p2", v, kk, rowNo).ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' 把记录 XML（d/t@i/r@n/f@i,v，或其上层 rc）写入本地表 T&lt;表号&gt;：bAll 时先清除表单 kk 在这些表中的数据
    ''' （整张记录），否则只改写给出的字段。
    ''' </summary>
    Public Sub RcXml2LocalDB(ByVal d As Xml.XmlElement, ByVal rtId As String, ByVal kk As String, ByVal conn As dhRichClient3.cConnection, Optional ByVal bAll As Boolean = False)
        ' The input may be the rc element or its d child. An rc without a d child writes nothing.
        If d.Name = "rc" Then d = d.SelectSingleNode("d")
        If d Is Nothing Then Exit Sub
        For Each t As Xml.XmlElement In d.SelectNodes("t")
            ' With bAll, only the tables named in this XML are cleared for kk; other T tables keep
            ' their rows.
            If bAll Then newCmd(conn, "delete from T" & CInt(t.GetAttribute("i")) & " where kk = @p0", kk).ExecuteNonQuery()
            Dim no As Integer = 0
            For Each r As Xml.XmlElement In t.SelectNodes("r")
                no += 1
                ' An n attribute wins; otherwise the row takes its position among all r elements.
                ' For r, r n="5", r, the rows are 1, 5 and 3.
                Dim rowNo As Integer = If(r.GetAttribute("n") = "", no, CInt(r.GetAttribute("n")))
                For Each f As Xml.XmlElement In r.SelectNodes("f")
                    ' Each f sets one column through setLocalValue, which creates the row when it
                    ' is missing.
                    setLocalValue(conn, t.GetAttribute("i"), kk, rowNo, f.GetAttribute("i"), f.GetAttribute("v"))
                Next
            Next
        Next
    End Sub

    ''' <summary>本地表 table（case_link、case_pic）中表单 kk 的文件，每条一个 tag 元素（各列为属性），加在 parent 下</summary>
    Friend Sub appendCaseFiles(ByVal parent As Xml.XmlElement, ByVal conn As dhRichClient3.cConnection, ByVal table As String, ByVal tag As String, ByVal kk As String)
        ' The table name is concatenated into the SQL; the callers in this document pass only
        ' case_link or case_pic.
        Using cmd As Mono.Data.Sqlite.SqliteCommand = newCmd(conn, "select * from " & table & " where kk = @p0", kk), rd As Mono.Data.Sqlite.SqliteDataReader = cmd.ExecuteReader()
            While rd.Read()
                Dim e As Xml.XmlElement = parent.OwnerDocument.CreateElement(tag)
                For i As Integer = 0 To rd.FieldCount - 1
                    ' Attribute names are the column names, values are converted to text, and NULL
                    ' columns are left out.
                    If Not rd.IsDBNull(i) Then e.SetAttribute(rd.GetName(i), CStr(rd.GetValue(i)))
                Next
                parent.AppendChild(e)
            End While
        End Using
    End Sub
End Module
End Namespace
