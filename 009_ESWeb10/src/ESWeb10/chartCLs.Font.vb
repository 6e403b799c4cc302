Imports System.Xml

Namespace ESWeb10
Partial Public Class chartCLs
    ''' <summary>图表文字的字体：font 节点的 name、size（如 10pt）、color、style（bold、italic、underline）</summary>
    Private Shared Sub setFont(ByVal f As OWC.OWCFont, ByVal fontNode As XmlElement)
        If fontNode.GetAttribute("name") <> "" Then f.Name = fontNode.GetAttribute("name")
        ' A size such as "10pt" becomes 10. An empty or non-numeric size leaves the size
        ' unchanged, as an empty name or color does.
        Dim size As String = fontNode.GetAttribute("size").Replace("pt", "")
        If IsNumeric(size) Then f.Size = CSng(size)
        If fontNode.GetAttribute("color") <> "" Then f.Color = fontNode.GetAttribute("color")
        Dim style As String = fontNode.GetAttribute("style")
        ' All three flags are set on every call by substring match: an empty style clears them
        ' all, and "bold italic" sets two.
        f.Bold = style.Contains("bold")
        f.Italic = style.Contains("italic")
        f.Underline = style.Contains("underline")
    End Sub
End Class
End Namespace
