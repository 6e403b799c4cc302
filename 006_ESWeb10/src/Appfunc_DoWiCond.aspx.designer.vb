Option Strict On
Option Explicit On


Partial Public Class Appfunc_DoWiCond

    '''<summary>
    '''btnQry 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents btnQry As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''rboAll 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents rboAll As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rboCond 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents rboCond As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtStartDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents txtStartDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgStart 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents imgStart As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''txtEndDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents txtEndDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgEnd 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents imgEnd As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Table1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告為宣告欄位，以移至設計工具檔。
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile 屬性。
    '''</summary>
    '''<remarks>
    '''自動產生的屬性。
    '''</remarks>
    Protected Overloads ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance 屬性。
    '''</summary>
    '''<remarks>
    '''自動產生的屬性。
    '''</remarks>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
