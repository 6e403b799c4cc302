' Stand-in for ESCore's notices (ESNoticeList, ESNotice), read from the server stand-in's store.
Imports ESCommon

Public Enum CESType_Notice_Type
    notice_module = 1
End Enum

Partial Public Class ESNotice
    Friend mRow As DataRow

    Public ReadOnly Property Id() As String
        Get
            Return CStr(mRow("id"))
        End Get
    End Property

    Public ReadOnly Property RcId() As String
        Get
            Return CStr(mRow("rcId"))
        End Get
    End Property

    Public ReadOnly Property DB() As String
        Get
            Return CStr(mRow("db"))
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return CStr(mRow("title"))
        End Get
    End Property

    Public ReadOnly Property CreTime() As Date
        Get
            Return CDate(mRow("creTime"))
        End Get
    End Property
End Class

Partial Public Class ESNoticeClass
    Inherits ESNotice
End Class

''' <summary>The notices still valid, newest first, 1-based.</summary>
Partial Public Class ESNoticeList
    Private mState As CESType_ConnState
    Private mItems As New List(Of ESNotice)

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public Function GetAll(ByVal noticeType As CESType_Notice_Type, Optional ByVal i2 As Integer = -1, Optional ByVal filter As String = "") As Boolean
        mItems.Clear()
        For Each r As DataRow In Store.Query("select * from notices where noticeType = @p0 order by creTime desc, id desc", CInt(noticeType)).Rows
            If CDate(r("creTime")).AddDays(CInt(r("validDays"))) >= Today Then mItems.Add(New ESNotice With {.mRow = r})
        Next
        Return True
    End Function

    Public ReadOnly Property count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function item(ByVal index As Object) As ESNotice
        Return mItems(CInt(index) - 1)
    End Function
End Class
