' Builds the left navigation tree on the first, non-postback load, and registers a client script
' that posts back when the tree selection changes. The tree is first assembled as a detached XML
' "menus" element in m_oXml, in this order: workflow to-do, done and doing items; spreadsheet
' entries; templates grouped by comma-separated folder paths; role-filtered outer links. showTree
' then turns it into TreeView nodes. NewNode is the only place menu elements are created, and
' addMenu finds or creates the folder chain for a path. Call order matters: oMenuRoot must exist
' before any loader runs, and isNewForm must run before showTree_tmp because it sets sNewRtId.
' scriptNewForm then writes out the flags that showTree_tmp found.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Xml
Imports ESCom
Imports Microsoft.Web.UI.WebControls

''' <summary>
'''main_left_begin 的摘要说明。
''' </summary>
Partial Public Class main_left_begin
    Inherits ESBasePage

#Region "Web 窗体设计器生成的代码 "

    ''' <summary>
    ''' Hides the base member with a typed cast of the current request's profile.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(HttpContext.Current.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Hides the base member with a typed cast of the current application instance.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(HttpContext.Current.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    Private Uid As String
    ''' <summary>
    ''' Owner document for every menu element; the elements are never attached to it as a document
    ''' root, only created from it.
    ''' </summary>
    Private m_oXml As XmlDocument = New XmlDocument()
    ''' <summary>
    ''' oMenuRoot holds the whole menu. The three workflow roots exist only when workflow is
    ''' enabled, and ShowTree_Wi fills only the to-do and done roots.
    ''' </summary>
    Private oMenuRoot, oTodoRoot, oDoneRoot, oDoingRoot As XmlElement
    ''' <summary>
    ''' Default template id read by isNewForm; showTree_tmp compares each template id against it.
    ''' </summary>
    Dim sNewRtId As String
    ''' <summary>
    ''' bIsNewForm is true only when the referrer contains frameset.aspx and the user's default
    ''' window option is 4. bExistNewForm becomes true when a listed template matches sNewRtId.
    ''' </summary>
    Dim bIsNewForm, bExistNewForm As Boolean
    ''' <summary>
    ''' Item type of the matched template, written to the client by scriptNewForm.
    ''' </summary>
    Dim sNewFormFlag As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' A session value of 1 ends the response at once with an empty page.
        If Session("BeyondLicense") = 1 Then                                      '授权
            Response.End()
        End If


        ' Without a connection in session, nothing is built and the page renders an empty tree.
        If Session("conn") Is Nothing Then
            '如果会话失效
            Exit Sub
        End If

        If Not IsPostBack Then
            Uid = thisConn.m_state.UserId
            Page.DataBind()
            Session("target") = "main"
            '初始化
            InitTree()

            ' Detached container element; addMenu and showTree search and walk it without it ever
            ' being added to m_oXml.
            oMenuRoot = m_oXml.CreateElement("menus")

            ' The workflow roots are created first so they head the tree, whatever is appended to
            ' them later.
            If thisConn.HasWorkFlow Then
                'S00009=待办工作,S00002=已办工作,S00185=在办流程
                oTodoRoot = NewNode(oMenuRoot, mRm.GetString("S00009"), "../main/todolist.aspx", imgType.none)
                oDoneRoot = NewNode(oMenuRoot, mRm.GetString("S00002"), "../Appfunc/havedone.aspx", imgType.none)
                '到最后显示
                oDoingRoot = NewNode(oMenuRoot, mRm.GetString("S00185"), "../Appfunc/doing.aspx", imgType.none)

                ' A loader that returns False has already shown the error, so Page_Load stops and
                ' the tree and client script are not produced.
                If Not ShowTree_Wi() Then Exit Sub
            End If

            ' These spreadsheet download/upload entries are offered only when the user is not
            ' working as a replacer.
            If Not thisConn.workByReplacer Then
                Dim node As XmlElement = NewNode(oMenuRoot, mRm.GetString("S00001"), img:=imgType.none)
                NewNode(node, mRm.GetString("S00278"), "../Appfunc/downloadXl.aspx", imgType.report)
                NewNode(node, mRm.GetString("S00184"), "../Appfunc/saveByXl.aspx", imgType.report)
            End If

            ' Checked only when the page was opened from the frameset, so the new-form default
            ' applies to that entry path alone.
            If Request.UrlReferrer IsNot Nothing AndAlso Request.UrlReferrer.ToString().IndexOf("frameset.aspx") > 0 Then
                bIsNewForm = isNewForm()
            End If

            ' Must follow isNewForm, because it matches templates against sNewRtId and sets
            ' bExistNewForm and sNewFormFlag.
            If Not showTree_tmp() Then Exit Sub

            scriptNewForm(bExistNewForm)

            If Not thisConn.workByReplacer Then
                If Not ShowTree_OuterLink() Then Exit Sub
            End If

            ' Conversion to tree nodes happens once, after every loader has added its elements.
            showTree(tvTreeView.Nodes, oMenuRoot)

            Dim vid, psevScript, sID, sPostBackRef As String

            sID = "tvTreeView"

            ' The postback call is embedded inside a single-quoted setTimeout string, hence the
            ' quote escaping below.
            sPostBackRef = Page.ClientScript.GetPostBackEventReference(tvTreeView, String.Empty)

            vid = "InitTree"

            ' The generated initTree sets a selection-change handler on the client tree. The
            ' handler queues the old and new indexes as an event and then posts back through a
            ' zero-delay timeout.
            psevScript = "<script language=""JavaScript""> " & vbCrLf & _
                            "<!-- " & vbCrLf & _
                            " function initTree() { " & vbCrLf & _
                            " " & sID & ".onSelectedIndexChange = function() { " & vbCrLf & _
                            "if (event.oldTreeNodeIndex != event.newTreeNodeIndex) " & vbCrLf & _
                            "this.queueEvent('onselectedindexchange', event.oldTreeNodeIndex + ',' + event.newTreeNodeIndex); " & vbCrLf & _
                            "window.setTimeout('" & sPostBackRef.Replace("'", "\'") & "', 0, 'JavaScript'); " & vbCrLf & _
                            " } " & vbCrLf & _
                        " } " & vbCrLf & _
                        "// --> " & vbCrLf & _
                        "</script>"

            ' Registering under the key InitTree keeps the block from being emitted twice for this
            ' page type.
            Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), vid, psevScript)
        End If

    End Sub

    Private Sub InitTree()
        With tvTreeView
            ' Styles, images and target are reset on every call, and existing nodes are cleared.
            .Style.Add("BACKGROUND-IMAGE", "url(../images/left_bg.gif)")
            .Style.Add("BACKGROUND-REPEAT", "repeat-y")
            .SystemImagesPath = "../Tree/treeimages"
            .Target = "main"
            .ImageUrl = "../images/i03.gif"
            .ExpandedImageUrl = "../images/i03.gif"
            ' View state is off, so nodes are not kept across postbacks by the control itself.
            .EnableViewState = False
            .BorderColor = Color.Blue
            .Nodes.Clear()
        End With
    End Sub

    'Remove SpaceChar and Speicial Characters
    Private Function ClearSpaceChar(ByVal sChar As String)
        ' Removes every whitespace character anywhere in the string, not just at the ends: "a
        ' b\tc" becomes "abc". Empty input leaves sStr as Nothing, which the caller turns into ""
        ' by appending "".
        Dim i As Integer
        Dim sStr As Object
        Dim sOneChar As String
        For i = 1 To Len(sChar)
            sOneChar = Mid(sChar, i, 1)
            If (sOneChar.Trim <> "") Then
                sStr = sStr & sOneChar
            End If
        Next
        ClearSpaceChar = sStr
    End Function


    Private Function GetParas(ByVal sPath As String, ByVal sPara As String) As String
        Dim busPara, busPara2(), busParaA() As String
        Dim i As Integer
        Dim sTemp As String
        If sPara = "" Then
            busPara = ""
        Else
            busParaA = Split(sPara, "||")

            For i = 0 To busParaA.Length - 1
                busPara2 = Split(busParaA(i), "|")

                ' A value equal to resource string S00630, or a numeric value equal to 1, is
                ' replaced by the current login name.
                If busPara2(1) = mRm.GetString("S00630") Then
                    '如果值是用户名，则用用户代码替换
                    busPara2(1) = thisConn.UserLoginName
                ElseIf IsNumeric(busPara2(1)) AndAlso CDbl(CStr(busPara2(1))) = 1 Then '1表示用户名
                    busPara2(1) = thisConn.UserLoginName
                End If

                sTemp = busPara2(0) & "=" & busPara2(1)
                ' The first pair has no separator; later pairs are joined with "&".
                busPara = CStr(IIf(busPara = "", sTemp, busPara & "&" & sTemp))
            Next
            ' If sPath ends with "?", the pairs are appended bare. If "?" appears elsewhere, they
            ' start with "&". Otherwise they start with "?". An empty result stays empty.
            If InStr(1, sPath, "?", vbBinaryCompare) > 0 Then
                If sPath.IndexOf("?") = Len(sPath) - 1 Then
                    busPara = CStr(IIf(busPara = "", "", busPara))
                Else
                    busPara = CStr(IIf(busPara = "", "", "&" & busPara))
                End If
            Else
                busPara = CStr(IIf(busPara = "", "", "?" & busPara))
            End If

        End If
        GetParas = busPara

    End Function

    ''' <summary>
    '''add menu owner cls = msNull 
    ''' </summary>
    ''' <param name="sFullDirectory">menu directory</param>
    ''' <param name="menuName">menu name or rtName if rtId&lt;&gt; ""</param>
    ''' <param name="img">image</param>
    ''' <param name="url">url</param>
    ''' <param name="rtId">rtId</param>
    Public Sub addMenu(ByVal sFullDirectory As String, ByVal menuName As String, ByVal img As imgType, ByVal url As String, Optional ByVal rtId As String = "", Optional ByVal isView As Boolean = False)
        Dim oMenu As XmlElement, n As XmlElement
        Dim dirs() As String, newArr() As String, value As String
        Dim l, i As Integer

        ' Templates without a folder are placed under the default folder name from resource
        ' S00003.
        If sFullDirectory = "" Then
            sFullDirectory = mRm.GetString("S00003")   '如有未定义目录名的模板
        End If

        '处理路径
        oMenu = CType(oMenuRoot.SelectSingleNode("descendant::menu[@path=" & publicCls.XPathLiteral(sFullDirectory) & "]"), XmlElement)
        ' The lookup searches every depth for the full path, quoted with XPathLiteral, so an
        ' existing folder is reused wherever it sits.
        If (oMenu Is Nothing) Then
            '表示节点不存在,先创建节点

            If sFullDirectory.IndexOf(",") < 0 Then
                '表示单级目录
                n = NewNode(oMenuRoot, sFullDirectory, path:=sFullDirectory)
                oMenu = n
            Else
                '表示多级目录
                dirs = sFullDirectory.Split(","c)
                ' For "A,B,C" the loop builds the prefixes "A", "A,B" and "A,B,C". Each is
                ' searched only among the current level's direct children and created there if
                ' missing.
                l = UBound(dirs)
                For i = 0 To l
                    value = CStr(dirs(i))
                    If i = 0 Then
                        oMenu = oMenuRoot
                    End If
                    ReDim newArr(i)
                    Array.Copy(dirs, 0, newArr, 0, i + 1)
                    sFullDirectory = Join(newArr, ",")
                    'get node
                    n = CType(oMenu.SelectSingleNode("menu[@path=" & publicCls.XPathLiteral(sFullDirectory) & "]"), XmlElement)
                    If (n Is Nothing) Then
                        n = NewNode(oMenu, value, path:=sFullDirectory)
                    End If
                    oMenu = n
                Next
            End If
        End If

        'add menu
        n = NewNode(oMenu, menuName, url, img)
        ' With rtId set, a child is added with text grpNode, or grpNode3 for views, and url rtId.
        ' showTree then renders that child as its own tree node.
        If rtId <> "" Then
            '加一级查询功能
            NewNode(n, IIf(Not isView, "grpNode", "grpNode3"), rtId)
        End If
    End Sub


    ''' <summary>
    ''' Recursively adds one TreeNode per menu element, copying text, id and url, choosing a target,
    ''' and mapping the img value to an icon.
    ''' </summary>
    Public Sub showTree(ByVal nodes As TreeNodeCollection, ByVal oMenuRoot As XmlElement)
        Dim oNode As TreeNode, menuRoot As XmlElement, sTmp As String
        Dim img As imgType
        Dim id As Integer = -1, value As String
        Dim sUrl As String
        Dim aUrl() As String, sWinMode As String

        If oMenuRoot.ChildNodes.Count = 0 Then
            Exit Sub
        End If

        img = imgType.folder : value = ""

        For Each menuRoot In oMenuRoot.ChildNodes
            oNode = New TreeNode
            oNode.Text = menuRoot.GetAttribute("text")
            ' NewNode always sets id, so folders and template entries carry "0" and workflow items
            ' carry their tId.
            oNode.ID = menuRoot.GetAttribute("id")


            If menuRoot.Attributes.GetNamedItem("url") IsNot Nothing Then
                sUrl = menuRoot.GetAttribute("url")
            Else
                sUrl = ""
            End If

            If sUrl <> "" Then
                '获取参数
                If sUrl.IndexOf(",") >= 0 Then
                    aUrl = sUrl.Split(New Char() {","c}, 3)

                    If aUrl(0) = "EsOuterLink" AndAlso aUrl.Length >= 3 Then
                        sWinMode = aUrl(1)

                        If sWinMode = "1" Then
                            oNode.Target = "_blank"
                            sUrl = aUrl(2)
                        End If
                    End If
                End If
                oNode.NavigateUrl = sUrl
            End If

            If menuRoot.Attributes.GetNamedItem("img") IsNot Nothing Then
                ' NewNode always writes img as an integer, so this converts the stored text back
                ' to the enum.
                img = CType((CInt(menuRoot.GetAttribute("img"))), imgType)
            Else
                img = imgType.none
            End If

            Select Case img
                Case imgType.none
                    sTmp = ""
                Case imgType.folder
                    sTmp = "../images/i03.gif"
                Case imgType.report
                    sTmp = "../images/template.ico"
                Case imgType.rptQueryonly
                    sTmp = "../images/query_template.ico"
                Case imgType.rptReadonly
                    sTmp = "../images/readonly_template.ico"
                Case imgType.view
                    sTmp = "../images/workbench_query.ico"
                Case imgType.wiHavedone
                    sTmp = "../images/done.ico"
                Case imgType.wiTodo
                    sTmp = "../images/to-do.ico"
            End Select

            ' For imgType.none no per-node image is set, so the tree's default folder image shows.
            ' Folders created by addMenu use this default.
            If sTmp <> "" Then
                oNode.ImageUrl = sTmp
                oNode.ExpandedImageUrl = sTmp
            End If
            nodes.Add(oNode)

            ' Children are added under the node just created, which keeps the XML nesting.
            If menuRoot.ChildNodes.Count > 0 Then
                showTree(oNode.Nodes, menuRoot)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends a new "menu" element to PNode and sets text, path, url, img (as an integer) and id.
    ''' Folders use the path attribute; empty url and path are stored as "".
    ''' </summary>
    Private Function NewNode(ByRef PNode As XmlElement, ByVal text As String, Optional ByVal url As String = "", Optional ByVal img As imgType = imgType.none, Optional ByVal path As String = "", Optional ByVal tId As Long = 0) As XmlElement
        Dim oBar As XmlElement

        oBar = m_oXml.CreateElement("menu")
        PNode.AppendChild(oBar)
        oBar.SetAttribute("text", text)
        oBar.SetAttribute("path", path)
        If url Is Nothing OrElse url.Length = 0 Then
            url = ""
        End If
        oBar.SetAttribute("url", url)
        oBar.SetAttribute("img", CInt(img))
        oBar.SetAttribute("id", tId)

        Return oBar
    End Function

    '流程类菜单
    Private Function ShowTree_Wi() As Boolean
        Dim filter As String
        ' The filter value "all" means no filter and is passed on as an empty string.
        filter = publicCls.getComFilter(thisConn, Me)
        If filter = "all" Then filter = ""

        Dim menuList As ESCore.ESMenu = New ESCore.ESMenu
        menuList.conn(thisConn.m_state)
        If Not menuList.GetWiTree(thisConn.m_state.userId, ESCore.CESEnum_wiState.All, Nothing, thisConn.m_login.agentId, 0, filter) Then
            errWindow.errDebug(Me, CStr(menuList.errNumber), menuList.errDescription, True)
            Return False
        End If

        ' Errors are checked both through the return value and through errNumber, since either can
        ' signal failure.
        If menuList.errNumber <> 0 Then
            errWindow.errDebug(Me, CStr(menuList.errNumber), menuList.errDescription, True)
            Return False
        End If

        Dim i As Integer
        Dim item As ESCore.CESType_ESMenuItem
        Dim wiState As ESCore.CESEnum_wiState
        Dim id, tid1, itemName As String
        Dim tId As Integer
        Dim hasGroup As Boolean
        Dim oMenuRoot As XmlElement
        Dim itemText, pageUrl As String
        Dim gType As imgType
        For i = 1 To menuList.Count
            item = menuList.Item(i)
            wiState = CType(item.menu, ESCore.CESEnum_wiState)
            ' TODOL/1_101,1-1-101
            id = Split(item.Id, "-")(0)
            ' The part of item.Id before the first "-" is split at "/" into the reference prefix
            ' tid1 and an integer tId. The part after "/" must convert to an integer.
            tid1 = Split(id, "/")(0) : tId = CInt(Split(id, "/")(1))
            itemName = item.Name : hasGroup = (item.hasGrp <> 0)
            itemText = itemName & " (" & item.menuPath & ")"
            ' State 0 goes to the to-do root with to-do links; every other state goes to the done
            ' root.
            If wiState = 0 Then
                oMenuRoot = oTodoRoot
                pageUrl = "../main/todolist.aspx?tid1=" & tId & "&repref=" & tid1
                gType = imgType.wiTodo
            Else
                oMenuRoot = oDoneRoot
                pageUrl = "../Appfunc/havedone.aspx?tid=" & tId & "&repref=" & tid1
                gType = imgType.wiHavedone
            End If
            ' The node id is tId. Grouped items also get a grpNode1 child (to-do) or grpNode2
            ' child (done), with url "tid1_tId".
            Dim oMenu As XmlElement = NewNode(oMenuRoot, itemText, pageUrl, gType, , tId)
            '加一级查询功能
            If hasGroup Then NewNode(oMenu, IIf(wiState = 0, "grpNode1", "grpNode2"), tid1 & "_" & tId, , , tId)
        Next
        Return True
    End Function

    ''' <summary>
    '''add menu 
    ''' </summary>
    Private Function showTree_tmp() As Boolean
        Dim menuList As ESCore.ESMenu = New ESCore.ESMenu
        menuList.conn(thisConn.m_state)
        ' Loads every template visible to the user, taking the replacer id into account.
        If Not menuList.GetAll(thisConn.m_state.userId, CType(thisConn.replacerId, Integer), False, Nothing) Then
            errWindow.errDebug(Me, CStr(menuList.errNumber), menuList.errDescription, True)
            Return False
        Else
            Dim img As imgType
            Dim url, grpPath, itmType, itemName, id, rtId As String
            Dim hasGroup As Boolean = False
            Dim i As Integer, c As Integer
            c = menuList.Count
            rtId = ""
            For i = 1 To c
                ' Reset for each item so that only items with a group get a query child in
                ' addMenu.
                rtId = ""
                With menuList.Item(i)
                    grpPath = .menuPath : itmType = .itmType : itemName = .Name : id = .Id
                    hasGroup = (.hasGrp <> 0)
                    If hasGroup Then rtId = id
                    ' V opens the view page with the URL-encoded name, Q the query frame,
                    ' TRW/TW/TRWC the editable form, and TR the read-only form.
                    Select Case itmType
                        Case "V"
                            img = imgType.rptQueryonly
                            url = "../Appfunc/view.aspx?repref=" & id & "&name=" & Server.UrlEncode(itemName)
                        Case "Q"
                            img = imgType.rptQueryonly
                            url = "../Appfunc/main.aspx?repref=" & id & "&aepUrl=rcFrame.aspx" & "&flag=" & itmType & "&isReadOnly=0"
                        Case "TRW", "TW", "TRWC"
                            img = imgType.report
                            url = "../Appfunc/rcFrame.aspx?repref=" & id & "&flag=" & itmType
                        Case "TR"
                            img = imgType.rptReadonly
                            url = "../Appfunc/rcFrame.aspx?repref=" & id & "&flag=" & itmType
                    End Select
                    ' isView is true only for type V, which makes addMenu label the group child
                    ' grpNode3.
                    addMenu(grpPath, itemName, img, url, rtId, itmType = "V")

                    ' Records the matching template's type for scriptNewForm; only checked when
                    ' the new-form option applies.
                    If bIsNewForm AndAlso id = sNewRtId Then
                        bExistNewForm = True
                        sNewFormFlag = itmType
                    End If
                End With
            Next
            menuList = Nothing
            Return True
        End If
    End Function

    Private Function ShowTree_OuterLink() As Boolean
        Dim sUrl As String, sRteName As String
        Dim outerLinks As New ESWCom10.ESOuterLinks
        Dim userRoles As New ESSa10.ESUserRoles
        Dim i, j As Integer
        Dim ifContinue As Boolean
        Dim roleIds As String = ""
        Dim HTTP_STRING As String = "http://"
        Try
            outerLinks.conn(thisConn.m_state)
            If Not outerLinks.GetAll Then
                errWindow.errDebug(Me, CStr(outerLinks.errNumber), outerLinks.errDescription, True)
                outerLinks = Nothing
                Return False
            End If
            ' With no links, roles are not loaded and the method succeeds.
            If outerLinks.Count = 0 Then
                Return True
            End If
            userRoles.Connect(thisConn.m_state)
            If Not userRoles.getUserRoles(ESSa10.CESEnum_RoleType.IdsaRole, CType(thisConn.m_state.userId, Integer), ESSa10.CESEnum_SysType.Workflow, Nothing) Then
                errWindow.errDebug(Me, CStr(userRoles.errNumber), userRoles.errDescription, True)
                userRoles = Nothing
                Return False
            End If

            ' Builds a list like ",1,12," so the Contains check matches whole ids: ",2," does not
            ' match ",12,".
            For i = 1 To userRoles.Count
                roleIds = roleIds & IIf(roleIds = "", "," & userRoles.Item(i).roleId & ",", userRoles.Item(i).roleId & ",")
            Next

            For i = 1 To outerLinks.Count
                With outerLinks.Item(i)
                    If .ifShow Then
                        ifContinue = False
                        ' A link is added only when it is marked visible and at least one of its
                        ' ACL roles is among the user's roles. A link with an empty ACL is never
                        ' added.
                        For j = 1 To outerLinks.Item(i).Acl.Count
                            If roleIds.Contains("," & outerLinks.Item(i).Acl.Item(j).roleId & ",") Then
                                ifContinue = True : Exit For
                            End If
                        Next
                        If ifContinue Then
                            sUrl = ClearSpaceChar(.url) & ""
                            If InStr(sUrl.ToLower, HTTP_STRING) = 0 AndAlso InStr(sUrl.ToLower, "https://") = 0 Then
                                sUrl = HTTP_STRING & sUrl
                            End If
                            sRteName = sUrl & GetParas(sUrl, .Paras)
                            If .ifOpen Then
                                ' Open-in-new-window links carry a prefix that showTree decodes
                                ' into target _blank.
                                sRteName = "EsOuterLink," & "1," & sRteName
                            End If
                            ' The link's comma-separated class name becomes its folder path in the
                            ' menu.
                            addMenu(.ClassFullName, .name, imgType.report, sRteName, "", False)
                        End If
                    End If
                End With
            Next
            Return True
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception carrying the original exception's full
            ' text.
            Throw New System.Exception(ex.ToString())
        Finally
            outerLinks = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stored as integers in each element's img attribute; none (-1) means the tree's default image
    ''' is used.
    ''' </summary>
    Public Enum imgType
        none = -1
        folder = 0
        report = 1
        rptReadonly = 2
        rptQueryonly = 3
        view = 4
        wiTodo = 5
        wiHavedone = 6
    End Enum

    Function isNewForm() As Boolean
        ' Reads option 0 of the current user. Per the code's own comment, a DftWin value of 4
        ' means the default window is a new form.
        Dim esu As ESSa10.ESUser = New ESSa10.ESUser, userOption As ESSa10.CESType_UserOption
        esu.conn(thisConn.m_state)
        esu.GetOne(1, thisConn.m_state.UserId, Nothing, False, False, False, False)
        userOption = esu.GetOption(0)
        '0=NewWindow; 1=ReplaceWindow; 2=Workbench; 3=AppFunctionSearchForm;4=NewForm;note :: default=workbench
        If userOption.DftWin = 4 Then
            sNewRtId = userOption.DftRtId
            isNewForm = True
        Else
            isNewForm = False
        End If
    End Function

    Private Sub scriptNewForm(ByVal bExistNewForm As Boolean)
        Dim s As String
        ' Emits the client variables ret, rtId and newFormFlag. rtId and newFormFlag are placed
        ' inside single quotes, and all are empty or false when no template matched.
        If bExistNewForm Then
            s = "var ret;ret=true;var rtId;rtId='" & sNewRtId & "';" & "var newFormFlag;newFormFlag='" & sNewFormFlag & "'"
        Else
            s = "var ret;ret=false;var rtId;rtId='';var newFormFlag;newFormFlag=''"
        End If

        ' Sends the variables to the client under the key showMsgClientScript.
        errWindow.innerScript(Me, s, "JavaScript", "showMsgClientScript", False, 1)

    End Sub


End Class
