''' <summary>
''' Builds the system-administration menu in the left frame. Page_Load data-binds on first load when
''' mRm is set. It ends the response unless a session connection exists and its login is an
''' administrator, and it returns without a menu for a session working as a replacer. Otherwise it
''' sets Session("target") to main and fills a table with one column per item, whose rows hold the
''' group caption, item caption and target page. It then passes that table to Menu.ShowTree.
''' </summary>
Public Class main_left_sys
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

      If Not IsPostBack Then
         If Not mRm Is Nothing Then
            Page.DataBind()
         End If
      End If

      If Session("conn") Is Nothing OrElse Not thisConn.m_login.isAdmin Then
         Response.End()
      End If

      If Session("conn") Is Nothing OrElse Session("conn").workByReplacer Then
         Exit Sub
      End If

      Session("target") = "main"

      ' The bounds give rows 0 to 3 and columns 0 to 6, so exactly seven items fit, and an eighth
      ' needs the second bound raised. Row 3 is never filled here.
      Dim aMenu(3, 6) As String
      Dim iCount As Integer = -1

      ' iCount starts at -1, so this first increment puts the first item in column 0.
      iCount += 1
      aMenu(0, iCount) = mRm.GetString("S00488") : aMenu(1, iCount) = mRm.GetString("S00652") : aMenu(2, iCount) = "../sys/GlobalInfo.aspx"
      iCount += 1
      aMenu(0, iCount) = mRm.GetString("S00488") : aMenu(1, iCount) = mRm.GetString("S00685") : aMenu(2, iCount) = "../sys/sysDeptsSet.aspx"
      iCount += 1
      aMenu(0, iCount) = mRm.GetString("S00488") : aMenu(1, iCount) = mRm.GetString("S00672") : aMenu(2, iCount) = "../sys/sysRolesSet.aspx"
      iCount += 1
      aMenu(0, iCount) = mRm.GetString("S00488") : aMenu(1, iCount) = mRm.GetString("S00686") : aMenu(2, iCount) = "../sys/sysUsersSet.aspx"

      iCount += 1
      aMenu(0, iCount) = mRm.GetString("S00488") : aMenu(1, iCount) = mRm.GetString("S00701") : aMenu(2, iCount) = "../sys/sysTmpSet.aspx"

      iCount += 1
      aMenu(0, iCount) = mRm.GetString("S00512") : aMenu(1, iCount) = mRm.GetString("S00489") : aMenu(2, iCount) = "../sys/DefinedUrlList.aspx"

      iCount += 1
      aMenu(0, iCount) = mRm.GetString("S00512") : aMenu(1, iCount) = mRm.GetString("S00508") : aMenu(2, iCount) = "../sa/styledesign.aspx"

      Dim pMenu As New Menu
      pMenu.ShowTree(Me, aMenu, 0)
      pMenu = Nothing


   End Sub

End Class
