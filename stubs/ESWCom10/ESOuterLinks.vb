' Stand-in for ESWCom10.ESOuterLinks: all user-defined links (ESOuterLink), read from the server stand-in's store.
Imports ESCommon

''' <summary>Links, 1-based.</summary>
Partial Public Class ESOuterLinks
    Inherits ESCommon.ESList(Of ESOuterLink)

    Private mState As CESType_ConnState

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
End Class
