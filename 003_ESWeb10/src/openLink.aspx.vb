' Resolves a link clicked in a book sheet, or a given work item or case id, into a page to open,
' then server-transfers to that page. For a sheet link it finds the link field by fld and builds a
' parameter table from the clicked row and column. It then either builds an external URL or asks
' ESM for the linked record and opens it editable or read-only. Every failure path ends at lerr.
Imports System
Imports System.Runtime
Imports System.Collections

Imports System.Data
Imports System.Data.SqlClient

Imports ESCore
Imports System.Xml
Imports System.Math

Partial Public Class openLink
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Dim thisBookData As BookData
    Dim thisBook As BookProp
    Dim thisBookKey As String
    Dim mhBookDatas As Hashtable
    ''' <summary>
    ''' Root of the decrypted book template. GetVal reads field positions from it, so it must be set
    ''' before the parameter loop.
    ''' </summary>
    Dim moTpRoot As XmlElement

    Protected Sub Page_Init1(sender As Object, e As System.EventArgs) Handles Me.Init
        ' Runs in Init so that the session table of open books is ready when Page_Load looks up
        ' the book key.
        mhBookDatas = CType(Me.Session("bookDatas"), Hashtable)
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim fldId As Long = CLng(Request.QueryString.Item("fld"))

        Dim Sheet As ESxlTable
        Dim Fld As ESxlField
        Dim v As Boolean
        Dim url As String = ""

        Dim oParas As Object
        Dim nUpper As Integer
        Dim i As Integer
        Dim j As Integer
        Dim fldCode As Long
        Dim arrV As Object(,)

        If Me.Session.Item("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            GoTo lerr
        End If

        If Me.Request.QueryString.Item("id") Is Nothing Then
            thisBookKey = Request.QueryString.Item("k")
            Me.thisBookData = CType(Me.mhBookDatas.Item(thisBookKey), BookData)
            Me.thisBook = Me.thisBookData.thisBook

            '----- join Arrv Value(select value from dropdown fld) to session
            If Not Request.QueryString.Item("v") Is Nothing Then
                ' A non-empty v value is URL-decoded and merged into the session copy of the book
                ' before any cell value is read. Merge errors are ignored, and the link still
                ' opens.
                Dim Valuestr As String
                Valuestr = Request.QueryString("v")
                If Valuestr.Length > 0 Then
                    Try
                        Valuestr = Server.UrlDecode(Valuestr)
                        inc.mainfunc.joinClnArrvToSession(Valuestr, Page, thisBookKey, False)
                    Catch ex As Exception

                    End Try
                End If
            End If



            If fldId <= 0 Then
                GoTo lerr
            End If

            '获取传递的字段

            Dim rowid As String
            Dim colid As String

            rowid = Me.Request.QueryString.Item("r")
            colid = Me.Request.QueryString.Item("c")


            ' Both r and c must be numeric. Only then does control jump to goon; otherwise an
            ' error is reported and the window is closed.
            If rowid Is Nothing OrElse Not IsNumeric(rowid) Then
            ElseIf colid Is Nothing OrElse Not IsNumeric(colid) Then
            Else
                GoTo goon
            End If

            errWindow.errDebug(Me, 3859, "未指定链接位置。", True)
            GoTo lerr

goon:


            '开始

            Dim linkVal As String = ""

            Dim m_esC As New ESM
            m_esC.connect(thisConn.m_state, thisConn.conn, True)

            Dim openTp As New XmlDocument
            openTp.LoadXml(PubWeb.Decrypt(Me.thisBookData.TpXml))
            Me.moTpRoot = openTp.DocumentElement


            If Not Me.getFldObj(Sheet, Fld, fldId) Then
                GoTo lerr
            End If

            ' linkPara is a comma list of entries such as "cust=12:1:0". Each entry holds a
            ' parameter name before "=", a field code, and two optional flags after ":".
            oParas = Split(CType(Fld, ESxlField).linkPara, ",")
            If Not IsArray(oParas) Then
                errWindow.errDebug(Me, 112, "链接参数无效。", True)
                GoTo lerr
            End If

            Dim rt As String
            rt = CType(Fld, ESxlField).linkRtId

            nUpper = UBound(oParas)
            ' Splitting an empty linkPara yields one empty entry. nUpper is therefore set to -1 to
            ' mean no parameters, and the loop below does not run.
            If nUpper = 0 Then
                If oParas(0).length = 0 Then
                    nUpper = -1
                End If
            End If

            j = 0
            ' Each parameter column of arrV holds a name in row 0, a base type in row 1, a cell
            ' value in row 2, and flags in rows 3 and 4; row 5 is read by GetTransPara. After the
            ' loop, j is the last stored column, or -1 when none was stored.
            ReDim arrV(5, nUpper)
            j = -1

            Dim m_arr As Object
            For i = 0 To nUpper
                m_arr = Split(CStr(oParas(i)), ":")
                Dim narr As Object = Split(CStr(m_arr(0)), "=")
                fldCode = CLng(narr(1))
                ' Codes with no matching field in the sheet are skipped, so j can end below nUpper
                ' and only columns 0 to j are filled.
                Dim hField As ESxlField = Sheet.Fields.item("F" & fldCode)
                If Not hField Is Nothing Then
                    'Store para.
                    j += 1
                    arrV(0, j) = narr(0)
                    arrV(1, j) = CType(hField, ESxlField).BaseType
                    arrV(2, j) = Me.GetVal(hField, CType(Sheet, ESxlTable).style, CLng(rowid), CLng(colid))
                    ' "cust=12:1:0" stores the flags "1" and "0". "cust=12" takes them from
                    ' linkEditMode: 1 and 0 below esLink_OpenRcForEditWithSubsNotAuthrize,
                    ' otherwise 0 and 1.
                    If UBound(m_arr) > 0 Then
                        arrV(3, j) = m_arr(1)
                        arrV(4, j) = m_arr(2)
                    Else
                        ' use Fld's linkEditMode.
                        If CType(Fld, ESxlField).linkEditMode < CInt(Enum_LinkEdit.esLink_OpenRcForEditWithSubsNotAuthrize) Then
                            arrV(3, j) = 1
                            arrV(4, j) = 0
                        Else
                            arrV(3, j) = 0
                            arrV(4, j) = 1
                        End If

                    End If
                End If
            Next

            ' URL links skip the record lookup. With names a and b the result is
            ' linkUrl?a=v1&b=v2, with URL-encoded values, and it is handed to openLinkBlank.aspx.
            If CType(Fld, ESxlField).linkType = CInt(Enum_LinkType.esLinkToUrl) Then
                url = CType(Fld, ESxlField).linkUrl
                If j >= 0 Then
                    url = url & "?"
                End If
                For i = 0 To j
                    url = url & IIf(i > 0, "&", "") & arrV(0, i) & "=" & Server.UrlEncode(arrV(2, i))
                Next

                Server.Transfer("openLinkBlank.aspx?newUrl=" & Server.UrlEncode(url))
                Exit Sub
            End If

            Dim bOpenReadonly As Boolean
            Dim rcId As String = ""
            v = m_esC.GetLinkCaseRcId(linkVal, arrV, j, CType(Fld, ESxlField).linkRtId, rcId, bOpenReadonly, CType(Fld, ESxlField).linkEditMode)

            If Not v Then
                errWindow.errDebug(Me, 112, m_esC.errDescription, True)
                GoTo lerr
            End If
            ' An empty rcId with linkEditMode below 2 closes the window. With a higher mode the
            ' link opens a new record instead.
            If Len(rcId) = 0 And CType(Fld, ESxlField).linkEditMode < 2 Then
                GoTo lerr
            End If

            Dim ro As Boolean = False

            ' The record opens read-only when the lookup says so, when the field asks for it, or
            ' when the user lacks write permission on rt. This chooses flag R with isReadOnly 1
            ' instead of B with 0.
            If bOpenReadonly OrElse CType(Fld, ESxlField).linkEditMode = CInt(Enum_LinkEdit.esLink_OpenReadonly) Then
                ro = True
            Else
                If Not m_esC.GetTmpAcl_withUser(rt, thisConn.m_state.userId, Enum_TmpAcl.esAcl_Write) Then
                    ro = True
                End If
            End If

            Dim sFlag As String
            Dim nReadOnly As Integer

            If Not ro Then
                sFlag = "B"
                nReadOnly = 0
            Else
                sFlag = "R"
                nReadOnly = 1
            End If

            If Not rcId = "" Then
                url = String.Format("../Appfunc/main.aspx?repref={0}&rcId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&isLink=1", rt, rcId, sFlag, nReadOnly)
            Else
                '----- 传递数据到新建的mainDoc页面上打开 --
                Dim bhasTransData As Boolean = Me.GetTransPara(arrV)
                ' For a new record, column values are passed through Session TransPara, and
                ' hasTransData tells the target page whether any were stored.
                url = String.Format("../Appfunc/main.aspx?repref={0}&rcId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&isLink=1&hasTransData={4}", rt, "", "B", 0, IIf(bhasTransData, 1, 0))
            End If

        Else
            Dim strWiId As String = Request.QueryString.Item("id")

            If String.IsNullOrEmpty(strWiId) Then
                GoTo lerr
            End If


            Dim wiId As String = ""

            ' The id is read as "caseId:workItemId". A non-empty second part opens that work item;
            ' otherwise the first part is taken as a case id.
            Dim arr() As String = strWiId.Split(CChar(":"))
            If arr.Length = 0 Then
                GoTo lerr
            End If

            If arr(1).Length > 0 Then
                wiId = arr(1)

                Dim objWi As ESWorkItem

                objWi = New ESWorkItem
                objWi.connect(thisConn.m_state)
                objWi.GetOne(wiId)
                Dim rt As String = objWi.rtId
                Dim rcId As String = objWi.RcId

                Session("dowi") = True
                url = String.Format("../Appfunc/main.aspx?repref={0}&wiId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&rcid={4}", rt, wiId, "B", 0, rcId)

            Else
                Dim esCase As ESRepCase
                esCase = New ESRepCase
                esCase.connect(thisConn.m_state)
                Dim rt As String
                wiId = arr(0)
                ' When the case is not found, url stays empty and the check below closes the
                ' window.
                If esCase.GetOne(wiId) Then
                    If String.IsNullOrEmpty(esCase.rtId) Then
                        GoTo lerr
                    End If
                    rt = esCase.rtId
                    url = String.Format("../Appfunc/main.aspx?repref={0}&rcId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&isLink=1", rt, wiId, "B", 0)
                End If
                esCase = Nothing
            End If
        End If

        If String.IsNullOrEmpty(url) Then
            GoTo lerr
        End If

        Server.Transfer(url)
        Exit Sub

lerr:
        ' Writes script that closes the current browser window instead of showing an error page.
        Me.Response.Write("<script>window.opener=null;window.close()</script>")
    End Sub
    '----- 增加获取传递到上打开的表单的参数
    Private Function GetTransPara(ByRef arrPara As Array) As Boolean
        ' Collects the row-2 values of columns whose row-4 flag equals 1 and groups them by their
        ' row-5 key. The groups are stored in Session TransPara only when at least one exists.
        Dim hsTreansPara As New Hashtable
        Dim arrPara2 As ArrayList
        For jj As Integer = 0 To arrPara.GetLength(1) - 1
            If arrPara(4, jj) = 1 Then
                If hsTreansPara.ContainsKey(arrPara(5, jj)) Then
                    arrPara2 = CType(hsTreansPara(arrPara(5, jj)), ArrayList)
                Else
                    arrPara2 = New ArrayList
                    hsTreansPara.Add(arrPara(5, jj), arrPara2)
                End If
                arrPara2.Add(arrPara(2, jj))
            End If
        Next
        If hsTreansPara.Count > 0 Then
            Me.Session("TransPara") = hsTreansPara
        End If
        Return hsTreansPara.Count > 0
    End Function

    Private Function getFldObj(ByRef t As ESxlTable, ByRef f As ESxlField, ByVal fldId As Long) As Boolean
        ' Loads every table of the book's template and scans their fields in order. The first
        ' field whose Id equals fldId is left in t and f by reference. If none matches, error 112
        ' is reported and False is returned.
        Dim hsts As New ESxlTables
        Dim found As Boolean
        Dim i As Integer
        Dim j As Integer

        hsts.connect(thisConn.m_state, thisConn.conn)

        If Not hsts.GetAll(thisBook.RtId, thisConn.conn) Then
            errWindow.errDebug(Me, 108, hsts.errDescription, True)
            Return False
        End If

        found = False
        For i = 1 To hsts.Count
            t = hsts.item(i)
            For j = 1 To t.Fields.Count
                f = t.Fields.item(j)
                If f.Id = fldId Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                Exit For
            End If
        Next

        If Not found Then
            errWindow.errDebug(Me, 112, "链接字段无效。", True)
        End If

        Return found

    End Function

    Public Function GetVal(ByRef f As ESxlField, ByVal style As CESEnum_TabStyle, ByVal r As Long, ByVal c As Long) As Object
        Dim i As Integer
        i = f.SheetId - 1
        Dim rw As Long, cl As Long
        Dim rElem As XmlElement
        rw = r : cl = c

        ' Finds the field's position element in the template by its id. A field absent from the
        ' template yields VariantType.Empty.
        rElem = CType(moTpRoot.SelectSingleNode("ts/t/f[@i=" & f.Id & "]"), XmlElement)

        If rElem Is Nothing Then
            Return VariantType.Empty
        End If

        ' The table style decides which coordinates the template fixes. Column-oriented uses both
        ' r1 and c1, cross-sheet fixes the column, row-oriented fixes the row, and single-row
        ' keeps the clicked r and c.
        If style = CESEnum_TabStyle.esTbStyle_ColOriented Then
            rw = CLng(rElem.GetAttribute("r1"))
            cl = CLng(rElem.GetAttribute("c1"))
        ElseIf style = CESEnum_TabStyle.esTbStyle_CrossSheet Then
            cl = CLng(rElem.GetAttribute("c1"))
        ElseIf style = CESEnum_TabStyle.esTbStyle_RowOriented Then
            rw = CLng(rElem.GetAttribute("r1"))
        ElseIf style = CESEnum_TabStyle.esTbStyle_SingleRow Then
        End If
        ' The stored cell is indexed by 0-based sheet index (SheetId minus 1), row and column, and
        ' its value sits under key v.
        Return thisBookData.ArrV(i)(rw)(cl).item("v")

    End Function


End Class
