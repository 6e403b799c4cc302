' Shows, in Grid, the input variables of one book's analysis, limited to the rules named in the
' query string. The page init takes the session's table of book data, and the first load picks the
' entry keyed by query value k. bindGrid then parses that entry's InputVars XML into a DataTable
' with one row per variable of each selected rule. When the XML cannot be parsed or no variable
' matches, doCancel sends a client script that shows the message and calls the client-side
' doCancel.
Imports System.Web
Imports System.Web.UI.WebControls
Imports alrelio.esclient10
Imports alrelio.esWeb10
Imports dhRichClient3
Imports System.Xml

Partial Public Class Appfunc_InputVar
    Inherits ESBasePage

    Private msInputVars, msSelInputs As String '系统中定义的全部输入变量及指定传入分析的输入变量
    Private thisBookData As BookData
    Private mhBookDatas As Hashtable

    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        mhBookDatas = Session("bookDatas")

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)           '3859 电话连接超时,系统已经会自动从新连接，请从新登陆！
                Exit Sub
            End If
            If Not IsPostBack Then
                ' The key is kept in ViewState so it stays with the page after the first request.
                ViewState("thisBookKey") = Request.QueryString("k")
            End If
            thisBookData = CType(mhBookDatas(ViewState("thisBookKey")), BookData)
            msInputVars = thisBookData.InputVars
            ' The list is wrapped in commas so bindGrid matches whole ids: sSelRules=3,12 gives
            ' ",3,12,", which contains ",12," but not ",1,". An empty list leaves "", so no rule
            ' matches and the grid is cancelled.
            If Request.QueryString("sSelRules") <> "" Then
                msSelInputs = "," & Request.QueryString("sSelRules") & ","
            Else
                msSelInputs = ""
            End If

            Call bindGrid()
        End If
    End Sub
    ''' <summary>绑定内容到Grid中 </summary>
    ''' <remarks>针对客户要求参照通用输入Grid，进行该Grid的编写</remarks>
    Public Sub bindGrid()
        Dim XDoc As XmlDocument, XE As XmlElement
        Dim XE1 As XmlElement
        Dim XE2 As XmlElement
        Dim DB As DataTable
        Dim DRow As DataRow
        Dim DColumn As DataColumn
        Dim strRuleId As String, strRuleName As String
        XDoc = New XmlDocument
        ' With no resolver the parser does not fetch external DTDs or entities referenced by the
        ' XML.
        XDoc.XmlResolver = Nothing
        Try
            XDoc.LoadXml(msInputVars)
            XE = XDoc.DocumentElement
        Catch ex As Exception
            doCancel(ex.Message)
            Exit Sub
        End Try
        '进行绑定处理
        DB = New DataTable
        '选择需要加入到Table中的元素
        '设定需要绑定的内容 对应Grid位置
        DColumn = New DataColumn("Id")
        DB.Columns.Add(DColumn)
        DColumn = New DataColumn("RuleName")
        DB.Columns.Add(DColumn)
        DColumn = New DataColumn("Name")
        DB.Columns.Add(DColumn)
        DColumn = New DataColumn("dataType")
        DB.Columns.Add(DColumn)
        DColumn = New DataColumn("val")
        DB.Columns.Add(DColumn)

        ' Each child of the root is a rule with id and rulename attributes. Each of its children
        ' becomes a row holding the variable's name, its bt attribute as the data type, and its
        ' text as the value.
        For Each XE1 In XE.ChildNodes
            strRuleId = XE1.GetAttribute("id")
            If msSelInputs.IndexOf("," & strRuleId & ",") >= 0 Then
                strRuleName = XE1.GetAttribute("rulename")

                For Each XE2 In XE1.ChildNodes
                    DRow = DB.NewRow
                    With DRow
                        ' These names differ in case from the columns added above; DataTable
                        ' resolves them case-insensitively when only one column matches.
                        .Item("id") = strRuleId
                        .Item("ruleName") = strRuleName
                        .Item("name") = XE2.GetAttribute("name")
                        .Item("dataType") = XE2.GetAttribute("bt")
                        .Item("val") = XE2.InnerText
                    End With
                    DB.Rows.Add(DRow)
                Next
            End If
        Next

        If DB.Rows.Count = 0 Then
            doCancel(mRm.GetString("S00189"))
            Exit Sub
        End If

        hidRecordCount.Value = DB.Rows.Count
        With Grid
            .HeaderStyle.BackColor = Drawing.Color.FromName(Application("thBgColor"))
            .DataSource = DB
            Try
                .DataBind()
            Catch ex As HttpException
                errWindow.errDebug(Me, ex.ErrorCode, ex.Message, True)
                .DataBind()
            End Try
        End With
    End Sub

    Public Sub doCancel(ByVal err As String)
        Dim lsErr As String

        err = PubWeb.instead(err, 2)
        lsErr = ""
        ' The generated VBScript shows a message box only when the text is non-empty, then always
        ' calls the client doCancel.
        lsErr = lsErr & "if """"<>""" & err & """ then msgbox """ & err & """" & vbCrLf
        lsErr = lsErr & "call doCancel " & vbCrLf
        errWindow.innerScript(Me, lsErr, "vbscript", "doCancel", False, 1)
    End Sub
End Class
