Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web
Imports System.Xml
Public Class RequestUrl_applyRules
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Sheet token posted as "t"; the sheet number is taken from its characters after the fourth.
    ''' </summary>
    Private msT As String
    Private miSh As Integer
    Private miR As Integer
    Private miC As Integer
    ''' <summary>
    ''' Book being edited, rebuilt on each request from session data and saved back to the session
    ''' at ERP.
    ''' </summary>
    Private moBaseBook As BaseBook
    Private mbHasError As Boolean = False
    ''' <summary>
    ''' Error state reported in the JSON reply. The defaults are only sent if something sets
    ''' mbHasError without setting these.
    ''' </summary>
    Private miErrNum As Integer = -1
    Private msErrMsg As String = "error"
    Private thisBookKey As String
    ''' <summary>
    ''' Session hashtable of book data keyed by book key. It is read in Init so it is ready before
    ''' Load runs.
    ''' </summary>
    Private mhBookDatas As Hashtable

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        mhBookDatas = Session("bookDatas")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a session connection nothing can run, so the reply is error 60 and no book is
        ' built.
        If Session("conn") Is Nothing Then
            mbHasError = True
            miErrNum = 60
            msErrMsg = mRm.GetString("S00272")
            GoTo ERP
        End If

        Dim msJson As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim noRecalc As Boolean = False
        Dim expand As Boolean = False
        Dim ops As Hashtable
        Dim chartImgs As String = ""
        Dim arr As New ArrayList
        Dim debugStr As String = ""

        Try
            thisBookKey = Request.QueryString("k")
            ' The book is built from the session entry selected by query parameter "k".
            moBaseBook = New BaseBook(thisConn, mhBookDatas(thisBookKey), True)

            Dim data As String = Request.Form("data")
            ' Posted cell data is merged into the session values for this book before the rules
            ' see them.
            moBaseBook.moArrV = inc.mainfunc.joinClnArrvToSession(data, Me.Page, thisBookKey, False)
            msT = Request.Form("t")
            ' Worked example: t = "abcd0" gives Substring(4) = "0", so miSh = 1. A token of four
            ' characters or fewer throws, and the outer Catch reports it as error 239.
            miSh = CInt(CDbl(msT.Substring(4, msT.Length - 4)) + 1)
            miR = Request.Form("r")
            miC = Request.Form("c")

            Dim msRules As String = Request.Form("rules")
            Dim input As String = Request.Form("input")

            Dim objDoc As New System.Xml.XmlDocument
            Dim allInputVarsNode As XmlElement
            Dim splits, split_ As Object
            Dim splitsN, splitsC, splitsV As String

            Try
                ' The book's own rule-input tree is reused when it exists. Otherwise an empty
                ' element is used, so every input lookup below finds nothing.
                If Not moBaseBook.moRulesInputsRoot Is Nothing Then
                    allInputVarsNode = moBaseBook.moRulesInputsRoot
                Else
                    allInputVarsNode = objDoc.CreateElement("allInputVars")
                End If

            Catch ex As Exception
                ' This path returns without reaching ERP, so no JSON is written and the book is
                ' not saved.
                errWindow.errDebug(Me, -1922, ex.Message, True)
                Return
            End Try

            ' Input is "id,name,value;id,name,value". An entry with fewer than three comma fields
            ' throws and becomes error 239. An empty value leaves the matching node unchanged.
            If input <> "" Then
                splits = Split(input, ";")
                For i As Integer = 0 To UBound(splits)
                    split_ = Split(splits(i), ",")
                    splitsN = split_(0)
                    splitsC = split_(1)
                    splitsV = split_(2)

                    If splitsV <> "" Then
                        Dim nameNode As XmlElement
                        ' Both values are quoted with XPathLiteral, so commas or quotes in them
                        ' cannot break the XPath expression.
                        nameNode = allInputVarsNode.SelectSingleNode("InputVars/InputVar[@name=" & publicCls.XPathLiteral(splitsC) & " and ../@id=" & publicCls.XPathLiteral(splitsN) & "]")
                        If Not nameNode Is Nothing Then
                            nameNode.InnerText = splitsV
                        End If
                    End If
                Next
            End If
            Dim rulesApply As New Rules

            ' noRecalc and expand are read afterwards to decide the shape of the reply.
            If Not rulesApply.Rule_Apply("manualApply", msRules, allInputVarsNode, thisConn, mRm, moBaseBook, noRecalc, expand, False, -1, -1, -1, -1, -1) Then
                miErrNum = rulesApply.errNumber
                msErrMsg = rulesApply.errDesc
                mbHasError = True
                GoTo ERP
            End If

            debugStr = moBaseBook.moDebug.Message

            ' The operations table is fetched only when the rules asked for no recalculation and
            ' no expansion. It is sent as "ops".
            If Not expand And noRecalc Then
                ops = localDB.getOpsHash(thisConn.conn, moBaseBook.BookProp.kk)
            End If

            ' An expand reply carries only the flag, so chart and format updates are skipped.
            If expand Then GoTo ERP

            Dim chartsNode As XmlElement
            chartsNode = CType(moBaseBook.moTpRoot.GetElementsByTagName("charts").Item(0), XmlElement)
            Dim hasAdded = New Hashtable
            Dim chartsCount As Integer = 0
            If Not chartsNode Is Nothing Then
                chartsCount = chartsNode.ChildNodes.Count
            End If
            Dim sh As Integer, r As Integer, c As Integer
            ' hasAdded is still empty here, so the second test only requires the template to have
            ' at least one chart.
            If moBaseBook.ArrVResult.Count > 0 And hasAdded.Count < chartsCount Then
                Dim arrV
                Dim theItem As Object
                Dim chartNodelist As XmlNodeList, chartNode As XmlElement, no As String
                For Each arrV In moBaseBook.ArrVResult
                    theItem = arrV
                    sh = theItem("t") + 1
                    r = theItem("r")
                    c = theItem("c")
                    ' Selects charts with a type-0 item whose range on this sheet (1-based)
                    ' contains the changed cell. For example, r=5, c=3 matches r1=2, r2=10, c1=1,
                    ' c2=4.
                    chartNodelist = chartsNode.SelectNodes("chart[descendant::item[@type=0 and @sheet=" & sh & " and @r1<=" & r & " and @r2>=" & r & " and @c1<=" & c & " and @c2>=" & c & "]]")
                    For Each chartNode In chartNodelist
                        no = chartNode.GetAttribute("no")
                        ' Each chart number is regenerated at most once. Both loops stop once
                        ' every chart has been handled.
                        If Not hasAdded.ContainsKey(no) Then
                            hasAdded.Add(no, no)
                            If chartCLs.setChart(chartNode, moBaseBook.ArrV) Then
                                ' Image ids take the form "chartImg<sheet>_<no>" and are added
                                ' only when setChart reports success.
                                arr.Add("chartImg" & chartNode.GetAttribute("sheet") & "_" & chartNode.GetAttribute("no"))
                            End If
                            If hasAdded.Count >= chartsCount Then Exit For
                        End If
                    Next
                    If hasAdded.Count >= chartsCount Then Exit For
                Next
            End If

            Dim fcsH As New Hashtable
            Dim theResultItem As Object
            Dim firstItemNode As XmlElement
            firstItemNode = moBaseBook.moFcsAllRoot

            If firstItemNode Is Nothing OrElse firstItemNode.ChildNodes.Count = 0 Then GoTo ERP
            If moBaseBook.ArrVResult.Count > 0 Then
                Dim resultArrV
                For Each resultArrV In moBaseBook.ArrVResult
                    theResultItem = resultArrV
                    sh = theResultItem("t") + 1
                    r = theResultItem("r")
                    c = theResultItem("c")
                    ' Formats for all changed cells are gathered into fcsH, then applied in one
                    ' pass to the result.
                    moBaseBook.moCalculator.getFmtConditionByParam(firstItemNode, sh, r, c, fcsH)
                Next
            End If
            If fcsH.Count > 0 Then
                moBaseBook.moCalculator.appFmtCondition(fcsH, moBaseBook.mhResult)
            End If

        Catch ex As Exception
            mbHasError = True
            miErrNum = 239
            msErrMsg = ex.Message
        End Try

' Every path that reaches ERP, including errors, saves the book back to the session if it was
' built.
ERP:    If moBaseBook IsNot Nothing Then publicCls.SaveBookToSession(Me, moBaseBook)
        Dim ht As New Hashtable
        ht.Add("isOk", Not mbHasError)
        If mbHasError Then
            ht.Add("errNum", miErrNum)
            ht.Add("errMsg", msErrMsg)
        Else
            If expand Then
                ht.Add("expand", True)
            Else
                ht.Add("res", moBaseBook.ArrVResult)
                If noRecalc Then ht.Add("ops", ops)
                If arr.Count > 0 Then ht.Add("charts", arr)
            End If
        End If
        ' debugStr is always sent. It stays empty if the rules never ran.
        ht.Add("debug", debugStr)
        msJson = publicCls.toJson(ht, False)
        ' The request's xh-id value is echoed so the client can match the reply to its request.
        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
        Response.Write(msJson)
        Response.Flush()
        Response.Close()

    End Sub

End Class
