Option Strict Off
Option Explicit On

Imports System.Web.UI.WebControls
Imports ESBasic
Imports ESWeb10.inc

Public Class sysHandOverDesign
    Inherits ESBasePage


    ''' <summary>
    ''' Grid style settings read from the session key GridStyleStructure on every load, postbacks
    ''' included. DataStyleSet and the alternating row colouring in showGrid both read it, so it
    ''' must be set before either runs.
    ''' </summary>
    Private thisstyle As styleInfo

    ''' <summary>
    ''' Everything runs on the first request only. The order is: data binding, the connection check,
    ''' copying the query string into view state, filling the controls, then the grid. On postback
    ''' the controls keep their contents from view state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.thisstyle = Me.Session.Item("GridStyleStructure")
        If Not IsPostBack Then

            ' Data binding runs only when mRm is set.
            If Not (mRm Is Nothing) Then
                Page.DataBind()
            End If

            ' Without a "conn" session entry the page reports error 3859 and stops before any
            ' query is made.
            If Me.Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True) : Exit Sub
            End If
            InitData()
            ' Or evaluates both sides. If either userId or userName is missing from the query
            ' string, the page stops here with an empty list and no grid.
            If Me.ViewState("userId") = "" Or Me.ViewState("userName") = "" Then Exit Sub
            InitInfo()
            Call showGrid()

        End If
    End Sub


    ''' <summary>
    ''' Copies userId and userName from the query string into view state, storing "" when a
    ''' parameter is absent. Later code, including btnOk_Click on postback, reads these values from
    ''' view state rather than the URL.
    ''' </summary>
    Private Sub InitData()
        If (Me.Request.QueryString("userId") IsNot Nothing) Then
            Me.ViewState("userId") = Me.Request.QueryString("userId")
        Else
            Me.ViewState("userId") = ""
        End If

        If (Me.Request.QueryString("userName") IsNot Nothing) Then
            ' The name is passed through UrlDecode once more before it is stored.
            Me.ViewState("userName") = Me.Server.UrlDecode(Me.Request.QueryString("userName"))
        Else
            Me.ViewState("userName") = ""
        End If
    End Sub

    ''' <summary>
    ''' Hides tab2 and fills the hidden id, the read-only source name and the description. It then
    ''' lists every other designer in selUser and builds the label text from the current selection.
    ''' </summary>
    Private Sub InitInfo()

        tab2.Style.Add("display", "none")

        hidId.Value = Me.ViewState("userId")

        txtFromName.Text = Me.ViewState("userName")
        txtFromName.Enabled = False

        txtDesc.Text = mRm.GetString("S00697")
        txtDesc.TextMode = TextBoxMode.MultiLine
        txtDesc.Wrap = True

        Dim i As Integer
        Dim oUsers As ESSa10.ESUsers = New ESSa10.ESUsers
        Dim item As Web.UI.WebControls.ListItem
        Dim oUser As ESSa10.ESUser

        Try

            ' The user collection is bound to thisConn.m_state before it is queried.
            oUsers.conn(thisConn.m_state)
            ' A false result shows the collection's own error number and text, and leaves selUser
            ' empty.
            If Not oUsers.GetAllDesigner(thisConn.m_login.userId, 0, 0) Then
                errWindow.errDebug(Me, oUsers.errNumber, oUsers.errDescription, True)
                Exit Sub
            End If

            ' The collection is indexed from 1 to Count. Every user whose Id differs from the
            ' source id is added, so the source user never appears as a target. A non-numeric
            ' userId makes CInt throw, and the Catch below handles it.
            For i = 1 To oUsers.Count()
                oUser = oUsers.Item(i)
                If oUser.Id <> CInt(Me.ViewState("userId")) Then
                    item = New Web.UI.WebControls.ListItem
                    item.Text = oUser.Name
                    item.Value = oUser.Id
                    selUser.Items.Add(item)
                End If
                oUser = Nothing
            Next

            ' With no entries, the name part of the label is empty, but the label still ends with
            ' "]".
            Dim seltext As String = ""
            If Me.selUser.Items.Count > 0 Then
                seltext = Me.selUser.Items(selUser.SelectedIndex).Text
            End If
            lblName.InnerText = mRm.GetString("S00692") & Me.ViewState("userName") & mRm.GetString("S00693") & seltext & "]"
        Catch ex As Exception
            ' Any exception is reported through errDebug with code -3001 and the exception
            ' message.
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oUsers = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a three-column table (type, name, acl) from the XML that GetDesignAcl returns for the
    ''' source user. Each child element of the root becomes one row. The table is bound to grd,
    ''' styled, optionally striped, and btnOk is shown only when rows exist.
    ''' </summary>
    Private Sub showGrid()
        Dim i As Integer
        Dim oDoc As ESCore.ESM = New ESCore.ESM
        Dim rootNode As System.Xml.XmlElement
        Dim oXmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim rowData As DataRow
        Dim sItems As String
        Dim tmpItem As String
        Dim dt As DataTable = New DataTable

        Try
            With dt
                .Columns.Add(New DataColumn("type", GetType(String)))
                .Columns.Add(New DataColumn("name", GetType(String)))
                .Columns.Add(New DataColumn("acl", GetType(String)))
            End With
            oDoc.connect(thisConn.m_state, Nothing, True)

            oXmlDoc.LoadXml(oDoc.GetDesignAcl(Me.ViewState("userId")))

            For i = 0 To oXmlDoc.DocumentElement.ChildNodes.Count - 1
                ' Each child must be an element. Any other node type fails this conversion and
                ' ends in the Catch.
                rootNode = oXmlDoc.DocumentElement.ChildNodes(i)

                ' The list starts with the S00670 text when cre is 1, otherwise with an empty
                ' string.
                sItems = IIf(rootNode.GetAttribute("cre") = 1, mRm.GetString("S00670"), "")
                ' For each optional flag that is present, its label is appended after a comma. The
                ' two trims then remove a trailing comma (the flag was not 1) and a leading comma
                ' (nothing came before). For example, with labels A and B: cre=1, dgn=0 gives "A,"
                ' and then "A"; cre=0, dgn=1 gives ",B" and then "B"; cre=1, dgn=1 gives "A,B". A
                ' flag attribute that is absent is skipped entirely.
                If Not rootNode.GetAttributeNode("dgn") Is Nothing Then
                    tmpItem = IIf(rootNode.GetAttribute("dgn") = 1, mRm.GetString("S00698"), "")
                    sItems = sItems & "," & tmpItem
                    sItems = IIf(Right(sItems, 1) = ",", Left(sItems, Len(sItems) - 1), sItems)
                    sItems = IIf(Left(sItems, 1) = ",", Mid(sItems, 2), sItems)
                End If
                ' Same append-and-trim step as above, for qry.
                If Not rootNode.GetAttributeNode("qry") Is Nothing Then
                    tmpItem = IIf(rootNode.GetAttribute("qry") = 1, mRm.GetString("S00109"), "")
                    sItems = sItems & "," & tmpItem
                    sItems = IIf(Right(sItems, 1) = ",", Left(sItems, Len(sItems) - 1), sItems)
                    sItems = IIf(Left(sItems, 1) = ",", Mid(sItems, 2), sItems)
                End If
                ' Same append-and-trim step, for rewrite.
                If Not rootNode.GetAttributeNode("rewrite") Is Nothing Then
                    tmpItem = IIf(rootNode.GetAttribute("rewrite") = 1, mRm.GetString("S00699"), "")
                    sItems = sItems & "," & tmpItem
                    sItems = IIf(Right(sItems, 1) = ",", Left(sItems, Len(sItems) - 1), sItems)
                    sItems = IIf(Left(sItems, 1) = ",", Mid(sItems, 2), sItems)
                End If
                ' Same append-and-trim step, for map.
                If Not rootNode.GetAttributeNode("map") Is Nothing Then
                    tmpItem = IIf(rootNode.GetAttribute("map") = 1, mRm.GetString("S00700"), "")
                    sItems = sItems & "," & tmpItem
                    sItems = IIf(Right(sItems, 1) = ",", Left(sItems, Len(sItems) - 1), sItems)
                    sItems = IIf(Left(sItems, 1) = ",", Mid(sItems, 2), sItems)
                End If

                ' Chooses the type label from the element name (tmp, std, dd, dt or qry). Switch
                ' returns Nothing for any other name.
                tmpItem = Switch(rootNode.Name = "tmp", mRm.GetString("S00701"), rootNode.Name = "std", mRm.GetString("S00702"), rootNode.Name = "dd", mRm.GetString("S00703"), rootNode.Name = "dt", mRm.GetString("S00704"), rootNode.Name = "qry", mRm.GetString("S00705"))

                ' Cells are filled by position to match the columns added above. A missing name
                ' attribute gives "".
                rowData = dt.NewRow()
                rowData(0) = tmpItem
                rowData(1) = rootNode.GetAttribute("name")
                rowData(2) = sItems
                dt.Rows.Add(rowData)

            Next

            Dim dv As DataView = New DataView(dt)

            ' DataStyleSet is applied before DataBind, and the grid is set to 98% width with no
            ' padding or spacing.
            With grd
                Call DataStyleSet(grd)
                .CellPadding = 0
                .CellSpacing = 0
                .Width = Unit.Parse("98%")
                .DataSource = dv
                .DataBind()
            End With
            Dim rowcount As Integer
            Dim j As Integer
            ' Striping can only run after DataBind, because grd.Items exists only then. Even
            ' indexes get turnColor1 and odd ones get turnColor2, so rows 0 and 2 share the first
            ' colour and row 1 takes the second.
            If thisstyle.turnflag = "1" Then
                rowcount = grd.Items.Count
                For j = 0 To rowcount - 1 Step 1

                    If j Mod 2 = 0 Then
                        grd.Items(j).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor1)
                    Else
                        grd.Items(j).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor2)
                    End If
                Next
            End If

            ' With no rows there is nothing to hand over, so the confirm button is hidden.
            btnOk.Visible = (grd.Items.Count > 0)
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies header and item styles from thisstyle. Each flag turns its feature on only when it
    ''' equals 1; any other value turns it off. Colours are resolved by name through Color.FromName.
    ''' This method depends on thisstyle having been set in Page_Load.
    ''' </summary>
    Public Sub DataStyleSet(ByVal g As System.Web.UI.WebControls.DataGrid)
        With g
            '------------------
            ' 选择行的样式
            '------------------
            .SelectedItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thselBgColor)
            '-------------------
            ' 标题的样式
            '-------------------
            .HeaderStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thBgColor)
            .HeaderStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.thbgFontColor)
            .HeaderStyle.Font.Name = thisstyle.thbgFontName
            If thisstyle.setBold = 1 Then
                .HeaderStyle.Font.Bold = True
            Else
                .HeaderStyle.Font.Bold = False
            End If
            If thisstyle.setItalic = 1 Then
                .HeaderStyle.Font.Italic = True
            Else
                .HeaderStyle.Font.Italic = False
            End If
            If thisstyle.setOverline = 1 Then
                .HeaderStyle.Font.Overline = True
            Else
                .HeaderStyle.Font.Overline = False
            End If
            If thisstyle.setUnderline = 1 Then
                .HeaderStyle.Font.Underline = True
            Else
                .HeaderStyle.Font.Underline = False
            End If
            If thisstyle.setStrikeout = 1 Then
                .HeaderStyle.Font.Strikeout = True
            Else
                .HeaderStyle.Font.Strikeout = False
            End If
            ' Unit.Parse throws on an unparsable height. When this method is called from showGrid,
            ' that exception reaches showGrid's Catch.
            .HeaderStyle.Height = Unit.Parse(thisstyle.theight)
            If thisstyle.setClrj = 1 Then
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            End If

            '-----------------
            ' 内容部分的样式
            '------------------
            .ItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.HbgColor)
            .ItemStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.HbgFontColor)
            .ItemStyle.Font.Name = thisstyle.HbgFontName
            If thisstyle.setHBold = 1 Then
                .ItemStyle.Font.Bold = True
            Else
                .ItemStyle.Font.Bold = False
            End If
            If thisstyle.setHItalic = 1 Then
                .ItemStyle.Font.Italic = True
            Else
                .ItemStyle.Font.Italic = False
            End If
            If thisstyle.setHOverline = 1 Then
                .ItemStyle.Font.Overline = True
            Else
                .ItemStyle.Font.Overline = False
            End If
            If thisstyle.setHUnderline = 1 Then
                .ItemStyle.Font.Underline = True
            Else
                .ItemStyle.Font.Underline = False
            End If
            If thisstyle.setHStrikeout = 1 Then
                .ItemStyle.Font.Strikeout = True
            Else
                .ItemStyle.Font.Strikeout = False
            End If
            If thisstyle.setHClrj = 1 Then
                .ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .ItemStyle.HorizontalAlign = HorizontalAlign.Left
            End If
            .ItemStyle.Height = Unit.Parse(thisstyle.Htheight)
        End With
    End Sub

    ''' <summary>
    ''' When a target is selected, calls HandOverDesign with the source id from view state and the
    ''' selected user's Id. On failure it reports the error and returns without notifying the parent
    ''' frame. On success it shows the S00706 alert first. With no selection it only notifies the
    ''' parent.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim oDoc As ESCore.ESM = New ESCore.ESM

        Try
            oDoc.connect(thisConn.m_state, Nothing, True)

            If selUser.SelectedIndex >= 0 Then
                If Not oDoc.HandOverDesign(Me.ViewState("userId"), selUser.Items(selUser.SelectedIndex).Value) Then
                    errWindow.errDebug(Me, oDoc.errNumber, oDoc.errDescription, True)
                    Exit Sub
                End If
                Response.Write("<script>alert('" & mRm.GetString("S00706") & "');</script>")
            End If

            ' Script written into the response calls AfterDeptAdmin on the parent window.
            Response.Write("<script>window.parent.AfterDeptAdmin();</script>")
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cancel makes no change; it only notifies the parent window.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Write("<script>window.parent.AfterDeptAdmin();</script>")
    End Sub

End Class
