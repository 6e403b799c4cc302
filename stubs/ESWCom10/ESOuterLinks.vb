' Stand-in for ESWCom10.ESOuterLinks: all user-defined links (ESOuterLink), read from the server stand-in's store.
Imports ESCommon

''' <summary>Links, 1-based.</summary>
Partial Public Class ESOuterLinks
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private ReadOnly mItems As New List(Of ESOuterLink)

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Public Function GetAll() As Boolean
        mItems.Clear()
        For Each r As DataRow In Store.Query("select * from outerLinks order by id").Rows
            Dim l As New ESOuterLink
            l.Fill(r)
            mItems.Add(l)
        Next
        Return True
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function Item(ByVal i As Integer) As ESOuterLink
        Return mItems(i - 1)
    End Function
End Class
