' Stand-in for the Scripting runtime's Dictionary: a keyed collection.
Partial Public Class Dictionary
    Inherits Hashtable
End Class
