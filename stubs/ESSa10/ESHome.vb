' Stand-in for ESSa10.ESHome: the company profile and sign-in options kept by the server stand-in.
Imports ESCommon

Partial Public Class ESHome
    Private mState As CESType_ConnState

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Private Function Value(ByVal name As String) As Object
        Return Store.Scalar("select " & name & " from home where id = 1")
    End Function

    Public ReadOnly Property acctDay() As Integer
        Get
            Return CInt(Value("acctDay"))
        End Get
    End Property

    Public ReadOnly Property AutoRegUser() As Boolean
        Get
            Return CInt(Value("AutoRegUser")) <> 0
        End Get
    End Property

    Public ReadOnly Property useOTPAuth() As Boolean
        Get
            Return CInt(Value("useOTPAuth")) <> 0
        End Get
    End Property
End Class

Partial Public Class ESHomeClass
    Inherits ESHome
End Class
