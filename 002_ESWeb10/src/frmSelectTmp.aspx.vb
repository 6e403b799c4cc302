Imports System.Xml
Imports System.Web.UI
Imports ESWeb10.inc
Imports System.Drawing
Imports ESWeb10.ESWebPublic
Imports ESWeb10.ESAppPub
Public Class frmSelectTmp
    Inherits ESBasePage

#Region " Web Form Designer Generated Code "

    Protected WithEvents tvTreeView As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents td_selUser As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents txtNames As System.Web.UI.WebControls.TextBox
    Protected WithEvents divTmps As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hidRow As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidIds As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidNames As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidTmpName As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region
    Private thisstyle As ESWeb10.inc.styleInfo
    Private keyStyle As ESWeb10.inc.esKeyNameForGet
    ''' <summary>
    ''' m_oXml only serves to create the elements of the folder tree. m_oMenuRoot holds the root
    ''' element that BuildTree creates, addMenu fills and showTree walks, so it stays Nothing until
    ''' BuildTree finds at least one template class.
    ''' </summary>
    Private m_oXml As New XmlDocument
    Private m_oMenuRoot As XmlElement

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a connection object in the session, the page reports an error and stops before
        ' any query string is read or any control is filled.
        If (Session("conn") Is Nothing) Then errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True) : Exit Sub

        If Not (mRm Is Nothing) Then Page.DataBind()

        Dim sIndex As String, sRow As String, sTmp As String, sIds As String, sNames As String
        ' Query string values are copied into the controls only on the first request; on
        ' postbacks, hidRow, hidIds and txtNames keep what the browser posted back. An absent
        ' parameter becomes an empty string. Names and tmpName are URL-decoded, while row, Ids and
        ' index are used as given.
        If Not IsPostBack Then
            If Not (Request.QueryString("row") Is Nothing) Then
                sRow = CType(Request.QueryString("row"), String)
            Else
                sRow = ""
            End If

            If Not (Request.QueryString("Ids") Is Nothing) Then
                sIds = CType(Request.QueryString("Ids"), String)
            Else
                sIds = ""
            End If

            If Not (Request.QueryString("Names") Is Nothing) Then
                sNames = Server.UrlDecode(CType(Request.QueryString("Names"), String))
            Else
                sNames = ""
            End If

            If Not (Request.QueryString("tmpName") Is Nothing) Then
                sTmp = Server.UrlDecode(CType(Request.QueryString("tmpName"), String))
            Else
                sTmp = ""
            End If

            If Not (Request.QueryString("index") Is Nothing) Then
                sIndex = CType(Request.QueryString("index"), String)
            Else
                sIndex = ""
            End If

            hidRow.Value = sRow
            hidIds.Value = sIds
            txtNames.Text = sNames

            ' BuildTree runs before showData, and both use thisConn. sTmp both filters the
            ' template rows and decides whether the tree selection is restored below.
            BuildTree()
            showData(sIds, sNames, sTmp)

            If sTmp = "" Then Exit Sub

            ' The tree node index from the query string is restored only when a template class
            ' name was passed, so an unfiltered list leaves the tree with no selected node.
            tvTreeView.SelectedNodeIndex = sIndex
        End If
    End Sub

    Private Sub showData(ByVal sTmpIds As String, ByVal sTmpNames As String, ByVal sTmp As String)
        Dim oRtTmps As ESCore.ESTmps

        oRtTmps = New ESCore.ESTmpsClass

        Dim iRtTmp As Integer

        Dim oMenu As New ESCore.ESMenuClass()
        oMenu.item(iRtTmp)

        Try
            oRtTmps.conn(thisConn.m_state)

            ' Templates are loaded all at once and indexed from 1 to Count. With no templates, the
            ' method returns before divTmps receives a table.
            oRtTmps.GetAll()

            If oRtTmps.Count = 0 Then Exit Sub

            Dim n As Integer
            Dim rtTmpTable As HtmlControls.HtmlTable
            Dim rtTmpRow As HtmlControls.HtmlTableRow
            Dim rtTmpCell As HtmlControls.HtmlTableCell
            Dim rtTmpChk As HtmlControls.HtmlInputCheckBox

            rtTmpTable = New HtmlControls.HtmlTable
            rtTmpTable.ID = "TbTmps"
            rtTmpTable.CellPadding = 0
            rtTmpTable.CellSpacing = 0
            ' A click anywhere in the table, including on a checkbox, calls the client-side
            ' SetTmps function.
            rtTmpTable.Attributes.Add("onclick", "SetTmps()")

            rtTmpRow = New HtmlControls.HtmlTableRow

            ' The header row has the same four cells as the data rows, with the two middle cells
            ' hidden, so its captions line up over the checkbox and name columns.
            For n = 0 To 3
                rtTmpCell = New HtmlControls.HtmlTableCell
                rtTmpRow.Cells.Add(rtTmpCell)
            Next
            rtTmpRow.Cells(0).InnerHtml = mRm.GetString("S00426")
            rtTmpRow.Cells(1).Style.Add("display", "none")
            rtTmpRow.Cells(2).Style.Add("display", "none")
            rtTmpRow.Cells(3).InnerHtml = mRm.GetString("S00589")
            rtTmpTable.Rows.Add(rtTmpRow)

            For iRtTmp = 1 To oRtTmps.Count
                ' Because And binds tighter than Or, a row is shown in three cases: no class was
                ' requested, the requested name equals the caption of the tree's top node
                ' (S00107), or the template's ClassName equals it exactly.
                If sTmp = "" Or sTmp = mRm.GetString("S00107") Or (sTmp <> "") And CType(oRtTmps.item(iRtTmp), ESCore.ESTmp).ClassName = sTmp Then
                    rtTmpRow = New HtmlControls.HtmlTableRow
                    For n = 0 To 3
                        rtTmpCell = New HtmlControls.HtmlTableCell
                        rtTmpRow.Cells.Add(rtTmpCell)
                    Next

                    rtTmpChk = New HtmlControls.HtmlInputCheckBox
                    rtTmpRow.Cells(0).Controls.Add(rtTmpChk)
                    rtTmpRow.Cells(0).Width = "40px"
                    ' The id and class name are written into cells hidden with display:none, so
                    ' they are in the markup without being shown.
                    rtTmpRow.Cells(1).InnerText = CType(oRtTmps.item(iRtTmp), ESCore.ESTmp).rtId
                    rtTmpRow.Cells(1).Style.Add("display", "none")
                    rtTmpRow.Cells(2).InnerText = CType(oRtTmps.item(iRtTmp), ESCore.ESTmp).ClassName
                    rtTmpRow.Cells(2).Style.Add("display", "none")
                    rtTmpRow.Cells(3).InnerText = CType(oRtTmps.item(iRtTmp), ESCore.ESTmp).rtName
                    rtTmpRow.Cells(3).Width = "400px"
                    ' The checkbox is pre-checked when the template name occurs anywhere inside
                    ' the passed Names string. This is a substring test, so with Names "AB,CD" a
                    ' template named "B" is checked as well.
                    If InStr(sTmpNames, CType(oRtTmps.item(iRtTmp), ESCore.ESTmp).rtName) > 0 Then CType(rtTmpRow.Cells(0).Controls(0), HtmlControls.HtmlInputCheckBox).Checked = True
                    rtTmpTable.Rows.Add(rtTmpRow)
                End If
            Next

            divTmps.Controls.Add(rtTmpTable)
            Exit Sub
        Catch ex As Exception
            ' Any failure is rethrown as a new Exception whose message is the full text of the
            ' original, including its stack trace.
            Throw New Exception(ex.ToString)
        Finally
            oRtTmps = Nothing
        End Try
    End Sub

    Private Sub BuildTree()
        Dim oTmpClass As ESCore.ESTmpClass
        Dim i As Integer

        oTmpClass = New ESCore.ESTmpClassClass

        Try
            oTmpClass.conn(thisConn.m_state)
            ' Every template class is fetched. When there are none, the method returns early,
            ' leaving m_oMenuRoot as Nothing and the tree without even its top node.
            oTmpClass.GetAll(0, 0)

            '新添加部分的代码
            '添加目錄結構的代碼
            If oTmpClass.Count = 0 Then Exit Sub

            ' The root element is created but not appended to m_oXml; it only holds the folder
            ' elements that showTree reads.
            m_oMenuRoot = m_oXml.CreateElement(CType("Templets", String))
            For i = 1 To oTmpClass.Count
                With oTmpClass.item(i)
                    addMenu(.Name, .FullName)
                End With
            Next

            ' The visible tree gets one expanded top node captioned S00107, and the folder
            ' structure hangs beneath it. showData treats the same caption as a class name that
            ' shows every template.
            Dim node As Microsoft.Web.UI.WebControls.TreeNode = New Microsoft.Web.UI.WebControls.TreeNode
            node.Text = mRm.GetString("S00107")
            node.Expanded = True
            tvTreeView.Nodes.AddAt(0, node)

            showTree(tvTreeView.Nodes(0).Nodes, m_oMenuRoot)

            Exit Sub
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oTmpClass = Nothing
        End Try
    End Sub
    Private Sub addMenu(ByVal sMenu As String, ByVal sFullDirectory As String)
        ' A class with no name is filed under the S00003 caption, with that caption as its whole
        ' path, so it goes through the split below as a single segment.
        If (sMenu = "") Then
            sMenu = mRm.GetString("S00003")
            sFullDirectory = sMenu
        End If

        Dim oNode As XmlElement
        Dim xmlFloderParent As XmlElement

        ' A named class with an empty FullName is appended straight under the root, without
        ' checking for an existing folder with the same text.
        If (sFullDirectory = "") Then
            oNode = NewNode(m_oMenuRoot, sMenu)
        Else
            Dim sm
            ' FullName is a comma-separated path from the top folder down. Each segment is looked
            ' up by its text attribute among the current parent's Templete children and is created
            ' only when missing, so classes "A,B" and "A,C" share one folder A with children B and
            ' C.
            sm = sFullDirectory.Split(",")
            Dim i As Integer
            For i = 0 To UBound(sm)
                Dim sName As String
                sName = sm(i)
                If i = 0 Then
                    ' The segment text is passed through publicCls.XPathLiteral to form the value
                    ' compared with @text.
                    oNode = m_oMenuRoot.SelectSingleNode("Templete[@text=" & publicCls.XPathLiteral(sName) & "]")
                    If oNode Is Nothing Then
                        oNode = NewNode(m_oMenuRoot, sName)
                    End If
                    xmlFloderParent = oNode
                Else
                    oNode = xmlFloderParent.SelectSingleNode("Templete[@text=" & publicCls.XPathLiteral(sName) & "]")
                    If oNode Is Nothing Then
                        oNode = NewNode(xmlFloderParent, sName)
                    End If
                    xmlFloderParent = oNode
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The new element is appended to PNode before its text attribute is set. It is returned so
    ''' addMenu can descend into it as the next parent.
    ''' </summary>
    Private Function NewNode(ByRef PNode As XmlElement, ByVal text As String) As XmlElement
        Dim xmlFloder As XmlElement = m_oXml.CreateElement(CType("Templete", String))
        PNode.AppendChild(xmlFloder)
        xmlFloder.SetAttribute("text", text)
        NewNode = xmlFloder
    End Function

    ''' <summary>
    ''' Copies the XML folder tree into the TreeView depth-first and recursively. Each child element
    ''' becomes an expanded node in the same order, and that element's own children go into the
    ''' node's collection.
    ''' </summary>
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByVal oMenuRoot As XmlElement)
        Dim oNode As XmlElement
        Dim tvNode As Microsoft.Web.UI.WebControls.TreeNode

        If oMenuRoot.ChildNodes.Count = 0 Then
            Exit Sub
        End If

        For Each oNode In oMenuRoot.ChildNodes
            tvNode = New Microsoft.Web.UI.WebControls.TreeNode
            tvNode.Text = oNode.GetAttribute("text")
            tvNode.Expanded = True
            nodes.Add(tvNode)
            If oNode.ChildNodes.Count > 0 Then showTree(tvNode.Nodes, oNode)
        Next
    End Sub
End Class
