Option Strict On
Option Explicit On

Partial Public Class Main_head

    '''<summary>
    '''pnlOwn 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents pnlOwn As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlMenuSys 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents pnlMenuSys As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
