' Stand-in for ESWCom10's links to other sites (ESOuterLinks, ESOuterLink, ESOuterLinkAcl),
' read from the server stand-in's store.
Imports ESCommon

''' <summary>A role that may see a link.</summary>
Public Structure CESType_OuterLinkAci
    Public roleId As String
End Structure

''' <summary>The roles that may see a link, 1-based.</summary>
Partial Public Class ESOuterLinkAcl
    Friend mItems As New List(Of CESType_OuterLinkAci)

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function Item(ByVal i As Integer) As CESType_OuterLinkAci
        Return mItems(i - 1)
    End Function
End Class

Partial Public Class ESOuterLinkAclClass
    Inherits ESOuterLinkAcl
End Class

Partial Public Class ESOuterLink
    Friend mRow As DataRow
    Friend mAcl As New ESOuterLinkAcl

    Public ReadOnly Property name() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property

    Public ReadOnly Property url() As String
        Get
            Return CStr(mRow("url"))
        End Get
    End Property

    ''' <summary>Parameters added to the url: "name|value" pairs joined by "||".</summary>
    Public ReadOnly Property Paras() As String
        Get
            Return CStr(mRow("paras"))
        End Get
    End Property

    ''' <summary>The folders the link is listed in, joined by commas.</summary>
    Public ReadOnly Property ClassFullName() As String
        Get
            Return CStr(mRow("classFullName"))
        End Get
    End Property

    Public ReadOnly Property ifShow() As Boolean
        Get
            Return CInt(mRow("ifShow")) <> 0
        End Get
    End Property

    ''' <summary>The link opens in a new window.</summary>
    Public ReadOnly Property ifOpen() As Boolean
        Get
            Return CInt(mRow("ifOpen")) <> 0
        End Get
    End Property

    Public ReadOnly Property Acl() As ESOuterLinkAcl
        Get
            Return mAcl
        End Get
    End Property
End Class

Partial Public Class ESOuterLinkClass
    Inherits ESOuterLink
End Class

''' <summary>All links to other sites, 1-based.</summary>
Partial Public Class ESOuterLinks
    Private mState As CESType_ConnState
    Private mItems As New List(Of ESOuterLink)

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Public ReadOnly Property GetAll() As Boolean
        Get
            mItems.Clear()
            For Each r As DataRow In Store.Query("select * from outerLinks order by id").Rows
                Dim l As New ESOuterLink With {.mRow = r}
                For Each a As DataRow In Store.Query("select roleId from outerLinkAcl where linkId = @p0 order by roleId", r("id")).Rows
                    l.mAcl.mItems.Add(New CESType_OuterLinkAci With {.roleId = CStr(a(0))})
                Next
                mItems.Add(l)
            Next
            Return True
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function Item(ByVal i As Integer) As ESOuterLink
        Return mItems(i - 1)
    End Function

    Public ReadOnly Property errNumber() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property errDescription() As String
        Get
            Return ""
        End Get
    End Property
End Class
