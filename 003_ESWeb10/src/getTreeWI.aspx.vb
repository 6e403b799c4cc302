' Writes a TREENODES XML list of work items returned by ESMenu.GetWiTree for the current user,
' agent and the tid query value. Page_Load reads tid and the type flag t, and addGrpMenu creates
' the root that setGrpMenu fills through NewNode. Only items in state wi_state0 produce nodes.
' With t = "notGrp", each item gets a to-do list link node, and a group child node if the item has
' grouping. With any other t, only the group nodes are added, directly under the root.
Imports System.Xml
Partial Public Class getTreeWi
    Inherits ESWeb10.ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private moXml As New XmlDocument
    Private moRoot As XmlElement
    Private msUrl As String
    Private miTid As Integer
    Private msType As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            Response.Write("<TREENODES/>")
            Response.Flush()
            Response.Close()
            Exit Sub
        End If
        ' The tree is written only on the first request; a postback sends nothing.
        If Not Page.IsPostBack Then
            ' A missing tid reads as Nothing, which VB treats as equal to "", so both give tid 0.
            If Request.QueryString("tid") = "" Then
                miTid = 0
            Else
                miTid = CInt(Request.QueryString("tid"))
            End If
            msType = Request.QueryString("t")

            Call addGrpMenu()
            If Not moRoot Is Nothing Then
                Response.Write(moRoot.OuterXml)
            End If
        End If


    End Sub
    Public Sub addGrpMenu()
        moRoot = moXml.CreateElement("TREENODES")
        Call setGrpMenu(moRoot, msUrl)
    End Sub

    Public Sub setGrpMenu(ByRef root As XmlElement, ByVal url As String)
        Dim hasGrp As Boolean
        Dim menuItemState As ESCore.CESEnum_wiState
        Dim tid As Long
        Dim taskBook As XmlElement
        Dim taskGroup As XmlElement
        Dim menu As New ESCore.ESMenu
        menu.conn(thisConn.m_state)
        ' On failure the error is passed to errWindow.ResponseErr, and the loop below still runs
        ' over whatever the menu holds.
        If Not menu.GetWiTree(thisConn.m_state.userId, ESCore.CESEnum_wiState.all, Nothing, thisConn.m_login.agentId, miTid, Nothing) Then
            errWindow.ResponseErr(Me, menu.errNumber, menu.errDescription)
        End If
        Dim i As Integer
        Dim itmId As String
        Dim itmName As String
        Dim ss As String
        Dim mePath As String
        Dim nU As String
        ' The menu collection is 1-based.
        For i = 1 To menu.Count
            Dim tskGrp As ESCore.CESType_ESMenuItem
            tskGrp = menu.item(i)
            menuItemState = CType(CInt(tskGrp.menu), ESCore.CESEnum_wiState)
            ' The id is cut at the first "-", and the remainder is split on "/" into the item id
            ' and the task id. For example "7/3-x" gives itmId "7" and tid 3.
            ss = Split(tskGrp.Id, "-")(0)
            itmId = (Split(ss, "/"))(0)
            tid = CLng((Split(ss, "/"))(1))
            itmName = tskGrp.Name
            hasGrp = (tskGrp.hasGrp)
            mePath = itmName & " (" & tskGrp.menuPath & ")"
            If menuItemState = ESCore.CESEnum_wiState.wi_state0 Then
                If msType = "notGrp" Then
                    taskBook = root
                    nU = "../main/todolist.aspx?tid1=" & tid & "&repref=" & itmId
                    ' The link carries the task id as tid1 and the item id as repref.
                    taskGroup = NewNode(taskBook, mePath, nU, tid)
                    If hasGrp Then
                        ' A group node's NavigateUrl is "itmId_tid", the same shape getTreeGrp
                        ' splits from rtId when its flag is non-zero.
                        NewNode(taskGroup, IIf(menuItemState = 0, "grpNode1", "grpNode2"), itmId & "_" & tid, tid)
                    End If
                Else
                    If hasGrp Then
                        taskGroup = root
                        NewNode(taskGroup, IIf(menuItemState = 0, "grpNode1", "grpNode2"), itmId & "_" & tid, tid)
                    End If
                End If
            End If
        Next
    End Sub
    Private Function NewNode(ByRef PNode As XmlElement, ByVal text As String, Optional ByVal url As String = "", Optional ByVal tid As String = "") As XmlElement
        Dim oNode As XmlElement
        oNode = moXml.CreateElement("TREENODE")
        PNode.AppendChild(oNode)
        oNode.SetAttribute("Text", text)
        oNode.SetAttribute("id", tid)
        ' An empty or Nothing url is written as an empty NavigateUrl attribute, so every node
        ' carries the attribute.
        If url Is Nothing OrElse url.Length = 0 Then url = ""
        oNode.SetAttribute("NavigateUrl", url)
        Return oNode
    End Function

End Class
