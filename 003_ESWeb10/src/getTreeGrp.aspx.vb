' Writes a TREENODES XML document in which each TREENODE is one distinct value prefix over the
' fields of a grouped recordset. Page_Load reads flag, rtId and url from the query string and sets
' the fields that addGrpMenu reads. Flag 3 selects a query (view) source through GetViewRs, and
' any other flag selects a report table through GetTabRs. setGrpMenu walks the rows and builds the
' nested nodes through NewNode. Each node's NavigateUrl gets the path's encoded field names and
' values appended to the given url.
Imports System.Xml
Imports ESCore
Partial Public Class getTreeGrp
    Inherits ESWeb10.ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared by every node this page creates, because a node must belong to the document that
    ''' created it.
    ''' </summary>
    Private moXml As New XmlDocument
    Private moRoot As XmlElement
    Private miWithflow As Integer = 0
    Private mlTaskId As Long = -1
    Private msRtId As String = ""
    Private mbIsView As Boolean
    Private msUrl As String
    ''' <summary>
    ''' Kept as a field because setGrpMenu needs the query's field definitions to rename columns in
    ''' view mode.
    ''' </summary>
    Private moQry As ESQry

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            Response.Write("<TREENODES/>")
            Response.Flush()
            Response.Close()
            Exit Sub
        End If
        ' Each missing or empty input ends with an empty TREENODES element, so the client always
        ' receives parseable XML.
        If Request.QueryString("flag") Is Nothing Or Request.QueryString("rtId") Is Nothing Then
            Response.Write("<TREENODES/>")
            Exit Sub
        ElseIf Request.QueryString("url") Is Nothing Then
            Response.Write("<TREENODES/>")
            Exit Sub
        End If
        miWithflow = CInt(Request.QueryString("flag"))
        ' Flag 3 only switches on view mode; after that it is treated as flag 0, so no task id is
        ' parsed.
        mbIsView = (miWithflow = 3)
        If miWithflow = 3 Then
            miWithflow = 0
        End If
        If miWithflow = 0 Then
            msRtId = Request.QueryString("rtId")
        Else
            ' With a non-zero flag, rtId has the form "<rtId>_<taskId>". For example "12_5" gives
            ' msRtId "12" and mlTaskId 5, while "12" alone has no second part and yields an empty
            ' tree.
            Dim asTmp As Object = Split(Request.QueryString("rtId"), "_")
            If UBound(asTmp) = 0 Then
                Response.Write("<TREENODES/>")
                Exit Sub
            End If
            msRtId = asTmp(0)
            mlTaskId = CLng(asTmp(1))
        End If
        msUrl = Request.QueryString("url")

        If msRtId <> String.Empty And msUrl <> String.Empty Then
            Call addGrpMenu()
            If Not moRoot Is Nothing Then
                Response.Write(moRoot.OuterXml)
            End If
        Else
            Response.Write("<TREENODES/>")
        End If
    End Sub

    Public Sub addGrpMenu()
        moRoot = moXml.CreateElement("TREENODES")
        Dim ors As ESCommon.IRecordset
        If Not mbIsView Then
            ors = GetTabRs()
        Else
            ors = GetViewRs()
        End If
        If ors Is Nothing Then Exit Sub
        ' An empty source leaves moRoot with no children, so Page_Load still writes an empty
        ' TREENODES element.
        If ors.TotalCount = 0 Then Exit Sub
        Call setGrpMenu(moRoot, ors, msUrl)
    End Sub
    Public Function GetTabRs() As ESCommon.IRecordset
        Dim oTabs As New ESCore.ESxlTables
        Dim oTab As ESCore.ESxlTable
        Dim ors As ESCommon.IRecordset
        Dim tbNotGrptId As String
        '没有获取到表
        If Not ESVbPub.getTabs_(Me, oTabs, thisConn, msRtId, mlTaskId) Then Exit Function
        If oTabs.Count = 0 Then Exit Function
        ' Only the first table returned for the report is grouped.
        oTab = oTabs.item(1)

        ' The grouping columns are read for the current user, the flow flag and the task id, and
        ' any error from the table is raised as an exception.
        ors = oTab.GetGrpTree(thisConn.m_state.userId, miWithflow, mlTaskId, tbNotGrptId, Nothing)
        If oTab.errNumber <> 0 Then
            Err.Raise(oTab.errNumber, , oTab.errDescription)
        End If
        If ors Is Nothing Then Exit Function
        If ors.TotalCount = 0 Then
            Exit Function
        End If
        If Not ors Is Nothing Then GetTabRs = ors
    End Function
    Public Function GetViewRs() As ESCommon.IRecordset
        Dim ors As ESCommon.IRecordset
        moQry = New ESQry
        moQry.conn(thisConn.m_state)
        If Not moQry.GetOne(1, msRtId, thisConn.m_state.userId, True) Then
            Err.Raise(moQry.errNumber, , moQry.errDescription)
        End If

        ' The query named by msRtId is run, and any error reported by it is raised. An empty
        ' result returns Nothing so that the caller skips the tree.
        ors = moQry.GetData(CInt(msRtId), 0, 1, "", "", True, Nothing, "", 0, 0)
        If moQry.errNumber <> 0 Then
            Err.Raise(moQry.errNumber, , moQry.errDescription)
        End If
        If ors Is Nothing Then Exit Function
        If ors.RowCount = 0 Then Exit Function
        If Not ors Is Nothing Then GetViewRs = ors
    End Function
    Public Sub setGrpMenu(ByRef root As XmlElement, ByVal rs As ESCommon.IRecordset, ByVal url As String)
        Dim hSetNode As New Hashtable
        Dim fldName As String
        Dim i As Integer, lFl As Integer
        Dim PNode As XmlElement
        Dim nodeId As String
        Dim nodeIdt As String
        Dim tmp As String
        Dim fldsName As String = ""
        Dim fldsN As String = ""
        lFl = rs.FieldCount
        ' Each row adds at most one node per level. The key is the pipe-joined path of values, so
        ' rows sharing a prefix share nodes. For example, rows (A,X) and (A,Y) give the keys "|A"
        ' and "|A|X", then reuse "|A" and add "|A|Y" under it.
        While Not rs.EOF
            nodeId = ""
            fldsName = ""
            fldsN = ""
            For i = 0 To lFl - 1
                tmp = rs.Fields(i, "")
                ' An empty value ends this row's path, so no deeper levels come from it.
                If tmp.Length = 0 Then Exit For
                nodeIdt = nodeId
                nodeId = nodeId & "|" & tmp

                fldName = rs.FieldName(CType(i, Short))
                If mbIsView Then
                    ' In view mode the column name is replaced by "F" plus the query field's id,
                    ' so the URL carries field ids.
                    fldName = "F" & moQry.fld(CObj(fldName)).FldId.ToString
                End If
                ' Names and values are accumulated with the "_$" separator, so a node's URL lists
                ' every level from the top down to itself. For the key "|A|X" that is fldV=A_$X_$.
                fldsName = fldsName & Server.UrlEncode(fldName) & "_$"
                fldsN = fldsN & Server.UrlEncode(tmp) & "_$"
                ' Only the first row to reach a path creates its node, so that row's URL is the
                ' one kept.
                If Not hSetNode.ContainsKey(nodeId) Then
                    ' A first-level value has no parent key and goes under root; deeper values go
                    ' under the node stored for the previous prefix.
                    If nodeIdt.Length = 0 OrElse Not hSetNode.ContainsKey(nodeIdt) Then PNode = root Else PNode = hSetNode.Item(nodeIdt)
                    hSetNode.Add(nodeId, Me.NewNode(PNode, tmp, url & "&fldId=" & fldsName & "&fldV=" & fldsN))
                End If

            Next
            rs.moveNext()
        End While
    End Sub
    Public Function NewNode(ByRef PNode As XmlElement, ByVal text As String, ByVal url As String) As XmlElement
        Dim oNode As XmlElement
        oNode = moXml.CreateElement("TREENODE")
        PNode.AppendChild(oNode)
        oNode.SetAttribute("Text", text)
        oNode.SetAttribute("NavigateUrl", url)
        Return oNode
    End Function

End Class
