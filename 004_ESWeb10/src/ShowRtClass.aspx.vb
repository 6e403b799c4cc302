' Shows the template classes from ESCore.ESTmpClass as a checkbox tree, and only once the session
' holds a connection. On first load, Page_Load copies the preselected class name and id from the
' query string into hidden fields, queues client scripts, and calls TreeDBind. TreeDBind feeds
' every fetched item into addMenu, which grows a nested XML menu structure under the shared
' oMenuRoot from each comma-separated full path. ShowTree then walks that XML recursively into
' tree nodes. addMenu depends on TreeDBind having created oMenuRoot first.
Option Explicit On

Imports System.Xml
Imports System.Text
Imports Microsoft.Web.UI.WebControls
Public Class ShowRtClass
    Inherits ESBasePage
#Region " Windows 窗体设计器生成的代码 "

    ''' <summary>
    ''' oXml creates every element. oMenuRoot is created in TreeDBind but never appended to oXml, so
    ''' it serves only as the detached root that the XPath lookups and ShowTree work from.
    ''' </summary>
    Private oXml As System.Xml.XmlDocument = New System.Xml.XmlDocument
    Private oMenuRoot As System.Xml.XmlElement

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sJScript        As String
        Dim sScript         As String
        ' Without a session connection the page reports the error, binds, and skips building the
        ' tree.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Page.DataBind()
            Exit Sub
        End If
        If Not IsPostBack Then

            If Request.QueryString("sRtClass") <> "" Then
                Me.hidRtCls.Text = Server.UrlDecode(Request("sRtClass").ToString)
            End If
            If Request.QueryString("sRtClassId") <> "" Then
                Me.hidTmpclassId.Value = Request("sRtClassId").ToString
            End If

            If Me.hidRtCls.Text.Trim <> "" Then
                sJScript = ""
                sJScript = "<SCRIPT LANGUAGE=javascript>"
                sJScript += " setTreeNodeSingleChked('tvTreeView','root','" & ToJsLiteral(Me.hidRtCls.Text.Trim) & "',true,'" & ToJsLiteral(Me.hidTmpclassId.Value) & "');"
                sJScript += "</SCRIPT>"
                Me.ClientScript.RegisterStartupScript(Me.GetType(), "sJScript", sJScript)
            End If
            Page.DataBind()
            TreeDBind(tvTreeView)
            sScript = ""
            sScript = "<SCRIPT LANGUAGE=javascript>"
            sScript += " initTree();"
            sScript += "</SCRIPT>"
            Me.ClientScript.RegisterStartupScript(Me.GetType(), "initScript", sScript)
        End If
    End Sub

    ''' <summary>
    ''' Whatever Ctrv is, the tvTreeView field is configured and cleared here. Only an ID matching
    ''' "tvtreeview" case-insensitively gets data; any other ID is reported as an error.
    ''' </summary>
    Sub TreeDBind(ByRef Ctrv As TreeView)
        With tvTreeView
            .SystemImagesPath = "../Tree/treeimages"
            .Target = "main"
            .BorderColor = System.Drawing.Color.Blue
            .Nodes.Clear()
        End With

        Select Case Ctrv.ID.ToLower
            Case "tvTreeView".ToLower
                Ctrv.Nodes.Clear()
                Dim conn As ESCore.ESTmpClass
                Dim i As Integer
                Dim iCount As Integer

                Try
                    conn = New ESCore.ESTmpClass
                    conn.conn(thisConn.m_state)
                    ' If GetAll fails, its error number and description are shown and the tree
                    ' stays empty.
                    If conn.GetAll(0, False) = False Then
                        errWindow.errDebug(Me, conn.errNumber, conn.errDescription, True)
                        conn = Nothing
                        Exit Sub
                    End If

                    iCount = conn.Count
                    If iCount = 0 Then
                        Exit Sub
                    End If
                    Dim oTmpClass As ESCore.ESTmpClassItem
                    oMenuRoot = oXml.CreateElement("menus")
                    ' Items are read with 1-based indexes, from 1 through Count.
                    For i = 1 To conn.Count
                        oTmpClass = conn.item(i)
                        addMenu(oTmpClass.Name, oTmpClass.FullName, oTmpClass.Id)
                        oTmpClass = Nothing
                    Next

                    ShowTree(Me.tvTreeView.Nodes, oMenuRoot, Me.hidRtCls.Text.Trim)

                Catch ex As Exception
                    ' The original exception is wrapped in a plain Exception that carries its full
                    ' text.
                    Throw New Exception(ex.ToString)
                Finally
                    conn = Nothing
                End Try
            Case Else
                errWindow.errDebug(Me, "-3000", publicCls.rmFunc(mRm.GetString("S00108"), Ctrv.ID), True)
        End Select

    End Sub

    '下面是私有成员函数
    Sub addMenu(ByVal sMenu As String, ByVal sFullDirectory As String, ByVal sId As String)
        ' An empty name is replaced by a resource string, and the path is set to that same value,
        ' so the item becomes a single top-level node.
        If sMenu = "" Then
            sMenu = mRm.GetString("S00003")
            sFullDirectory = sMenu
        End If

        Dim oXmlnode As System.Xml.XmlElement
        ' If a menu with this text exists anywhere in the tree, even under a different parent, the
        ' item is skipped.
        oXmlnode = CType(oMenuRoot.SelectSingleNode("descendant::menu[@text=" & publicCls.XPathLiteral(sMenu) & "]"), System.Xml.XmlElement)

        Dim oTempNode As System.Xml.XmlElement
        If oXmlnode Is Nothing Then
            ' A path without commas becomes one top-level node. A path with commas is walked
            ' segment by segment, reusing matching children and creating missing ones.
            If sFullDirectory.IndexOf(",") < 0 Then
                oTempNode = oXml.CreateElement("menu")
                oMenuRoot.AppendChild(oTempNode)
                oTempNode.SetAttribute("text", sMenu)
                oTempNode.SetAttribute("ID", sFullDirectory)
                oTempNode.SetAttribute("NO", sId)
                oXmlnode = oTempNode

            Else
                Dim saTemp As Object
                Dim iTmp As Integer
                Dim sTmp As String
                saTemp = sFullDirectory.Split(CType(",", Char))
                iTmp = UBound(saTemp)

                ' For example, with "A" already present, path "A,B" and id 7 reuse top-level A and
                ' add B under it with ID "A,B" and NO "7". Parent nodes created along the way get
                ' the full path and id of the item that created them, so if "A,B" came first, A
                ' would carry ID "A,B".
                For i As Integer = 0 To iTmp
                    sTmp = saTemp(i)
                    If i = 0 Then
                        oTempNode = CType(oMenuRoot.SelectSingleNode("menu[@text=" & publicCls.XPathLiteral(sTmp) & "]"), System.Xml.XmlElement)
                        If oTempNode Is Nothing Then
                            oTempNode = oXml.CreateElement("menu")
                            oMenuRoot.AppendChild(oTempNode)
                            oTempNode.SetAttribute("text", sTmp)
                            oTempNode.SetAttribute("ID", sFullDirectory)
                            oTempNode.SetAttribute("NO", sId)
                        Else
                        End If
                        oXmlnode = oTempNode
                    Else
                        oTempNode = CType(oXmlnode.SelectSingleNode("menu[@text=" & publicCls.XPathLiteral(sTmp) & "]"), System.Xml.XmlElement)
                        If oTempNode Is Nothing Then
                            oTempNode = oXml.CreateElement("menu")
                            oXmlnode.AppendChild(oTempNode)
                            oTempNode.SetAttribute("text", sTmp)
                            oTempNode.SetAttribute("ID", sFullDirectory)
                            oTempNode.SetAttribute("NO", sId)
                        Else
                        End If
                        oXmlnode = oTempNode
                    End If
                Next
            End If
        Else
        End If
    End Sub

    Public Sub ShowTree(ByVal nodes As TreeNodeCollection, ByVal oMenuRoot As System.Xml.XmlElement, ByVal sTid As String)

        Dim oChild As System.Xml.XmlElement
        Dim oNode As TreeNode

        If oMenuRoot.ChildNodes.Count = 0 Then
            Exit Sub
        End If
        For Each oChild In oMenuRoot.ChildNodes
            oNode = New TreeNode
            oNode.Text = oChild.GetAttribute("text")
            oNode.CheckBox = True

            If (Not CType(oChild.Attributes.GetNamedItem("ID"), Xml.XmlNode) Is Nothing) And _
            (Not oChild.GetAttribute("NO") Is Nothing) Then
                ' The node ID joins NO and ID with a pipe, so the example above gives "7|A,B".
                oNode.ID = oChild.GetAttribute("NO") & "|" & oChild.GetAttribute("ID")
            End If

            nodes.Add(oNode)

            If oChild.ChildNodes.Count > 0 Then
                ' Only elements with children recurse, which keeps leaf nodes without child
                ' collections.
                ShowTree(oNode.Nodes, oChild, sTid)
            End If
        Next
    End Sub

    Public Sub doCancel()
        ' Sends the client-side doCancel() call to the page through errWindow.innerScript.
        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
    End Sub

    Private Shared Function ToJsLiteral(ByVal s As String) As String
        If s Is Nothing Then
            Return ""
        End If
        Dim sb As New StringBuilder(s.Length)
        For Each c As Char In s
            If Char.IsLetterOrDigit(c) OrElse c = " "c OrElse c = ","c Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function
End Class
