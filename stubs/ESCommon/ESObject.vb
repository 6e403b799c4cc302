' Stand-in for what every object of the server product's client libraries reports after a call
' fails: errNumber (vbObjectError plus the component's own number) and errDescription; and ESList, what
' their collections share.
Public Class ESObject
    Protected mErrNumber As Integer
    Protected mErrDesc As String = ""

    Public ReadOnly Property errNumber() As Integer
        Get
            Return mErrNumber
        End Get
    End Property

    Public ReadOnly Property errDescription() As String
        Get
            Return mErrDesc
        End Get
    End Property

    ''' <summary>Records a failure: the component's own number n and its description; returns False.</summary>
    Protected Overloads Function Fail(ByVal n As Integer, ByVal desc As String) As Boolean
        mErrNumber = vbObjectError + n
        mErrDesc = desc
        Return False
    End Function
End Class

''' <summary>What the client libraries' collections share: their items, counted and read 1-based.</summary>
Public Class ESList(Of T)
    Inherits ESObject
    Protected ReadOnly mItems As New List(Of T)

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function Item(ByVal i As Integer) As T
        Return mItems(i - 1)
    End Function
End Class
