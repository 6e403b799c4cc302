' Lets the signed-in user view, edit, save and revoke the agent users who act for them. On first
' load the page resets its hidden fields and date controls, then asks ESCore.ESAgentSet for the
' current setting and, when it holds agent users, builds one table row per agent from its XML,
' looking up each user's name and department and each Tmp name. The same values are flattened into
' hidden fields that client script edits. Saving reads those fields back, rebuilds the XML in the
' same attribute order and stores it, while revoking clears the setting and resets the form.
Imports ESBasicClass

Public Class AgentSet
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private thisstyle As inc.styleInfo
    Private KeyNameStyle As inc.esKeyNameForGet

    ''' <summary>
    ''' A connection object in session is required; without it an error is reported and nothing else
    ''' runs. Data binding happens on every request, but initial filling happens only on the first
    ''' GET, so postbacks keep the hidden fields as the client left them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not (mRm Is Nothing) Then
            Me.Page.DataBind()
        End If
        If Not Page.IsPostBack Then
            ViewState("CurrentPageIndex") = 0
            InitData()
            showData()
        End If
    End Sub
    ''' <summary>
    ''' Clears every hidden list and sets the form to "no date" with both dates at today. The begin
    ''' calendar icon is shown and the end icon hidden, which matches the no-date choice; showData
    ''' may overwrite these values afterwards.
    ''' </summary>
    Private Sub InitData()
        hidIds.Value = ""
        hidNames.Value = ""
        hidDepts.Value = ""
        hidDeptNames.Value = ""
        hidTmpIds.Value = ""
        hidTmps.Value = ""
        hidSphere.Value = ""
        rdoNoDate.Checked = True
        txtBeginDate.Text = Now.Date
        txtEndDate.Text = Now.Date
        SetImg()
        CalendarBegin.Style.Add("display", "")
        CalendarEnd.Style.Add("display", "none")
    End Sub
    ''' <summary>
    ''' Hovering over either calendar icon calls the client calendarInit with the matching text box
    ''' ID and the icon's own ID.
    ''' </summary>
    Private Sub SetImg()
        With CalendarBegin
            .Src = "../images/date.ico"
            .Border = 0
            .Style.Add("cursor", "hand")
            .Attributes.Add("onmouseover", "javascript:calendarInit(""" + Me.txtBeginDate.ID + """, """ + .ID + """)")
        End With
        With CalendarEnd
            .Src = "../images/date.ico"
            .Border = 0
            .Style.Add("cursor", "hand")
            .Attributes.Add("onmouseover", "javascript:calendarInit(""" + Me.txtEndDate.ID + """, """ + .ID + """)")
        End With
    End Sub
    ''' <summary>
    ''' The header table is created and attached before the lookup, so it appears even when
    ''' GetCurrent fails or no agents are stored. An empty AgentUsers string disables the revoke
    ''' button.
    ''' </summary>
    Private Sub showData()
        '显示设置的代理人信息，如果没有则置为空
        Dim ESAgent As ESCore.ESAgentSet = New ESCore.ESAgentSet
        Dim sAgentInfo As String
        Dim table As New HtmlControls.HtmlTable
        Try
            SetTableTitle(table)
            ESAgent.conn(thisConn.m_state)
            ' When GetCurrent returns False the method ends quietly and no error is shown.
            If Not ESAgent.GetCurrent(thisConn.m_state.userId, True) Then
                Exit Sub
            End If
            sAgentInfo = ESAgent.AgentUsers
            If sAgentInfo = "" Then
                tbn_revoke.Enabled = False
                Return
            End If
            With ESAgent
                txtBeginDate.Text = .BeginTime
                txtEndDate.Text = .DueTime
                ' With stored agents the begin icon is hidden. Style 0 maps to rdoNoDate and hides
                ' the end icon, and style 1 maps to rdoAuto. Any other style leaves both radios
                ' unchecked and the end icon visible.
                CalendarBegin.Visible = False
                rdoNoDate.Checked = (.style = 0)
                rdoAuto.Checked = (.style = 1)
                Dim dis As String
                If rdoNoDate.Checked Then
                    dis = "none"
                Else
                    dis = ""
                End If
                CalendarEnd.Style.Add("display", dis)
            End With
            SetTableData(sAgentInfo, table)
        Catch ex As Exception
            ' The new exception's message carries the original exception's full text, including
            ' its stack trace.
            Throw New Exception(ex.ToString)
        Finally
            ESAgent = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' The row has seven cells. Cells 0 and 1 are hidden and hold the agent user ID and the raw Tmp
    ''' IDs for client script, and cells 2 to 5 carry resource header text. Cell 6 has no header and
    ''' lines up with the delete button column. As the first row, "AGTitle" is row 0, so data rows
    ''' start at index 1.
    ''' </summary>
    Private Sub SetTableTitle(ByRef table As HtmlControls.HtmlTable)
        table.CellPadding = 0
        table.CellSpacing = 0
        table.Width = "100%"
        table.ID = "tbAgent"

        Dim r As New HtmlControls.HtmlTableRow
        r.ID = "AGTitle"
        Dim i As Integer
        Dim cell As HtmlControls.HtmlTableCell
        For i = 0 To 6
            cell = New HtmlControls.HtmlTableCell
            r.Cells.Add(cell)
        Next
        r.Cells(0).InnerHtml = "AgentUserId"
        r.Cells(0).Style.Add("display", "none")
        r.Cells(1).InnerHtml = "AgentTmpIds"
        r.Cells(1).Style.Add("display", "none")
        r.Cells(2).InnerHtml = mRm.GetString("S00328")
        r.Cells(3).InnerHtml = mRm.GetString("S00321")
        r.Cells(4).InnerHtml = mRm.GetString("S00578")
        r.Cells(5).InnerHtml = mRm.GetString("S00589")
        r.BgColor = "#c9d7e4"
        r.Height = "24px"
        table.Rows.Add(r)
        Me.divAgents.Controls.Add(table)
    End Sub
    ''' <summary>
    ''' The XML is read by attribute position, not by name: the first attribute is the user ID, the
    ''' second the sphere and the third the Tmp IDs, which is the order btn_save_Click writes them
    ''' in. A failed user lookup reports an error and stops before any hidden field is filled.
    ''' </summary>
    Private Sub SetTableData(ByVal sAgentInfo As String, ByRef table As HtmlControls.HtmlTable)
        Dim rows As System.Xml.XmlElement
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim EsUser As ESSa10.ESUser = New ESSa10.ESUser
        Dim the_count, i, j As Integer
        Dim sUserId, deptName, Name, sAllId, userIds, sAllDept As String
        Dim sAllName, sAllTmpIds, sAllUserIds As String
        Dim sTmps, sSphere, sThisTmps As String
        Try
            xmlDoc.LoadXml(sAgentInfo)
            rows = xmlDoc.DocumentElement

            EsUser.conn(thisConn.m_state)
            the_count = rows.ChildNodes.Count
            For i = 0 To the_count - 1
                With rows.ChildNodes(i)
                    sUserId = .Attributes(0).InnerText.Trim
                    sSphere = .Attributes(1).InnerText.Trim
                    sTmps = .Attributes(2).InnerText.Trim
                    sThisTmps = GetTmpNames(sTmps)
                End With
                ' CInt throws on a non-numeric ID, and the Catch below rethrows that exception.
                If Not EsUser.GetOne(1, CInt(sUserId), Nothing, False, False, False, False) Then
                    errWindow.errDebug(Me, EsUser.errNumber, EsUser.errDescription, True)
                    Exit Sub
                End If
                Name = EsUser.Name
                deptName = EsUser.deptName
                Dim r As New HtmlControls.HtmlTableRow
                ' DelAgent receives this row ID, so each agent ID should appear only once in the
                ' table.
                r.ID = "AG" & sUserId
                Dim cell As HtmlControls.HtmlTableCell
                For j = 0 To 6
                    cell = New HtmlControls.HtmlTableCell
                    r.Cells.Add(cell)
                Next
                r.Cells(0).InnerHtml = sUserId
                r.Cells(0).Style.Add("display", "none")
                r.Cells(1).InnerHtml = Server.HtmlEncode(sTmps)
                r.Cells(1).Style.Add("display", "none")
                r.Cells(2).InnerHtml = Server.HtmlEncode(EsUser.deptName)
                r.Cells(3).InnerHtml = Server.HtmlEncode(EsUser.Name)
                Dim select1 As String
                If sTmps = "" Or sThisTmps = "" Then
                    ' OpenSeleteTmps gets i + 1 because the title row is row 0; for example, the
                    ' first agent is row 1. The current Tmp IDs and names are passed only when
                    ' both are non-empty.
                    select1 = "<select id='T" & sUserId & "' onchange='OpenSeleteTmps(" & i + 1 & ")'>"
                Else
                    select1 = "<select id='T" & sUserId & "' onchange='OpenSeleteTmps(" & i + 1 & ",""" & JsArg(sTmps) & """,""" & JsArg(sThisTmps) & """)'>"
                End If

                ' Sphere "1" preselects the "all" option; any other value, including an empty one,
                ' preselects "part".
                If sSphere = "1" Then
                    select1 = select1 & "<option value='all' selected>" & mRm.GetString("S00580") & "</option><option value='part'>" & mRm.GetString("S00581") & "</option></select>"
                Else
                    select1 = select1 & "<option value='all'>" & mRm.GetString("S00580") & "</option><option value='part' selected>" & mRm.GetString("S00581") & "</option></select>"
                End If
                r.Cells(4).InnerHtml = select1
                Dim inputButton As String = ""
                If sTmps = "" Or sThisTmps = "" Then
                    inputButton = "<input type='button' value='...' onclick='OpenSeleteTmps(" & i + 1 & ")'>"
                Else
                    inputButton = "<input type='button' value='...' onclick='OpenSeleteTmps(" & i + 1 & ",""" & JsArg(sTmps) & """,""" & JsArg(sThisTmps) & """)'>"
                End If
                r.Cells(5).InnerHtml = Server.HtmlEncode(sThisTmps) & inputButton
                r.Cells(6).InnerHtml = "<input type='button' value='" & mRm.GetString("S00087") & "' class='btn' onclick=DelAgent('" & r.ID & "')>"
                table.Rows.Add(r)

                ' Six lists grow by one entry per agent, each with a leading separator that is
                ' stripped after the loop. IDs, names, departments and spheres use commas, while
                ' Tmp IDs and Tmp names use "|" because each entry may itself contain commas. For
                ' example, agents 12 (Tmps "3,4") and 15 (no Tmps) give sAllId "12,15" and
                ' sAllTmpIds "3,4|".
                sAllId = sAllId & "," & sUserId
                sAllName = sAllName & "," & Name
                sAllDept = sAllDept & "," & deptName
                sAllTmpIds = sAllTmpIds & "|" & sTmps
                ' As the code stands, sAllUserIds collects the Tmp names and userIds collects the
                ' sphere values.
                sAllUserIds = sAllUserIds & "|" & sThisTmps
                userIds = userIds & "," & sSphere
            Next
            Me.divAgents.Controls.Add(table)
            If sAllId <> "" Then sAllId = sAllId.Substring(1)
            If sAllName <> "" Then sAllName = sAllName.Substring(1)
            If sAllDept <> "" Then sAllDept = sAllDept.Substring(1)
            If sAllTmpIds <> "" Then sAllTmpIds = sAllTmpIds.Substring(1)
            If sAllUserIds <> "" Then sAllUserIds = sAllUserIds.Substring(1)
            If userIds <> "" Then userIds = userIds.Substring(1)
            Me.hidIds.Value = sAllId
            Me.hidNames.Value = sAllName
            Me.hidDepts.Value = sAllDept
            Me.hidTmpIds.Value = sAllTmpIds
            Me.hidTmps.Value = sAllUserIds
            Me.hidSphere.Value = userIds
            ' hidTmpIds and hidAllTmpIds start with the same value; btn_save_Click reads only
            ' hidAllTmpIds.
            Me.hidAllTmpIds.Value = sAllTmpIds
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Private Function JsArg(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder
        If s Is Nothing Then Return ""
        For Each c As Char In s
            If Char.IsLetterOrDigit(c) OrElse c = ","c OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(Convert.ToInt32(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Turns comma-separated Tmp IDs into the matching rtName values, joined by commas in the same
    ''' order. Empty input, or a failed lookup after its error is reported, returns Nothing, which
    ''' VB string comparison treats as equal to "", so the callers' = "" checks still match.
    ''' </summary>
    Private Function GetTmpNames(ByVal sTmpIds As String) As String
        If sTmpIds = "" Then Exit Function
        Dim supplicant As ESCore.ESTmp = New ESCore.ESTmp
        Dim arrTmp As String()
        Dim i As Integer
        Dim allTmps As String
        arrTmp = Split(sTmpIds, ",")
        Try
            supplicant.conn(thisConn.m_state, Nothing)
            For i = 0 To arrTmp.Length - 1
                If Not supplicant.GetOne(arrTmp(i), 1) Then
                    errWindow.errDebug(Me, supplicant.errNumber, supplicant.errDescription, True)
                    Exit Function
                End If
                ' allTmps starts as Nothing, which compares equal to "", so the first name gets no
                ' leading comma.
                allTmps = IIf(allTmps = "", supplicant.rtName, allTmps & "," & supplicant.rtName)
            Next
            Return allTmps
        Catch ex As Exception
            GetTmpNames = ""
            Throw New Exception(ex.ToString)
        Finally
            supplicant = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the AgentUsers XML from the hidden fields that client script maintains. Element i
    ''' takes the i-th entry of the ID, sphere and Tmp ID lists, so those lists need at least as
    ''' many entries as the ID list, or indexing throws. Style 0 is stored when no date is chosen
    ''' and 1 otherwise, with today as the creation date and state 0.
    ''' </summary>
    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        '保存，只是保存到xml到表unit属性

        Dim i As Integer
        Dim ESAgent As ESCore.ESAgentSet = New ESCore.ESAgentSet
        Dim xmlInclude, root As Xml.XmlElement
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim ids As String = Me.hidIds.Value
        Dim names As String = Me.hidNames.Value
        Dim sphere As String
        Dim allTmpIds As String = Me.hidAllTmpIds.Value
        sphere = Me.hidSphere.Value
        Dim arrIds, arrNames, arrSphere, arrTmpIds As Object
        Try
            With ESAgent
                .conn(thisConn.m_state)
                .ClientID = thisConn.m_state.userId
                .style = IIf(rdoNoDate.Checked, 0, 1)
                .BeginTime = txtBeginDate.Text
                .DueTime = txtEndDate.Text
                .CreateTime = Now.Date
                .State = 0
            End With
            root = xmlDoc.CreateElement("AgentUsers")
            ' Without any agent IDs or names nothing is saved and a resource message is shown as
            ' an alert.
            If ids = "" Or names = "" Then
                Response.Write("<Script>alert('" + mRm.GetString("S00595") + "')</script>")
                Exit Sub
            End If
            arrIds = ids.Split(",")
            arrNames = names.Split(",")
            ' Splitting on "|" restores each agent's own comma-separated Tmp IDs; for example,
            ' "3,4|" gives "3,4" and "".
            arrTmpIds = allTmpIds.Split("|")
            arrSphere = sphere.Split(",")
            For i = 0 To UBound(arrIds)
                xmlInclude = xmlDoc.CreateElement("AgentUser")
                With xmlInclude
                    .SetAttribute("AgentUserID", arrIds(i))
                    .SetAttribute("AgentSphere", arrSphere(i))
                    .SetAttribute("TmpIDs", arrTmpIds(i))
                End With
                root.AppendChild(xmlInclude)
            Next
            ' root is never appended to xmlDoc, but OuterXml still serializes it together with its
            ' children.
            ESAgent.AgentUsers = root.OuterXml
            If Not ESAgent.Save() Then
                errWindow.errDebug(Me, ESAgent.errNumber, ESAgent.errDescription, True)
                Exit Sub
            End If
            Response.Write("<Script>alert('" + mRm.GetString("S00554") + "')</script>")
            ' After a successful save the page reloads itself through script, so the next GET
            ' shows the stored data through showData.
            errWindow.innerScript(Me, "window.location='../Sa/AgentSet.aspx';", "JavaScript", "showMsgClientScript", True, 0)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            ESAgent = Nothing
            xmlDoc = Nothing
            root = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' On success the stored data is reloaded. After either outcome, InitData resets the hidden
    ''' lists, the radio choice, the dates and the calendar icons to their defaults.
    ''' </summary>
    Private Sub tbn_revoke_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbn_revoke.Click
        '调用撤消
        Dim ESAgent As ESCore.ESAgentSet = New ESCore.ESAgentSet
        ESAgent.conn(thisConn.m_state)
        With ESAgent
            .ClientID = thisConn.m_state.userId
            If Not .Revoke Then
                errWindow.errDebug(Me, .errNumber, .errDescription, True)
            Else
                showData()
            End If
        End With
        InitData()
    End Sub
End Class
