Option Strict On
Option Explicit On


Partial Public Class ShowRt

   '''<summary>
   '''txtTname 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，
   '''请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents txtTname As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''txtTiD 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，
   '''请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents txtTiD As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''tvTreeView 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，
   '''请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents tvTreeView As Global.Microsoft.Web.UI.WebControls.TreeView

   '''<summary>
   '''Form1 控件。
   '''</summary>
   '''<remarks>
   '''自动生成的字段。
   '''要进行修改，
   '''请将字段声明从设计器文件移到代码隐藏文件。
   '''</remarks>
   Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
