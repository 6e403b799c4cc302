' Loads one company's profile and financial settings from an ESHome object into the form's inputs
' and writes them back on submit. Page_Load first checks for a session connection. On the first
' request it fills the two dropdowns in InitData and only then copies stored values in ShowInfo,
' because the selected indexes set there refer to the items InitData adds. btnOk_Click runs Valid,
' copies every input into a fresh ESHome and calls Save, then shows either the object's error
' details or a success alert.
Option Strict Off
Imports ESCOre
Public Class GlobalInfo
    Inherits ESBasePage
    Protected WithEvents tdTab1 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdTab2 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents t As System.Web.UI.HtmlControls.HtmlTable
    '基本资料
    Protected WithEvents txtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAddress As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCode As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFax As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtEmail As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtWeb As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tab1 As System.Web.UI.HtmlControls.HtmlGenericControl
    '财务信息
    Protected WithEvents txtBank As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBankAccount As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtTax As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selDay As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents selTime As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtJPerson As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tab2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnOk As System.Web.UI.WebControls.Button

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With no connection in the session nothing can be loaded or saved, so the page reports
        ' the timeout and hides the save button so that btnOk_Click cannot be triggered.
        If Session("conn") Is Nothing Then 'SessionTimeOut
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Me.DataBind()
            btnOk.Visible = False
        Else
            ' Dropdown items and field values are filled only on the first request; on a postback
            ' the posted values must stay as they are so btnOk_Click reads what the user entered.
            If Not Page.IsPostBack Then

                If Not mRm Is Nothing Then
                    Page.DataBind()
                End If

                InitData()
                ShowInfo()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The day list holds 1 to 30 and the hour list holds 0 to 23, so a day's index is one less
    ''' than the day and an hour's index equals the hour.
    ''' </summary>
    Private Sub InitData()
        '网站需求改变
        tab2.Style.Add("display", "none")
        For i As Integer = 1 To 30
            selDay.Items.Add(i)
        Next
        For i As Integer = 0 To 23
            selTime.Items.Add(i)
        Next
        selDay.SelectedIndex = 0
        selTime.SelectedIndex = 0
    End Sub
    Private Sub ShowInfo()
        Dim h As New ESSa10.ESHome
        h.conn(thisConn.m_state)
        With h
            .conn(thisConn.m_state)
            txtName.Value = .CompanyName
            txtAddress.Value = .Address
            txtCode.Value = .Zip
            txtPhone.Value = .Tel
            txtFax.Value = .Fax
            txtEmail.Value = .Email
            txtWeb.Value = .WebUrl
            txtBank.Value = .BankName
            txtBankAccount.Value = .BankAccount
            txtTax.Value = .TaxNo
            txtJPerson.Value = .jPerson
            '网站需求改变
            selDay.SelectedIndex = IIf(.acctDay = 0, 0, .acctDay - 1)
            selTime.SelectedIndex = .acctTime
        End With
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If Not Valid() Then Exit Sub
        Dim h As New ESSa10.ESHome
        With h
            .conn(thisConn.m_state)
            .CompanyName = txtName.Value
            .Address = txtAddress.Value
            .Zip = txtCode.Value
            .Tel = txtPhone.Value
            .Fax = txtFax.Value
            .Email = txtEmail.Value
            .WebUrl = txtWeb.Value
            .BankName = txtBank.Value
            .BankAccount = txtBankAccount.Value
            .TaxNo = txtTax.Value
            .jPerson = txtJPerson.Value
            '网站需求改变
            .acctDay = selDay.SelectedIndex + 1
            .acctTime = selTime.SelectedIndex
            If .Save = False Then
                errWindow.errDebug(Me, .errNumber, .errDescription, True)
            Else
                Response.Write("<script>alert('" & mRm.GetString("S00146") & "');</script>")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Only the bank account is checked: an empty value passes, and a non-empty value such as
    ''' "12A4" fails because it is not numeric.
    ''' </summary>
    Private Function Valid() As Boolean
        '验证银行帐号
        If txtBankAccount.Value <> "" And Not IsNumeric(txtBankAccount.Value) Then
            errWindow.errDebug(Me, 651, mRm.GetString("S00651"), True)
            Return False
        End If
        Return True
    End Function

End Class
