Option Strict Off
Imports System.Web.UI

Partial Public Class main_left_me
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    '用户自己设置菜单

    Dim KeyNameStyle As inc.esKeyNameForGet
    ''' <summary>
    ''' Binds data only on the first request, then stops without building a menu when the session
    ''' has no connection or its connection reports workByReplacer; otherwise it loads the current
    ''' user to decide which entries to show.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not (IsPostBack) Then
            If Not (mRm Is Nothing) Then Page.DataBind()
        End If
        If Session("conn") Is Nothing OrElse Session("conn").workByReplacer Then
            Exit Sub
        End If
        Session("target") = "main"

        Dim sa As New ESSa10.ESUser
        sa.conn(thisConn.m_state)
        sa.GetOne(1, thisConn.m_state.userId)

        ' Each column is one menu entry: row 0 holds the text, row 1 a second string and row 2 the
        ' target page. There is one column when noAgent is true and two when it is false, so
        ' menuCount always ends on the last column.
        Dim strmenu(3, If(sa.noAgent, 0, 1)) As String
        Dim menuCount As Integer = -1

        menuCount += 1
        strmenu(0, menuCount) = mRm.GetString("S00012")
        strmenu(1, menuCount) = mRm.GetString("S00044")
        strmenu(2, menuCount) = "../sa/chgpwd.aspx"

        If Not sa.noAgent Then
            menuCount += 1
            strmenu(0, menuCount) = mRm.GetString("S00576")
            strmenu(1, menuCount) = mRm.GetString("S00576")
            strmenu(2, menuCount) = "../Sa/AgentSet.aspx"
        End If


        Dim oMenu As New Menu
        oMenu.ShowTree(Me, strmenu, 0)
        oMenu = Nothing
    End Sub
End Class
