''' <summary>
''' Lets a user change a password for the login taken from the login query value; that value is kept
''' in ViewState across postbacks, and an empty value means the current user from thisConn. Init
''' fills two label captions. Load hides them, checks the session connection, looks the user up with
''' GetOne(3, login) and, for database administrators, shows only the cannot-change message.
''' btnOk_Click compares the two new-password boxes, then reloads the same user and calls ChgPwd
''' with the old password, new password and login; on success it shows a message and writes a log
''' entry.
''' </summary>
Public Class sa_chgPwd
    Inherits ESBasePage

#Region " Web Form Designer Generated Code "

    Protected WithEvents lbl As System.Web.UI.WebControls.Label
    Protected WithEvents lblCannotchgPwd As System.Web.UI.WebControls.Label
    Protected WithEvents txtOldPwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewPwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewPwd1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnOk As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents t As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        lbl.Text = mRm.GetString("S00288")
        lblCannotchgPwd.Text = mRm.GetString("S00294")
    End Sub

#End Region

	Private Sub Page_Load ( ByVal sender As System.Object , ByVal e As System.EventArgs ) Handles MyBase.Load

		lbl.Visible = False
		lblCannotchgPwd.Visible = False
		If ( Session ( "conn" ) Is Nothing ) Then errWindow.errDebug ( me, CStr(3859), mRm.GetString("S00272"),true) : Me.DataBind ( ) : btnOk.Visible = False : exit sub

		If (Not IsPostBack ) Then
			If Not ( mRm Is Nothing ) Then Page.DataBind ( ) 
			if ( not Request.QueryString ( "login" ) is NOTHING ) then
				ViewState ( "login" ) = CType ( Request.QueryString ( "login" ) , String )
			Else
				ViewState("login") = ""
            End If
        End If

		' When the session connection has workByReplacer set, the OK button is hidden and no user
		' is looked up, on the first request and on postbacks alike.
		if ( Session ( "conn" ) is Nothing OrElse Session ( "conn" ).workByReplacer ) then btnOk.Visible = false : exit sub

		Dim oUser As ESSa10.ESUser
		oUser = New ESSa10.ESUserClass
		oUser.conn(thisConn.m_state)
		oUser.GetOne ( 3 , iif ( ViewState ( "login" ) = "" , thisConn.m_login.userLogin , ViewState ( "login" ) ) )

		'^o^...如果是数据库管理员登陆，是不能修改密码
		'      这一点，用户自己是明白的，自己也不愿意修改，
		'      有时间性、考试等，他们独立操作不了。

		if ( oUser.uType = ESSa10.CESEnum_UserType.esUT_DB_ADMIN ) then
		lblCannotchgPwd.Visible = TRUE
			t.Visible = FALSE
		elseif ( not ( Request.QueryString ( "exp" )     is Nothing ) AndAlso CDbl(Request.QueryString ( "exp" ) ) = 1 ) then
            lbl.Visible = True
        End If

    End Sub


	Private Sub btnOk_Click ( ByVal sender As System.Object , ByVal e As System.EventArgs ) Handles btnOk.ServerClick
		' A mismatch between the two new-password boxes stops here without loading the user
		' record.
		if ( txtNewPwd.Text <> txtNewPwd1.Text ) then
			lblStatus.Text = mRm.GetString("S00059")
		else
			Dim oUser As ESSa10.ESUser
			oUser = New ESSa10.ESUserClass
			oUser.conn(thisConn.m_state)
			oUser.GetOne ( 3 , iif ( ViewState ( "login" ) = "" , thisConn.m_login.userLogin , ViewState ( "login" ) ) )
			' ChgPwd returns False on failure, and the user object's errDescription is then shown
			' as the status text.
			if ( not oUser.ChgPwd ( txtOldPwd.Text , txtNewPwd.Text , iif ( ViewState ( "login" ) = "" , thisConn.m_login.userLogin , ViewState ( "login" ) ) ) ) then
				lblStatus.Text = oUser.errDescription
			else
                lblStatus.Text = mRm.GetString("S00060")
                ESVbPub.AddLog(thisConn, mRm.GetString("S00290") & " - " & mRm.GetString("S00044"), mRm.GetString("S00044"))
            End If

        End If

    End Sub

End Class
