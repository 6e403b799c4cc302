Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Web.Mail
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports ESSA10
Imports ESCOMMON.CESType_state

Public Class main_left_log
    Inherits ESBasePage

    
    Protected WithEvents chkRptName As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents cboRptName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkDesc As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkDate As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtStartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents CalendarStart As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtEndDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents CalendarEnd As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents divSub2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Binding runs on every request, including postbacks, and on the first load it happens
        ' before the dates, calendars and report list below are set.
        If Not mRm Is Nothing Then
            Page.DataBind()
        End If   

        If (Not IsPostBack) Then

            Dim js As String

            ' Each calendar icon passes its text box ID and its own ID to the client calendarInit
            ' function when the mouse moves over it.
            With CalendarStart
                .Src = "../images/date.ico"
                .Border = 0
                .Style.Add("cursor", "hand")
                .Attributes.Add("onmouseover", "javascript:calendarInit(""" & txtStartDate.ID & """, """ & .ID & """)")
            End With

            With CalendarEnd
                .Src = "../images/date.ico"
                .Border = 0
                .Style.Add("cursor", "hand")
                .Attributes.Add("onmouseover", "javascript:calendarInit(""" & txtEndDate.ID & """, """ & .ID & """)")
            End With

            Session("target") = "main"

            ' Today's date is converted implicitly to text in the current culture, so both range
            ' boxes start at today.
            txtStartDate.Text = Now.Date
            txtEndDate.Text = Now.Date

            ' The report list is filled only on the first load and is not rebuilt on postbacks.
            Call setRts()

            ' This registers client script that calls clktd('1') when the page first loads.
            js = "clktd('1')"
            errWindow.innerScript(Me, js, "JavaScript", "showMsgClientScript", False, 1)

        End If    

        If Session("conn") Is Nothing Then
            Exit Sub
        End If    

        ' setTSub runs on every request, including postbacks, so its dynamically built table is
        ' recreated each time.
        Call setTSub()

    End Sub

    ''' <summary>
    ''' Rebuilds divSub2 as a table whose header row calls showdiv('divSub1','divSub2') when
    ''' clicked, followed by one clickable row for each user whose manager is the current user.
    ''' </summary>
    Sub setTSub()

        Dim tmppu As ESSa10.CESType_FilterUser
        Dim rsu As ESSa10.ESUsers

        Dim t As Table
        Dim t_td_a As HtmlAnchor
        Dim row As TableRow
        Dim cell As TableCell

        ' Clearing first keeps repeated calls from stacking a second table inside divSub2.
        divSub2.Controls.Clear()

        t = New Table

        row = New TableRow
        cell = New TableCell
        With cell
            .Text = "<img src='../images/icon_xiaji_click.gif' border='0'>" + mRm.GetString("S00041")
            .Attributes.Add("style", "COLOR: black;cursor:hand")
            .Attributes.Add("onclick", "javascript:showdiv('divSub1','divSub2');")
            .Attributes.Add("background", "../images/search_bg.gif")
        End With
        row.Cells.Add(cell)

        With t
            .ID = "tSub"
            .Rows.Add(row)
            .Attributes.Add("style", "BORDER: #666 1px;  WIDTH: 161px;")
            .Attributes.Add("border", "1")
            .BorderColor = System.Drawing.Color.FromName("black")
            .CellPadding = "0"
            .CellSpacing = "0"
        End With
        ' The table is attached before the users are fetched, so the header row still appears when
        ' the query fails or returns no one.
        divSub2.Controls.Add(t)

        rsu = New ESSa10.ESUsers
        Call rsu.conn(thisConn.m_state)
        ' Only mgrId is set on the filter, so the list holds the users managed by the current
        ' user.
        tmppu.mgrId = thisConn.m_state.userId

        Call rsu.setFilter(tmppu)
        Call rsu.GetAll()
        If rsu.errNumber <> 0 Then
            ' Subtracting vbObjectError turns the component's error number into a relative code
            ' before it is shown.
            errWindow.errDebug(Me, rsu.errNumber - vbObjectError, rsu.errDescription, True)
            rsu = Nothing
            Exit Sub
        End If

        If rsu.Count = 0 Then
            rsu = Nothing
            Exit Sub
        End If

        Dim i As Integer
        Dim ordu As ESSa10.ESUser
        ' The user collection is 1-based, so i runs from 1 to Count.
        For i = 1 To rsu.Count
            ordu = rsu.Item(i)

            row = New TableRow
            cell = New TableCell
            t_td_a = New HtmlAnchor

            With t_td_a
                .InnerText = Space(4) + ordu.Name + Space(4)
                .Attributes.Add("style", "TEXT-DECORATION: none")
            End With

            With cell
                ' Cell IDs run subtd1 to subtdN, and the click handler gets the row index and user
                ' Id; for example, the third user with Id 42 calls clksubtd('3','42').
                .ID = "subtd" & i
                .Controls.Add(t_td_a)
                .Attributes.Add("onclick", "javascript:clksubtd('" & i & "','" & ordu.Id & "')")
            End With
            row.Cells.Add(cell)
            t.Rows.Add(row)
        Next
        rsu = Nothing
    End Sub

    ''' <summary>
    ''' Loads the current user's menu items and adds each item whose type contains T or R to
    ''' cboRptName, using the item's Name as text and its Id as value.
    ''' </summary>
    Sub setRts()

        Dim objRoot As ESCORE.ESMenu
        Dim objMenuItem As ESCORE.CESType_ESMenuItem
        Dim cnt As Integer
        Dim i As Integer
        Dim rmtmp As ListItem

        objRoot = New ESCORE.ESMenu
        Call objRoot.conn(thisConn.m_state)

        ' On failure the error is shown and the report list stays empty.
        If Not objRoot.GetAll(thisConn.m_state.userId, 0, False, Nothing) Then
            errWindow.errDebug(Me, objRoot.errNumber - vbObjectError, objRoot.errDescription, True)
            Exit Sub
        Else
            cnt = objRoot.Count
            For i = 1 To cnt
                objMenuItem = objRoot.item(i)

                ' IndexOf is case-sensitive, so types such as "T" or "TR" qualify but "t" does
                ' not.
                If objMenuItem.itmType.IndexOf("T") <> -1 Or objMenuItem.itmType.IndexOf("R") <> -1 Then

                    rmtmp = New ListItem(objMenuItem.Name, objMenuItem.Id)
                    cboRptName.Items.Add(rmtmp)

                End If
            Next
            objRoot = Nothing
        End If

    End Sub

End Class
