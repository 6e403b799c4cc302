' Handles a posted change to one cell of a session-held book: it recalculates, applies rules,
' refreshes charts, conditional formats and data validations, then returns the changed values as
' JSON. Page_Init1 supplies the bookDatas table, or an empty one if the session has none.
' Page_Load wraps the entry for key k in a BaseBook, merges the posted data into it, and reads
' sheet, row and column from the form. The auto bit mask, or useBy=second, decides which stages
' run. Every exit, whether normal, by GoTo subExit or through an exception, passes through
' subExit, which saves the book back to session and writes the reply.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Web
Imports System.Text
Imports System.Web.UI
Imports System.Xml
Imports ESWeb10.inc
Public Class RequestUrl_requestCal
    Inherits ESWeb10.ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    Private msT As String
    Private miSh As Integer
    Private miR As Integer
    Private miC As Integer
    ''' <summary>
    ''' Set together with miErrNum and msErrMsg at each failure; subExit reports those two only when
    ''' this is True.
    ''' </summary>
    Private mbHasError As Boolean = False
    Private miErrNum As Integer = -1
    Private msErrMsg As String = "error"
    ''' <summary>
    ''' Passed to Rule_Apply; it becomes False only on a useBy=second request.
    ''' </summary>
    Private mbFirst As Boolean = True
    Private thisBookKey As String
    Private mhBookDatas As Hashtable
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If Not Me.Session("bookDatas") Is Nothing Then
            Me.mhBookDatas = CType(Me.Session("bookDatas"), Hashtable)
        Else
            Me.mhBookDatas = New Hashtable
        End If
    End Sub
    Private moBaseBook As BaseBook
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without a conn the book is never built, so subExit skips the save and reports error 64.
        If (Me.Session("conn") Is Nothing) Then
            mbHasError = True
            miErrNum = 64
            msErrMsg = mRm.GetString("S00272")
            GoTo subExit
        End If
        Dim lMyP As Boolean = False
        Dim lExpand As Boolean = False
        Dim arrCharts As New ArrayList
        Dim lcaUseBy As String = ""
        Dim getOps As Hashtable = Nothing

        Try
            Me.thisBookKey = Me.Request.QueryString("k")
            ' An unknown key gives the same error 64 as a missing conn.
            If Me.mhBookDatas.ContainsKey(Me.thisBookKey) = False Then
                mbHasError = True
                miErrNum = 64
                msErrMsg = mRm.GetString("S00272")
                GoTo subExit
            End If
            Me.moBaseBook = New BaseBook(Me.thisConn, Me.mhBookDatas(Me.thisBookKey), True)

            lcaUseBy = Me.Request.Form("useBy")
            Dim lCalc As Boolean = False
            Dim lExp As Boolean = False
            Dim lChart As Boolean = False
            Dim lConditionFmt As Boolean = False
            Dim lDataVals As Boolean = False

            Dim lcaData = Me.Request.Form("data")
            ' The posted data is merged through mainfunc.joinClnArrvToSession, and the result
            ' becomes the book's moArrV before any calculation runs.
            moBaseBook.moArrV = mainfunc.joinClnArrvToSession(lcaData, Me.Page, thisBookKey, False)

            ' useBy=second runs only the rule stage. Otherwise auto is a bit mask: 1 calculation,
            ' 2 rules, 4 charts for the cell, 8 conditional formats for the cell, 16 data
            ' validations; e.g. auto=5 runs calculation and the cell's charts only.
            If lcaUseBy = "second" Then
                Me.mbFirst = False
                lCalc = False
                lExp = True
            Else
                Dim lAuto As Integer = CInt(Me.Request.Form("auto"))
                lCalc = ((lAuto And 1) = 1)
                lExp = ((lAuto And 2) = 2)
                lChart = ((lAuto And 4) = 4)
                lConditionFmt = ((lAuto And 8) = 8)
                lDataVals = ((lAuto And 16) = 16)
            End If
            ' One is added to t so that it matches the sheet numbers used below, just as each
            ' ArrVResult row's t is raised by one; r and c are used unchanged.
            Me.miSh = CDbl(Me.Request.Form("t")) + 1
            Me.miR = CInt(Me.Request.Form("r"))
            Me.miC = CInt(Me.Request.Form("c"))

            If lCalc = True Then
                ' Asks the calculator which formula cells need calculating for this cell, filling
                ' mhFormulaCells; CalFormulas runs only when NeedCalFormulas reports some.
                moBaseBook.moCalculator.getNeedCalCellsByParam(Me.miSh, Me.miR, Me.miC, moBaseBook.mhFormulaCells)
                If moBaseBook.NeedCalFormulas Then
                    moBaseBook.CalFormulas()
                End If
            End If
            If lExp Then
                Dim rLocationRules As String = ""
                ' Finds the f node whose sh matches and whose r1..r2, c1..c2 box holds the cell,
                ' e.g. r1=2, r2=10 matches r=5. If no node matches, or the node has no rules, the
                ' request ends with no error and returns the current results.
                Dim xeS As XmlElement = moBaseBook.moTsNode.SelectSingleNode("t/f[@sh='" & Me.miSh & "' and @r1<=" & Me.miR & " and @r2>=" & Me.miR & " and @c1<=" & Me.miC & " and @c2>=" & Me.miC & "]")
                If xeS Is Nothing Then
                    GoTo subExit
                End If
                If Not xeS.Attributes.GetNamedItem("rules") Is Nothing Then
                    rLocationRules = xeS.GetAttribute("rules")
                End If
                If rLocationRules = "" Then
                    GoTo subExit
                End If
                Dim rules As New Rules

                ' Rule_Apply sets lMyP and lExpand through ByRef arguments; a False return copies
                ' its error code and text into the reply.
                If rules.Rule_Apply(lcaUseBy, rLocationRules, Nothing, thisConn, mRm, moBaseBook, lMyP, lExpand, Me.mbFirst, Me.miSh, Me.miR, Me.miC, -1, -1) = False Then
                    miErrNum = rules.errNumber
                    msErrMsg = rules.errDesc
                    mbHasError = True
                    GoTo subExit
                End If
                ' ops are loaded only when the rules set lMyP without asking for expansion, and
                ' are then sent under ops.
                If lExpand = False And lMyP = True Then
                    getOps = localDB.getOpsHash(thisConn.conn, moBaseBook.BookProp.kk)
                End If

            End If
            ' An expansion reply carries only expand, plus postback for useBy=second, so the
            ' chart, format and validation stages are skipped.
            If lExpand Then
                GoTo subExit
            End If
            Dim lXtp As XmlElement = Me.moBaseBook.moTpRoot.GetElementsByTagName("charts").Item(0)
            Dim chartDone As New Hashtable
            Dim chartIdxs As Integer = 0
            If Not lXtp Is Nothing Then
                chartIdxs = lXtp.ChildNodes.Count
            End If
            ' First, charts whose type-0 items cover any cell in ArrVResult are redrawn. chartDone
            ' keeps each chart number once, so a chart hit by many cells is set only once, and
            ' both loops stop when every child of charts has been handled.
            If Me.moBaseBook.ArrVResult.Count > 0 And chartDone.Count < chartIdxs Then
                For Each lRow As Object In Me.moBaseBook.ArrVResult
                    Dim lT As Integer = CInt(lRow("t") + 1)
                    Dim lR As Integer = CInt(lRow("r"))
                    Dim lC As Integer = CInt(lRow("c"))
                    For Each lXeC As XmlElement In lXtp.SelectNodes("chart[descendant::item[@type=0 and @sheet=" & lT & " and @r1<=" & lR & " and @r2>=" & lR & " and @c1<=" & lC & " and @c2>=" & lC & "]]")
                        Dim lChtNo As String = lXeC.GetAttribute("no")
                        If chartDone.ContainsKey(lChtNo) Then
                        Else
                            chartDone.Add(lChtNo, lChtNo)
                            If chartCLs.setChart(lXeC, Me.moBaseBook.ArrV) Then
                                ' Only charts for which setChart returns True are named in the
                                ' reply, as chartImg<sheet>_<no>.
                                arrCharts.Add("chartImg" + lXeC.GetAttribute("sheet") + "_" + lXeC.GetAttribute("no"))
                            End If
                            If chartDone.Count >= chartIdxs Then
                                Exit For
                            End If
                        End If
                    Next
                    If chartDone.Count >= chartIdxs Then
                        Exit For
                    End If
                Next
            End If
            ' Then, with bit 4, charts covering the posted cell itself are set if they were not
            ' handled already.
            If lChart = True And chartDone.Count < chartIdxs Then
                For Each lXeC As XmlElement In lXtp.SelectNodes("chart[descendant::item[@type=0 and @sheet=" & Me.miSh & " and @r1<=" & Me.miR & " and @r2>=" & Me.miR & " and @c1<=" & Me.miC & " and @c2>=" & Me.miC & "]]")
                    Dim lChtNo As String = lXeC.GetAttribute("no")
                    If chartDone.ContainsKey(lChtNo) Then
                    Else
                        chartDone.Add(lChtNo, lChtNo)
                        If chartCLs.setChart(lXeC, Me.moBaseBook.ArrV) Then
                            arrCharts.Add("chartImg" + lXeC.GetAttribute("sheet") + "_" + lXeC.GetAttribute("no"))
                        End If
                    End If
                Next
            End If
            ' Conditional formats are gathered for every cell in ArrVResult and, with bit 8, for
            ' the posted cell, into one table, which is then applied once to mhResult.
            Dim conditionFmtsBySelf As New Hashtable
            Dim lConditionFmts As XmlElement = Me.moBaseBook.moFcsAllRoot
            If lConditionFmts Is Nothing OrElse lConditionFmts.ChildNodes.Count = 0 Then
            Else
                If Me.moBaseBook.ArrVResult.Count > 0 Then
                    For Each lRow As Object In Me.moBaseBook.ArrVResult
                        Dim lT As Integer = CInt(lRow("t") + 1)
                        Dim lR As Integer = CInt(lRow("r"))
                        Dim lC As Integer = CInt(lRow("c"))
                        moBaseBook.moCalculator.getFmtConditionByParam(lConditionFmts, lT, lR, lC, conditionFmtsBySelf)
                    Next
                End If
                If lConditionFmt = True Then
                    moBaseBook.moCalculator.getFmtConditionByParam(lConditionFmts, Me.miSh, Me.miR, Me.miC, conditionFmtsBySelf)
                End If
                If conditionFmtsBySelf.Count > 0 Then
                    moBaseBook.moCalculator.appFmtCondition(conditionFmtsBySelf, moBaseBook.mhResult)
                End If
            End If
            Dim lDataValsRoot As XmlElement = Me.moBaseBook.moDvsAllRoot
            Dim dataValidationsBySelf As New Hashtable
            ' Without validations the request ends here normally; validations are applied to
            ' mhResult only when bit 16 is set.
            If lDataValsRoot Is Nothing OrElse lDataValsRoot.ChildNodes.Count = 0 Then
                GoTo subExit
            End If
            If lDataVals = True Then
                moBaseBook.moCalculator.getDataValidationByParam(lDataValsRoot, Me.miSh, Me.miR, Me.miC, dataValidationsBySelf)
                If dataValidationsBySelf.Count > 0 Then
                    moBaseBook.moCalculator.appDataValidation(dataValidationsBySelf, moBaseBook.mhResult)
                End If
            End If
        Catch exp2 As Exception
            ' Any exception in the stages becomes error 239 with its message.
            mbHasError = True
            miErrNum = 239
            msErrMsg = exp2.Message
        End Try
subExit:
        ' Runs on every exit; the early ones (no session, unknown key) have no book to save.
        If moBaseBook IsNot Nothing Then publicCls.SaveBookToSession(Me, moBaseBook)
        ' The reply holds errNum/errMsg on failure, expand on expansion, and otherwise res from
        ' ArrVResult, plus ops and charts when present; the initial string is replaced by the
        ' toJson output before it is written.
        Dim lcaJsReturn As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim result As New Hashtable
        result.Add("isOk", Not mbHasError)
        If mbHasError Then
            result.Add("errNum", miErrNum)
            result.Add("errMsg", msErrMsg)
        ElseIf lExpand = True Then
            result.Add("expand", True)
            If lcaUseBy = "second" Then result.Add("postback", True)
        Else
            result.Add("res", moBaseBook.ArrVResult)
            If lMyP = True Then
                result.Add("ops", getOps)
            End If
            If arrCharts.Count > 0 Then
                result.Add("charts", arrCharts)
            End If
        End If
        lcaJsReturn = publicCls.toJson(result, False)

        ' The xh-id header comes from mainfunc.getXHID applied to the request headers and is sent
        ' back with the reply.
        Me.Response.AppendHeader("xh-id", mainfunc.getXHID(Me.Request.Headers))
        Me.Response.Write(lcaJsReturn)
        Me.Response.Flush()
        Me.Response.Close()
    End Sub
End Class
