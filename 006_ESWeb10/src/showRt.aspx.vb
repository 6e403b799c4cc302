' Shows the current user's downloadable templates as a folder tree. TvDBind loads the templates
' filtered by user, and addMenu turns each template's comma-separated class path into nested
' "menu" elements under the shared XML root oMenuRoot. MyshowTree then walks that XML recursively
' into TreeView nodes and picks icons from the img attribute. oXml and oMenuRoot are page fields,
' so addMenu relies on TvDBind having created oMenuRoot first. On the first load, query-string
' values seed txtTiD and txtTname, and a startup script calls initTree on the client.
#Region " 导入的命名空间 "

Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Public Class ShowRt
  Inherits ESWeb10.ESBasePage
  Implements System.Web.SessionState.IRequiresSessionState

#Region "------ 窗体变量定义区 ------"

  ''' <summary>
  ''' These values are stored as text in the img attribute and mapped to icon URLs in MyshowTree;
  ''' addMenu is only passed report here.
  ''' </summary>
  Public Enum imgType
    folder = 0
    report = 1
    rptReadonly = 2
    rptQueryonly = 3
    view = 4
    wiTodo = 5
    wiHavedone = 6
  End Enum

  Dim oXml As New System.Xml.XmlDocument
  Dim oMenuRoot As System.Xml.XmlElement
  Dim thisBookData As BookData
  Dim mhBookDatas As Hashtable

  Private Sub Page_Load( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MyBase.Load

    Dim sJScript As String
    '如果Session过期, 则提示.
    If Session("conn") Is Nothing Then
      errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
      Me.Page.DataBind()
      Exit Sub
    End If

    If Me.IsPostBack Then
      Exit Sub
    End If

    ' sTid picks which leaf's name MyshowTree later copies into txtTname; sTname supplies only the
    ' initial name.
    If Request.QueryString("sTid") <> "" Then
      Me.txtTiD.Text = Request("sTid").ToString
    End If

    If Request.QueryString("sTname") <> "" Then
      Me.txtTname.Text = Request("sTname").ToString().Trim
    End If

    Call TvDBind(Me.tvTreeView)

    sJScript = ""
    sJScript = "<SCRIPT LANGUAGE=javascript>"
    sJScript = sJScript + " initTree();"
    sJScript = sJScript + "</SCRIPT>"
    ' The key "initScript" registers the call once, and it runs on the client after the page
    ' loads.
    ClientScript.RegisterStartupScript(Me.GetType(), "initScript", sJScript)
    ' Put user code to initialize the page here
    Me.Page.DataBind()
  End Sub

  Public Sub TvDBind(ByRef Ctrv As Microsoft.Web.UI.WebControls.TreeView)
    Dim i As Integer
    Dim CESTmp As ESCore.ESTmp
    Dim CESTmps As ESCore.ESTmps
    Dim nodeParent, Childnode As Microsoft.Web.UI.WebControls.TreeNode
    Dim FilterTmp As ESCore.CESType_FilterTmp
    Dim field, sName, sFullDirectory As String
    ' Styling is applied to the page's tvTreeView field, which is the same control as Ctrv in the
    ' only accepted case below.
    With tvTreeView
      .SystemImagesPath = "../Tree/treeimages"
      .Target = "main"
      .ImageUrl = "../images/i03.gif"
      .ExpandedImageUrl = "../images/i03.gif"
      .BorderColor = System.Drawing.Color.Blue
      .Nodes.Clear()
    End With
    Dim ID As String = Ctrv.ID.ToLower
    ' Dispatch uses the lowercased control ID; any other control is reported with code -3000.
    Select Case ID
      Case "tvTreeView".ToLower
        Ctrv.Nodes.Clear()
        CESTmps = New ESCore.ESTmps()
        CESTmps.conn(thisConn.m_state)
        ' The filter carries the current user id and canFill -1 before GetAll.
        FilterTmp.userId = thisConn.m_state.userId
        FilterTmp.canFill = -1

        CESTmps.setFilter(FilterTmp)
        CESTmps.GetAll()

        Dim strInput As New System.Text.StringBuilder
        nodeParent = New Microsoft.Web.UI.WebControls.TreeNode
        Childnode = New Microsoft.Web.UI.WebControls.TreeNode
        ' oMenuRoot is created only when templates exist; with none, MyshowTree is not called and
        ' the tree stays empty.
        If (CESTmps.Count() > 0) Then
          oMenuRoot = oXml.CreateElement("menus")
          For i = 1 To CESTmps.Count
            CESTmp = CESTmps.item(i)
            ' Templates whose canDownLoad is 0 are left out of the tree.
            If CESTmp.Prop.canDownLoad = 0 Then
              Continue For
            End If
            sName = CESTmp.ClassName
            sFullDirectory = CESTmp.ClassFullName
            field = CESTmp.rtId
            addMenu(sName, sFullDirectory, imgType.report, CESTmp.rtName, CESTmp.rtId)
          Next
          CESTmps = Nothing
          CESTmp = Nothing

          MyshowTree(Me.tvTreeView.Nodes, oMenuRoot, txtTiD.Text.Trim)
        End If

      Case Else
        errWindow.errDebug(Me, CStr(-3000), publicCls.rmFunc(mRm.GetString("S00108"), Ctrv.ID), True)
    End Select

  End Sub

  Public Sub addMenu(ByVal sMenu As String, ByVal sFullDirectory As String, ByVal img As ShowRt.imgType _
      , ByVal menuName As String, ByVal menuID As String)
    ' An empty class name puts the template under a resource-named default folder, and the path is
    ' reset to that single level.
    If sMenu = "" Then
      sMenu = mRm.GetString("S00003")
      sFullDirectory = sMenu
    End If
    ' Example: path "A,B" and menuName "R" give menus/menu[text=A]/menu[text=B]/menu[text=R, Mid,
    ' img=1]; a later "A,C" reuses A and adds C beside B.
    Dim fullFilders As Object = sFullDirectory.Split(CChar(","))

    Dim i As Integer
    Dim iCount As Integer
    Dim ss As String
    Dim MenuItem, PreviousItem As System.Xml.XmlElement
    iCount = UBound(fullFilders)
    For i = 0 To iCount
      ss = fullFilders(i)
      If i = 0 Then
        ' Looking up an existing sibling by text, with the text passed through
        ' publicCls.XPathLiteral, reuses folders instead of duplicating them.
        MenuItem = CType(oMenuRoot.SelectSingleNode("menu[@text=" & publicCls.XPathLiteral(ss) & "]"), System.Xml.XmlElement)
        If MenuItem Is Nothing Then
          MenuItem = oXml.CreateElement("menu")
          oMenuRoot.AppendChild(MenuItem)
          MenuItem.SetAttribute("text", ss)
        End If
        PreviousItem = MenuItem
      Else
        MenuItem = CType(PreviousItem.SelectSingleNode("menu[@text=" & publicCls.XPathLiteral(ss) & "]"), System.Xml.XmlElement)
        If MenuItem Is Nothing Then
          MenuItem = oXml.CreateElement("menu")
          PreviousItem.AppendChild(MenuItem)
          MenuItem.SetAttribute("text", ss)
        End If
        PreviousItem = MenuItem
      End If
    Next

    'append the menu
    MenuItem = oXml.CreateElement("menu")
    ' The leaf is appended without a lookup, so two templates with the same name and path both
    ' appear.
    PreviousItem.AppendChild(MenuItem)

    MenuItem.SetAttribute("text", menuName)
    MenuItem.SetAttribute("Mid", menuID)
    ' img is stored as an integer string and parsed back with CInt in MyshowTree.
    MenuItem.SetAttribute("img", CStr(CInt(img)))
  End Sub

  Public Sub MyshowTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByVal oMenuRoot As System.Xml.XmlElement, _
      ByVal sTid As String)

    ' A menu without children ends the recursion.
    If oMenuRoot.ChildNodes.Count = 0 Then
      Exit Sub
    End If

    Dim nd As Microsoft.Web.UI.WebControls.TreeNode
    Dim MenuItem As System.Xml.XmlElement
    Dim img As imgType = imgType.folder
    Dim sImgUrl As String
    For Each MenuItem In oMenuRoot.ChildNodes
      nd = New Microsoft.Web.UI.WebControls.TreeNode
      nd.Text = MenuItem.GetAttribute("text")
      If Not MenuItem.Attributes.GetNamedItem("img") Is Nothing Then
        img = CType(CInt(MenuItem.GetAttribute("img")), imgType)
      Else
        ' Folder elements from addMenu carry no img, so they map to -1, and the node gets no image
        ' of its own.
        img = CType(-1, imgType)
      End If
      Select Case img
        Case CType(-1, imgType)
          sImgUrl = ""
        Case imgType.folder
          sImgUrl = "../images/i03.gif"
        Case imgType.report
          sImgUrl = "../images/template.ico"
        Case imgType.rptQueryonly
          sImgUrl = "../images/query_template.ico"
        Case imgType.rptReadonly
          sImgUrl = "../images/readonly_template.ico"
        Case imgType.view
          sImgUrl = "../images/workbench_query.ico"
        Case imgType.wiHavedone
          sImgUrl = "../images/done.ico"
        Case imgType.wiTodo
          sImgUrl = "../images/to-do.ico"
      End Select
      If sImgUrl <> "" Then
        nd.ImageUrl = sImgUrl
        nd.ExpandedImageUrl = sImgUrl
      End If
      ' Mid marks a leaf and becomes the node ID; a match with sTid overwrites txtTname, so the
      ' tree's name takes precedence over the query-string sTname.
      If Not MenuItem.Attributes.GetNamedItem("Mid") Is Nothing Then
        nd.ID = MenuItem.GetAttribute("Mid")
        nd.Type = "leaf"
        If MenuItem.GetAttribute("Mid").Equals(sTid.Trim) Then
          txtTname.Text = MenuItem.GetAttribute("text").Trim
        End If
      Else
        nd.Type = "nonleaf"
      End If
      nodes.Add(nd)
      If MenuItem.ChildNodes.Count > 0 Then
        ' Child menus are added under this node's own collection, keeping the XML nesting.
        MyshowTree(nd.Nodes, MenuItem, sTid)
      End If
    Next
  End Sub

  Public Sub doCancel()
    ' Emits a client-side call to doCancel() through errWindow.innerScript.
    errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
  End Sub
#End Region
End Class
