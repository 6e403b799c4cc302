' Wraps a table element of the template and exposes its category, read from the "s" attribute as a
' Short for comparison with the MAIN_TABLE through CROSS_TABLE constants.
Imports System.Xml

Namespace ESWeb10.ES
Public Class Table
    Private moTableNode As XmlElement
    Public Shared MAIN_TABLE As Short = 1
    Public Shared ROW_DEATIL_TABLE As Short = 2
    Public Shared COL_DEATIL_TABLE As Short = 3
    Public Shared CROSS_TABLE As Short = 4
    Public Sub New(ByVal tableNode As XmlElement)
        moTableNode = tableNode
    End Sub
    Public ReadOnly Property tableCategory() As Short
        Get
            Dim liCategory As Short
            liCategory = moTableNode.GetAttribute("s")
            Return liCategory
        End Get
    End Property

End Class
End Namespace
