''' <summary>
''' Holds a text value, its parent, and an array of child strings.
''' </summary>
Structure nodeValue
    Public parent, text As String
    Public children() As String
End Structure
