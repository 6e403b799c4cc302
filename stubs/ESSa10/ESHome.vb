' Stand-in for ESSa10.ESHome: the company profile and sign-in options kept by the server stand-in.
' Values set on the object are written by Save.
Imports ESCommon

Partial Public Class ESHome
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private ReadOnly mSet As New Dictionary(Of String, Object)

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Private Property Value(ByVal name As String) As Object
        Get
            If mSet.ContainsKey(name) Then Return mSet(name)
            Return Store.Scalar("select " & name & " from home where id = 1")
        End Get
        Set(ByVal v As Object)
            mSet(name) = v
        End Set
    End Property

    Public Property acctDay() As Integer
        Get
            Return CInt(Value("acctDay"))
        End Get
        Set(ByVal v As Integer)
            Value("acctDay") = v
        End Set
    End Property

    Public Property acctTime() As Integer
        Get
            Return CInt(Value("acctTime"))
        End Get
        Set(ByVal v As Integer)
            Value("acctTime") = v
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return CStr(Value("CompanyName"))
        End Get
        Set(ByVal v As String)
            Value("CompanyName") = v
        End Set
    End Property

    Public Property Address() As String
        Get
            Return CStr(Value("Address"))
        End Get
        Set(ByVal v As String)
            Value("Address") = v
        End Set
    End Property

    Public Property Zip() As String
        Get
            Return CStr(Value("Zip"))
        End Get
        Set(ByVal v As String)
            Value("Zip") = v
        End Set
    End Property

    Public Property Tel() As String
        Get
            Return CStr(Value("Tel"))
        End Get
        Set(ByVal v As String)
            Value("Tel") = v
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return CStr(Value("Fax"))
        End Get
        Set(ByVal v As String)
            Value("Fax") = v
        End Set
    End Property

    Public Property Email() As String
        Get
            Return CStr(Value("Email"))
        End Get
        Set(ByVal v As String)
            Value("Email") = v
        End Set
    End Property

    Public Property WebUrl() As String
        Get
            Return CStr(Value("WebUrl"))
        End Get
        Set(ByVal v As String)
            Value("WebUrl") = v
        End Set
    End Property

    Public Property BankName() As String
        Get
            Return CStr(Value("BankName"))
        End Get
        Set(ByVal v As String)
            Value("BankName") = v
        End Set
    End Property

    Public Property BankAccount() As String
        Get
            Return CStr(Value("BankAccount"))
        End Get
        Set(ByVal v As String)
            Value("BankAccount") = v
        End Set
    End Property

    Public Property TaxNo() As String
        Get
            Return CStr(Value("TaxNo"))
        End Get
        Set(ByVal v As String)
            Value("TaxNo") = v
        End Set
    End Property

    Public Property jPerson() As String
        Get
            Return CStr(Value("jPerson"))
        End Get
        Set(ByVal v As String)
            Value("jPerson") = v
        End Set
    End Property

    Public ReadOnly Property AllowOuter() As Boolean
        Get
            Return CInt(Value("AllowOuter")) <> 0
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

    Public Function Save() As Boolean
        For Each kv As KeyValuePair(Of String, Object) In mSet
            Store.Exec("update home set " & kv.Key & " = @p0 where id = 1", kv.Value)
        Next
        mSet.Clear()
        Return True
    End Function
End Class

Partial Public Class ESHomeClass
    Inherits ESHome
End Class
