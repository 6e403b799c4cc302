Imports System.Collections.Generic
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Web.UI
Imports System.Xml

Namespace ESWeb10.inc
Public Module mainfunc
    ''' <summary>
    ''' Returns the first value stored under "xh-id", or an empty string when the key is absent.
    ''' </summary>
    Function getXHID(ByVal coll As NameValueCollection) As String
        Dim XHID As String = If(coll.GetValues("xh-id") Is Nothing, "", coll.GetValues("xh-id")(0).ToString)
        Return XHID
    End Function

    ''' <summary>
    ''' Looks up the book under bookKey in the session's "bookDatas" table and throws the S00643
    ''' resource message when it is missing, including when the session has no table yet. Empty
    ''' params returns the stored ArrV unchanged; otherwise the cell edits are applied to it and the
    ''' table is written back to the session.
    ''' </summary>
    Public Function joinClnArrvToSession(ByVal params As String, ByRef page As Page, ByVal bookKey As String, Optional ByVal paramsIsEncoded As Boolean = False) As ArrayList
        Dim bookDatas As Hashtable
        Dim thisBook As BookData
        Dim ret As ArrayList
        If page.Session("bookDatas") IsNot Nothing Then
            bookDatas = page.Session("bookDatas")
        Else
            bookDatas = New Hashtable
        End If
        If Not bookDatas.ContainsKey(bookKey) Then
            Throw New Exception(Resources.res.S00643)
        End If
        thisBook = bookDatas(bookKey)
        If params Is Nothing OrElse params.Length = 0 Then
            ret = thisBook.ArrV
        Else
            ret = joinClnArrV(thisBook.ArrV, params, paramsIsEncoded, page)
            bookDatas(bookKey) = thisBook
            page.Session("bookDatas") = bookDatas
        End If
        Return ret
    End Function

    ''' <summary>
    ''' params is a JSON list of cell edits. In each, t, r and c address arrV(t)(r)(c) directly, v
    ''' is the new value, and txt and src are optional. The cell tables are changed in place and the
    ''' same arrV is returned, while arrFill receives the parsed list. URL decoding happens only
    ''' when paramsIsEncoded is set and a page is given.
    ''' </summary>
    Public Function joinClnArrV(ByRef arrV As ArrayList, ByVal params As String, Optional ByVal paramsIsEncoded As Boolean = False, Optional ByVal page As Page = Nothing, Optional ByRef arrFill As ArrayList = Nothing,Optional ByVal getTxt as Boolean = False,optional byval oBaseBook as BaseBook = nothing) As ArrayList
        Dim mhash, oCell As Hashtable
        Dim r, c As Long
        Dim tab As Integer
        Dim v As String

        If params Is Nothing OrElse params.Length = 0 Then
            Return arrV
        End If

        If paramsIsEncoded Then
            If page IsNot Nothing Then
                params = page.Server.UrlDecode(params)
            End If
        End If
        arrFill = publicCls.JSONto(params)
        If arrFill.Count = 0 Then
            Return arrV
        End If

        Dim myEnum As IEnumerator = arrFill.GetEnumerator()
        Dim txt As String = ""
        While myEnum.MoveNext()
            mhash = myEnum.Current
            tab = CInt(mhash("t"))
            r = CLng(mhash("r"))
            c = CLng(mhash("c"))
            v = CStr(mhash("v"))

            oCell = arrV(tab)(r)(c)

            oCell("v") = v
            ' A supplied txt wins. Otherwise, when getTxt is set, the display text is produced
            ' from v with the cell's "fid" format through oBaseBook, so oBaseBook must be given in
            ' that case.
            If mhash.ContainsKey("txt") Then
                oCell("txt") = mhash("txt")
            elseif getTxt then
                txt = ""
                oBaseBook.moFormat.getValByStyle(getProp(oCell, "fid", ""), v, txt)
                oCell("txt") = txt
            End If

            ' src is appended only when the new value is non-empty.
            If mhash.ContainsKey("src") Then
                If v <> "" Then appendProp(oCell, "src", mhash("src"))
            End If
        End While
        Return arrV
    End Function

    ''' <summary>
    ''' Maps each ops element's sn attribute to the inner texts of its child elements, in order;
    ''' when several ops share an sn, only the first is kept.
    ''' </summary>
    Public Function getOpsHash(ByVal rcRoot As XmlElement) As Hashtable
        Dim retHash As New Hashtable
        Dim oOps As XmlNodeList = rcRoot.GetElementsByTagName("ops")
        If oOps Is Nothing Then Return retHash
        For Each oOp As XmlElement In oOps
            Dim sn As String = oOp.GetAttribute("sn")
            If Not retHash.ContainsKey(sn) Then
                Dim arr As New ArrayList
                For Each oSC As XmlElement In oOp.ChildNodes()
                    arr.Add(oSC.InnerText)
                Next
                retHash.Add(sn, arr)
            End If
        Next
        Return retHash
    End Function

End Module
End Namespace
