Option Strict On
Option Explicit On


Partial Public Class Appfunc_saveByXl

   '''<summary>
   '''txtConnId 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents txtConnId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

   '''<summary>
   '''txtUserId 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents txtUserId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

   '''<summary>
   '''hidK 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents hidK As Global.System.Web.UI.HtmlControls.HtmlInputHidden

   '''<summary>
   '''hidBookXml 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents hidBookXml As Global.System.Web.UI.HtmlControls.HtmlInputHidden

   '''<summary>
   '''hidFsXml 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents hidFsXml As Global.System.Web.UI.HtmlControls.HtmlInputHidden

   '''<summary>
   '''l1 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents l1 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''l2 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents l2 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''l3 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents l3 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''l4 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents l4 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''l5 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents l5 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''hidUrl1 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents hidUrl1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

   '''<summary>
   '''Form1 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
