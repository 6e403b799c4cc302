' Stand-in for ESCore.ESNotice read by itself (GetOne), with its content and days still valid.
Imports ESCommon

Partial Public Class ESNotice
    Private mState As CESType_ConnState

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>Finds a notice by id (mode 1).</summary>
    Public Function GetOne(ByVal mode As Integer, ByVal id As String) As Boolean
        Dim t As DataTable = Store.Query("select * from notices where id = @p0", id)
        If t.Rows.Count = 0 Then Return False
        mRow = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property content() As String
        Get
            Return If(TypeOf mRow("content") Is DBNull, "", CStr(mRow("content")))
        End Get
    End Property

    ''' <summary>Days left before the notice expires; negative once expired.</summary>
    Public ReadOnly Property ValidDates() As Integer
        Get
            Return CInt((CreTime.Date.AddDays(CInt(mRow("validDays"))) - Today).TotalDays)
        End Get
    End Property
End Class
