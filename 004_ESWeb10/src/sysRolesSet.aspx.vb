''' <summary>
''' The roles of the administration menu. Each opens SysRole.aspx (edit) and sysRoleUser.aspx (members)
''' in the frame below; they call setRoleAfter and AfterRoleUser here, which read the list again.
''' </summary>
Public Class sysRolesSet
    Inherits ESBasePage
    Protected WithEvents grd As System.Web.UI.WebControls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        Dim con As New ESSa10.ESRoles
        Dim dt As New DataTable
        Dim i As Integer
        Dim q As String
        dt.Columns.Add("name") : dt.Columns.Add("desc") : dt.Columns.Add("editUrl") : dt.Columns.Add("userUrl")
        con.conn(thisConn.m_state)
        If Not con.GetAll(False) Then
            errWindow.errDebug(Me, con.errNumber, con.errDescription, True)
            Exit Sub
        End If
        For i = 1 To con.Count
            With con.Item(i)
                q = "?roleId=" & .Id & "&roleName=" & Server.UrlEncode(.Name)
                dt.Rows.Add(.Name, .description, "SysRole.aspx" & q, "sysRoleUser.aspx" & q & "&builtIn=" & IIf(.BuiltIn, 1, 0))
            End With
        Next
        grd.DataSource = New DataView(dt)
        grd.DataBind()
    End Sub
End Class
