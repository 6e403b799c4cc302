' On init, restores the session's bookDatas table and fills five labels from the resource manager.
' On the first load, it either reports an expired session or copies the connection's user id and
' session id into hidden fields for the client.
Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Appfunc_saveByXl
  Inherits ESWeb10.ESBasePage

#Region " Web 窗体设计器生成的代码 "

  Private thisBookData As BookData
  Dim mhBookDatas As Hashtable

  Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    ' "Is Nothing <> True" means the session holds a value; otherwise mhBookDatas stays Nothing.
    If Session("bookDatas") Is Nothing <> True Then
      mhBookDatas = CType(Session("bookDatas"), Hashtable)
    End If

    l1.Text = mRm.GetString("S00190")
    l2.Text = mRm.GetString("S00191")
    l3.Text = mRm.GetString("S00192")
    l4.Text = mRm.GetString("S00193")
    l5.Text = mRm.GetString("S00194")
  End Sub

  Private Sub Page_Load( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MyBase.Load

    If Not IsPostBack Then
      If Session("conn") Is Nothing Then
        errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
        Me.Page.DataBind()
      Else
        Me.txtUserId.Value = CStr(thisConn.m_state.userId)
        Me.txtConnId.Value = CStr(thisConn.m_state.sesId)
        Me.Page.DataBind()
      End If
    End If
  End Sub
#End Region
End Class
