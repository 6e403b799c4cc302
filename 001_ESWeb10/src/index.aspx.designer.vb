Partial Public Class index

    '''<summary>
    '''Panel1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 Panel1.designer.vb。
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtServerName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 txtServerName.designer.vb。
    '''</remarks>
    Protected WithEvents txtServerName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trDBServer 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 trDBServer.designer.vb。
    '''</remarks>
    Protected WithEvents trDBServer As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Requiredfieldvalidator1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 Requiredfieldvalidator1.designer.vb。
    '''</remarks>
    Protected WithEvents Requiredfieldvalidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trDBServer1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 trDBServer1.designer.vb。
    '''</remarks>
    Protected WithEvents trDBServer1 As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''txtDB 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 txtDB.designer.vb。
    '''</remarks>
    Protected WithEvents txtDB As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trDB 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 trDB.designer.vb。
    '''</remarks>
    Protected WithEvents trDB As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Requiredfieldvalidator2 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 Requiredfieldvalidator2.designer.vb。
    '''</remarks>
    Protected WithEvents Requiredfieldvalidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trDB1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 trDB1.designer.vb。
    '''</remarks>
    Protected WithEvents trDB1 As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''txtUid 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 txtUid.designer.vb。
    '''</remarks>
    Protected WithEvents txtUid As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rfvUid 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 rfvUid.designer.vb。
    '''</remarks>
    Protected WithEvents rfvUid As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''txtPwd 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 txtPwd.designer.vb。
    '''</remarks>
    Protected WithEvents txtPwd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnlVerifyCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 pnlVerifyCode.designer.vb。
    '''</remarks>
    Protected WithEvents pnlVerifyCode As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''chkOtpAuth 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 chkOtpAuth.designer.vb。
    '''</remarks>
    Protected WithEvents chkOtpAuth As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtOtpAuth 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 txtOtpAuth.designer.vb。
    '''</remarks>
    Protected WithEvents txtOtpAuth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnlUseOtpAuth 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 pnlUseOtpAuth.designer.vb。
    '''</remarks>
    Protected WithEvents pnlUseOtpAuth As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''chkWorkByReplacer 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 chkWorkByReplacer.designer.vb。
    '''</remarks>
    Protected WithEvents chkWorkByReplacer As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''trChkWorkByReplacer 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 trChkWorkByReplacer.designer.vb。
    '''</remarks>
    Protected WithEvents trChkWorkByReplacer As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''btnSubmit 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 btnSubmit.designer.vb。
    '''</remarks>
    Protected WithEvents btnSubmit As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''p 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 p.designer.vb。
    '''</remarks>
    Protected WithEvents p As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblStatus 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 lblStatus.designer.vb。
    '''</remarks>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlNoticeList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 pnlNoticeList.designer.vb。
    '''</remarks>
    Protected WithEvents pnlNoticeList As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblNotice 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 lblNotice.designer.vb。
    '''</remarks>
    Protected WithEvents lblNotice As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 pList.designer.vb。
    '''</remarks>
    Protected WithEvents pList As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，從設計工具
    '''檔案上的 form1.designer.vb。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
