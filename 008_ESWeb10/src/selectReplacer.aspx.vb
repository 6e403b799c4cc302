''' <summary>
''' Fills cboReplacer from GetAgentUsers for a session that chose the replacer option, and redirects
''' to ../index.aspx when there is no session connection. On first load it splits the list on
''' commas, reading each entry as id|description|flag. Entries whose flag is not "1" are added with
''' the description as text and the id as value, so "12|Sales|0,15|Audit|1" yields one item. An
''' empty list sends the user on to Frameset.aspx instead.
''' </summary>
Public Class selectReplacer
   Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Session("conn") Is Nothing Then Response.Redirect("../index.aspx")
        If Not IsPostBack Then
            Page.DataBind()
            Dim blWorkByReplacerOk As Boolean = False
            Dim aUser
            Dim UserID As Long
            Dim UserDescription As String
            Dim blIsReplacer As Boolean
            Dim strAgentUsers As String
            strAgentUsers = GetAgentUsers(thisConn)
            If strAgentUsers.Length > 0 Then
                aUser = strAgentUsers.Split(",")
                For i As Integer = 0 To UBound(aUser)
                    UserID = CLng(Split(aUser(i), "|")(0))
                    UserDescription = Split(aUser(i), "|")(1)
                    blIsReplacer = IIf(Split(aUser(i), "|")(2) = "1", True, False)
                    If blIsReplacer = False Then
                        cboReplacer.Items.Add(New System.Web.UI.WebControls.ListItem(UserDescription, UserID))
                    End If
                Next
                blWorkByReplacerOk = True
            End If

            If blWorkByReplacerOk = False Then
                Response.Redirect("Frameset.aspx")
            End If
        End If

    End Sub

End Class
