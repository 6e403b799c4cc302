' Stand-in for the IE web controls' TreeView (Microsoft.Web.UI.WebControls): the node's check box and
' its type name, as the user pickers set them.
Partial Public Class TreeNode
    Public Property CheckBox As Boolean
    Public Property Type As String = ""
End Class
