Partial Public Class popupList

    '''<summary>
    '''ScriptManager1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''tv 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tv As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''tdSearch 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tdSearch As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdImg 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tdImg As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''btnOk 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnOk As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnCancel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnSearch 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Panel1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblRecordNum 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblRecordNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnFirst 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnFirst As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblFirst 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblFirst As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnPre 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnPre As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblPre 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblPre As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnNext 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblNext 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblNext As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnLast 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnLast As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblLast 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblLast As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCurPage 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblCurPage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPageNum 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblPageNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPageSize 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtPageSize As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCurPage 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtCurPage As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnGo 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnGo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''dtGrid 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents dtGrid As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''UpdatePanel1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''hidCond 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidCond As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''frmDataList 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它之前请将其声明从设计器文件
    '''移动到代码隐藏文件。
    '''</remarks>
    Protected WithEvents frmDataList As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile 属性。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance 属性。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
