Imports System.Xml
Imports System.Data
Imports System.Collections

Imports privoTiaWeb10

''' <summary>
''' Loads posted sheet data into a book, runs the not-null check and replies with JSON that lists
''' the offending cells for each sheet.
''' </summary>
Public Class RequestUrl_verify
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' This errNum is used for the not-logged-in and exception replies; validation failures report
    ''' -1 instead.
    ''' </summary>
    Const ExceptionErrNo As Integer = -2
    Private moBaseBook As BaseBook
    Private msReturn As String = ""

    Private thisBookData As BookData
    Private thisBookKey As String
    Private mhBookDatas As Hashtable

    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Init runs before Load, so the session's book table is available when Page_Load looks up
        ' key k.
        mhBookDatas = CType(Session("bookDatas"), Hashtable)
    End Sub


    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim userState As New Hashtable
        Dim sOutMsg As String = "{isOk:false,errNum:" & ExceptionErrNo.ToString & ",errMsg:'error'}"
        If (CType(Session("conn"), Object) Is Nothing) = True Then
            userState.Add("isOk", False)
            userState.Add("errNum", ExceptionErrNo)
            userState.Add("errMsg", mRm.GetString("S00272"))
            sOutMsg = publicCls.toJson(userState)
            Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
            Response.Write(sOutMsg)
            Response.Flush()
            Response.Close()
            Exit Sub
        End If

        thisBookKey = CType(Request.QueryString("k"), String)
        Dim bHasErrSheet As Boolean = False
        Dim iErrSheetNo As Integer = -1
        Dim iErrNum As Integer = -1
        Dim sErrMsg As String = "error"
        Dim arrErrSpec As New ArrayList
        Dim bDoValidNotNull_ As Boolean = True
        Dim bDoValidRange As Boolean = True
        Dim bNotNullOk As Boolean

        Try
            moBaseBook = New BaseBook(thisConn, mhBookDatas.Item(thisBookKey))

            ' The posted data is merged into the session copy for key k and becomes the book's
            ' value list.
            moBaseBook.moArrV = inc.mainfunc.joinClnArrvToSession(CStr(Request.Form("data")), page, thisBookKey)

            ' verify=false turns off both checks. Only when verify is absent does verifynull=false
            ' turn off the not-null check on its own.
            If CType(Request.Form("verify"), Object) Is Nothing = False Then
                If Request.Form("verify") = "false" Then
                    bDoValidNotNull_ = False
                    bDoValidRange = False
                End If
            Else
                If CType(Request.Form("verifynull"), Object) Is Nothing = False Then
                    If Request.Form("verifynull") = "false" Then : bDoValidNotNull_ = False : End If
                End If

            End If

            ' The data must be copied to the local database before validation. A False result
            ' becomes an exception, so the catch block reports ErrDescription.
            If moBaseBook.xl_2_localDb() = False Then Throw New Exception(moBaseBook.ErrDescription)
            If bDoValidNotNull_ = True Then
                ' The return value reports whether the check itself ran. bNotNullOk, iErrSheetNo
                ' and arrErrSpec carry what the validation found.
                If moBaseBook.ValidNotNull_(bNotNullOk, iErrSheetNo, arrErrSpec) = False Then Throw New Exception(moBaseBook.ErrDescription)
                If bNotNullOk = False Then bHasErrSheet = True
            End If

            ' isOk is false only when empty required cells were found. The reply then adds the
            ' sheet number, the raw spec list, errNum -1 and an HTML message.
            userState.Add("isOk", Not bHasErrSheet)
            If bHasErrSheet = True Then
                userState.Add("errSheetNo", iErrSheetNo)
                userState.Add("errSpec", arrErrSpec)
                userState.Add("errNum", iErrNum)
                sErrMsg = makeErrMsg(arrErrSpec)
                userState.Add("errMsg", sErrMsg)
            End If
            sOutMsg = publicCls.toJson(userState)
        Catch ex As Exception
            ' This JSON is built by hand, with the message passed through toJSON_execTranslate
            ' inside double quotes.
            sOutMsg = "{isOk:false,errNum:" & ExceptionErrNo.ToString & ",errMsg:""" & publicCls.toJSON_execTranslate(ex.Message) & """}"
        Finally
            ' The reply is written here in both the success and the exception path.
            Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
            Response.Write(sOutMsg)
            Response.Flush()
            Response.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Nothing gives "error", and any non-ArrayList gives an empty string. Each entry is a
    ''' Hashtable: one with key pp adds a text line. Otherwise t is a zero-based sheet index, err is
    ''' one of "*", "#" or "d", and r and c locate a cell.
    ''' </summary>
    Private Function makeErrMsg(ByVal arrErrSpec As Object) As String
        If arrErrSpec Is Nothing Then Return "error"

        Dim sMsg As String = ""
        If arrErrSpec.GetType.Name.ToLower <> "arraylist" Then Return sMsg
        Dim e As System.Collections.IEnumerator

        Dim sPP As String = ""
        Dim sPPone As String = ""
        e = arrErrSpec.GetEnumerator()

        Dim ht As Hashtable
        Dim hDeal As New Hashtable
        Dim hErrSp As Hashtable
        Dim iT As Integer
        While e.MoveNext()
            ht = CType(e.Current, Hashtable)
            iT = CType(ht.Item("t"), Integer)
            If ht.ContainsKey("pp") = True Then
                sPPone = CType(ht.Item("pp"), String)
                ' Wrapping both sides in CRLF matches whole lines only, so pp text repeated across
                ' entries appears once; for example, "X" twice yields just "X" followed by CRLF.
                If (vbCrLf & sPP).IndexOf(vbCrLf & sPPone & vbCrLf) < 0 Then
                    sPP = sPP & sPPone & vbCrLf
                Else
                    Continue While
                End If
                Continue While
            End If
            ' Each sheet gets one bucket holding comma-prefixed cell lists for the three error
            ' kinds.
            If hDeal.ContainsKey(iT.ToString) = True Then
                hErrSp = CType(hDeal.Item(iT.ToString), Hashtable)
            Else
                hErrSp = New Hashtable
                hErrSp.Add("*", "")
                hErrSp.Add("#", "")
                hErrSp.Add("d", "")
                hDeal.Add(iT.ToString, hErrSp)
            End If

            ' PubWeb.CellCombiner combines row and column into one cell text, which is appended
            ' after a comma. Substring(1) drops the leading comma later.
            hErrSp.Item(ht.Item("err")) = hErrSp.Item(ht.Item("err")) & "," & PubWeb.CellCombiner(CType(ht.Item("r"), Long), CType(ht.Item("c"), Long))
        End While

        If sPP <> "" Then sMsg = vbCrLf & Space(2) & sPP & vbCrLf

        ' Hashtable enumeration order is unspecified, so the sheets may be listed in any order.
        e = hDeal.GetEnumerator
        Dim oEntry As Object
        Dim oBk As XmlElement = CType(moBaseBook.moTpRoot.SelectSingleNode("WebContent/bk"), XmlElement)
        Dim oShRc As XmlElement
        While e.MoveNext()
            oEntry = e.Current
            ' sh elements are numbered from 1, hence t + 1; the sheet name is read from attribute
            ' n.
            oShRc = CType(oBk.SelectSingleNode("sh[@i=" & CStr(CInt(oEntry.key) + 1) & "]"), XmlElement)
            sMsg = sMsg & vbCrLf & Space(2) & publicCls.rmFunc1(mRm.GetString("S00414"), oShRc.GetAttribute("n")) & vbCrLf
            hErrSp = CType(oEntry.value, Hashtable)
            If hErrSp.Item("*") <> "" Then
                ' For example, a bucket ",x,y" prints "x,y" followed by the S00415 text, indented
                ' six spaces.
                sMsg = sMsg & Space(6) & hErrSp.Item("*").Substring(1) & Space(1) & mRm.GetString("S00415") & vbCrLf
            End If
            If hErrSp.Item("#") <> "" Then
                sMsg = sMsg & Space(6) & hErrSp.Item("#").Substring(1) & Space(1) & mRm.GetString("S00416") & vbCrLf
            End If
            If hErrSp.Item("d") <> "" Then
                sMsg = sMsg & Space(6) & hErrSp.Item("d").Substring(1) & Space(1) & mRm.GetString("S00417") & vbCrLf
            End If
        End While

        ' Encoding the HTML first, then turning CRLF into <br> and spaces into &nbsp;, keeps the
        ' line breaks and indentation when the text is shown as HTML.
        Return System.Web.HttpUtility.HtmlEncode(sMsg).Replace(vbCrLf, "<br>").Replace(" ", "&nbsp;")


    End Function

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
End Class
