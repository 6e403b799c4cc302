''' <summary>
''' Builds the department tree for the user settings page and points an embedded frame at the user
''' grid for the selected department. On the first request only, Page_Load checks for a session
''' connection, then calls BuildTree and then InitData. BuildTree loads the departments and passes
''' each one to BuildData, which links them by "T"-prefixed keys in a Hashtable of nodeValue
''' entries. It then calls showTree recursively from the children of key "T0" to create the TreeView
''' nodes. InitData reads the tree's selection and sets the frame's source.
''' </summary>
Public Class sysUsersSet
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

#Region "   variable"
#End Region

#Region "   form property"
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If
            '查询数据库war
            If Session("conn") Is Nothing Then
                ' Without a session connection, neither the tree nor the grid frame is built.
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If

            '建立树
            BuildTree()
            '初始化数据
            InitData()
        End If
    End Sub
    Private Sub InitData()
        If tvTreeView.SelectedNodeIndex = "" Then
            Exit Sub
        End If
        Dim nodeDeptId, nodeDeptName As String
        ' A negative index sends empty department values to the grid page.
        If CDbl(tvTreeView.SelectedNodeIndex) < 0 Then
            nodeDeptId = ""
            nodeDeptName = ""
        Else
            ' Node IDs carry the "T" prefix that BuildTree adds, so Mid from position 2 recovers
            ' the raw department id, for example "T12" becomes "12". The selected index is used as
            ' a position in the top-level Nodes collection.
            nodeDeptId = Mid(tvTreeView.Nodes(CInt(tvTreeView.SelectedNodeIndex)).ID, 2)
            nodeDeptName = tvTreeView.Nodes(CInt(tvTreeView.SelectedNodeIndex)).Text
        End If

        frmGrd.Attributes.Add("src", "../sys/sysShowGrd.aspx?t=user&rootDeptId=" & nodeDeptId & "&rootDeptName=" & Server.UrlEncode(nodeDeptName))
    End Sub

    Private Sub BuildTree()
Dim i As Integer
Dim oDepts As ESSa10.ESDepts = New ESSa10.ESDeptsClass
Dim oHash As Hashtable
Dim oHome As ESSa10.ESHome = New ESSa10.ESHomeClass
Dim oDept As ESSa10.ESDept

        oHash = New Hashtable
        Try
            oDepts.conn(thisConn.m_state)
            oHome.conn(thisConn.m_state)
            ' AllowOuter chooses the first argument passed to GetAll; on failure, the component's
            ' own error number and text are reported.
            If oHome.AllowOuter Then
                If Not oDepts.GetAll(CShort(-1), "") Then
                    errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If
            Else
                If Not oDepts.GetAll(CShort(0), "") Then
                    errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If
            End If
            If oDepts.Count = 0 Then
                Exit Sub
            End If

            ' The department collection is 1-based.
            For i = 1 To oDepts.Count
                oDept = oDepts.Item(i)
                Call BuildData(oHash, "T" & oDept.Id, "T" & oDept.superId, oDept.Name)
                oDept = Nothing
            Next
            Dim KeyArray() As String
            Dim Value As String
            Dim oNode As nodeValue
            ' Keys with "T0" as their parent become the top-level tree nodes. If no department has
            ' that parent, the unboxed default has no children and the tree stays empty.
            oNode = CType(oHash.Item("T0"), nodeValue)
            KeyArray = oNode.children
            If KeyArray Is Nothing Then
                Exit Sub
            End If
            For Each Value In KeyArray
                Call showTree(tvTreeView.Nodes, oHash, Value)
            Next

        Catch oExcept As Exception
            ' Any failure is rethrown as a new Exception whose message is the full text of the
            ' original.
            Throw New Exception(oExcept.ToString)
        Finally
            oDepts = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Order-independent: a child seen before its parent creates an empty placeholder for the
    ''' parent, and the parent's own text and parent link are filled in when it arrives later.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
Dim bFind As Boolean = True
Dim bHead As Boolean = True
Dim [oN] As nodeValue
Dim oFN As nodeValue

        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, [oN])
            bFind = False
        End If
        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, [oN])
            bHead = False
        End If

        ' When both keys already existed and the node already has a parent, the record is treated
        ' as a repeat and nothing is appended.
        If bFind AndAlso bHead AndAlso Not CType(oHash.Item(sKey), nodeValue).parent Is Nothing Then
        Else
            oFN = oHash.Item(sKey)
            oFN.parent = sFKey
            oFN.text = sText
            [oN] = oHash.Item(sFKey)

            If [oN].children Is Nothing Then
                ReDim [oN].children(0)
            Else
                ' The children array grows by one slot for each appended key.
                ReDim Preserve [oN].children(UBound([oN].children) + 1)
            End If
            [oN].children(UBound([oN].children)) = sKey

            oHash.Item(sKey) = oFN
            oHash.Item(sFKey) = [oN]
        End If

    End Sub
    
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
Dim oNew As Microsoft.Web.UI.WebControls.TreeNode
Dim sValue As String
Dim [oN] As nodeValue

        If Not oNodes.ContainsKey(oRootKey) Then
            Exit Sub
        End If

        oNew = New Microsoft.Web.UI.WebControls.TreeNode()

        [oN] = oNodes.Item(oRootKey)
        oNew.Expanded = True
        oNew.Text = [oN].text
        oNew.ID = oRootKey
        oNew.ImageUrl = "../images/i03.gif"
        ' ViewState "dept" holds a comma-separated list of names. Wrapping both sides in commas
        ' matches whole entries only, so "Sales,HR" checks "HR" but not "H".
        If Me.ViewState("dept") <> "" Then
            If InStr("," & Me.ViewState("dept") & ",", "," & [oN].text & ",") > 0 Then
                oNew.Checked = True
            End If
        End If
        nodes.Add(oNew)

        ' A node with no child keys is marked "leaf". Otherwise the method recurses into each
        ' child key in the order it was added.
        If [oN].children Is Nothing Then
            oNew.Type = "leaf"
            Exit Sub
        End If
        oNew.Type = "nonLeaf"

        For Each sValue In [oN].children
            Call showTree(oNew.Nodes, oNodes, sValue)
        Next
    End Sub

    ''' <summary>
    ''' Entry type stored in the Hashtable: the parent key, the child keys, and the display text.
    ''' </summary>
    Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure

End Class
