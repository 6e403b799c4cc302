' Stand-in for the server product's ESWCom10 library: a user's grid style (DataGridStyle),
' kept by the server stand-in as one row a property.
Imports ESCommon

Partial Public Class DataGridStyle
    Private mState As CESType_ConnState
    Protected mProps As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Protected mErrNumber As String = "0"
    Protected mErrDesc As String = ""

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    ''' <summary>Loads the user's saved style; properties never saved read as "" or 0.</summary>
    Public Function ReturnValue() As Boolean
        mProps.Clear()
        For Each r As DataRow In Store.Query("select prop, val from gridStyles where userId = @p0", mState.userId).Rows
            mProps(CStr(r("prop"))) = If(TypeOf r("val") Is DBNull, "", CStr(r("val")))
        Next
        Return True
    End Function

    Private Property S(ByVal name As String) As String
        Get
            Dim v As String = Nothing
            If mProps.TryGetValue(name, v) Then Return v
            Return ""
        End Get
        Set(ByVal value As String)
            mProps(name) = value
        End Set
    End Property

    Private Property N(ByVal name As String) As Integer
        Get
            Dim v As String = S(name)
            If IsNumeric(v) Then Return CInt(v)
            Return 0
        End Get
        Set(ByVal value As Integer)
            mProps(name) = CStr(value)
        End Set
    End Property

    Public ReadOnly Property errNumber() As String
        Get
            Return mErrNumber
        End Get
    End Property

    Public ReadOnly Property errDesc() As String
        Get
            Return mErrDesc
        End Get
    End Property

    Public Property Titbackcolor() As String
        Get
            Return S("Titbackcolor")
        End Get
        Set(ByVal value As String)
            S("Titbackcolor") = value
        End Set
    End Property
    Public Property TitFontcolor() As String
        Get
            Return S("TitFontcolor")
        End Get
        Set(ByVal value As String)
            S("TitFontcolor") = value
        End Set
    End Property
    Public Property TitFontname() As String
        Get
            Return S("TitFontname")
        End Get
        Set(ByVal value As String)
            S("TitFontname") = value
        End Set
    End Property
    Public Property TitFontsize() As Integer
        Get
            Return N("TitFontsize")
        End Get
        Set(ByVal value As Integer)
            N("TitFontsize") = value
        End Set
    End Property
    Public Property TitHeight() As Integer
        Get
            Return N("TitHeight")
        End Get
        Set(ByVal value As Integer)
            N("TitHeight") = value
        End Set
    End Property
    Public Property TitBold() As Integer
        Get
            Return N("TitBold")
        End Get
        Set(ByVal value As Integer)
            N("TitBold") = value
        End Set
    End Property
    Public Property TitItalic() As Integer
        Get
            Return N("TitItalic")
        End Get
        Set(ByVal value As Integer)
            N("TitItalic") = value
        End Set
    End Property
    Public Property TitOverline() As Integer
        Get
            Return N("TitOverline")
        End Get
        Set(ByVal value As Integer)
            N("TitOverline") = value
        End Set
    End Property
    Public Property TitUnderline() As Integer
        Get
            Return N("TitUnderline")
        End Get
        Set(ByVal value As Integer)
            N("TitUnderline") = value
        End Set
    End Property
    Public Property TitStrikeout() As Integer
        Get
            Return N("TitStrikeout")
        End Get
        Set(ByVal value As Integer)
            N("TitStrikeout") = value
        End Set
    End Property
    Public Property TitClrj() As Integer
        Get
            Return N("TitClrj")
        End Get
        Set(ByVal value As Integer)
            N("TitClrj") = value
        End Set
    End Property
    Public Property CInBackcolor() As String
        Get
            Return S("CInBackcolor")
        End Get
        Set(ByVal value As String)
            S("CInBackcolor") = value
        End Set
    End Property
    Public Property CInFontcolor() As String
        Get
            Return S("CInFontcolor")
        End Get
        Set(ByVal value As String)
            S("CInFontcolor") = value
        End Set
    End Property
    Public Property CInFontname() As String
        Get
            Return S("CInFontname")
        End Get
        Set(ByVal value As String)
            S("CInFontname") = value
        End Set
    End Property
    Public Property CInFontsize() As Integer
        Get
            Return N("CInFontsize")
        End Get
        Set(ByVal value As Integer)
            N("CInFontsize") = value
        End Set
    End Property
    Public Property CInHeight() As Integer
        Get
            Return N("CInHeight")
        End Get
        Set(ByVal value As Integer)
            N("CInHeight") = value
        End Set
    End Property
    Public Property CInBold() As Integer
        Get
            Return N("CInBold")
        End Get
        Set(ByVal value As Integer)
            N("CInBold") = value
        End Set
    End Property
    Public Property CInItalic() As Integer
        Get
            Return N("CInItalic")
        End Get
        Set(ByVal value As Integer)
            N("CInItalic") = value
        End Set
    End Property
    Public Property CInOverline() As Integer
        Get
            Return N("CInOverline")
        End Get
        Set(ByVal value As Integer)
            N("CInOverline") = value
        End Set
    End Property
    Public Property CInUnderline() As Integer
        Get
            Return N("CInUnderline")
        End Get
        Set(ByVal value As Integer)
            N("CInUnderline") = value
        End Set
    End Property
    Public Property CInStrikeout() As Integer
        Get
            Return N("CInStrikeout")
        End Get
        Set(ByVal value As Integer)
            N("CInStrikeout") = value
        End Set
    End Property
    Public Property CInClrj() As Integer
        Get
            Return N("CInClrj")
        End Get
        Set(ByVal value As Integer)
            N("CInClrj") = value
        End Set
    End Property
    Public Property CInWidthFlag() As Integer
        Get
            Return N("CInWidthFlag")
        End Get
        Set(ByVal value As Integer)
            N("CInWidthFlag") = value
        End Set
    End Property
    Public Property CInSelect() As String
        Get
            Return S("CInSelect")
        End Get
        Set(ByVal value As String)
            S("CInSelect") = value
        End Set
    End Property
    Public Property CInOver() As String
        Get
            Return S("CInOver")
        End Get
        Set(ByVal value As String)
            S("CInOver") = value
        End Set
    End Property
    Public Property CInTurnOne() As String
        Get
            Return S("CInTurnOne")
        End Get
        Set(ByVal value As String)
            S("CInTurnOne") = value
        End Set
    End Property
    Public Property CInTurnTwo() As String
        Get
            Return S("CInTurnTwo")
        End Get
        Set(ByVal value As String)
            S("CInTurnTwo") = value
        End Set
    End Property
    Public Property CInStyleFlag() As Integer
        Get
            Return N("CInStyleFlag")
        End Get
        Set(ByVal value As Integer)
            N("CInStyleFlag") = value
        End Set
    End Property
    Public Property CInRowNum() As Integer
        Get
            Return N("CInRowNum")
        End Get
        Set(ByVal value As Integer)
            N("CInRowNum") = value
        End Set
    End Property
End Class

Partial Public Class DataGridStyleClass
    Inherits DataGridStyle
End Class
