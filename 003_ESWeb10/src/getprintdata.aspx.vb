Imports System
Imports System.Collections
Imports System.Data
Imports System.Web

Imports ESWeb10.inc
Imports privoTiaWeb10

Public Class getPrintData
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The error state starts as errNum -1 and "error", and whichever branch fails overwrites it.
    ''' </summary>
    Private mbHasError As Boolean = False
    Private miErrNum As Integer = -1
    Private msErrMsg As String = "error"

    Dim mArrV As ArrayList
    Private thisBookData As BookData
    Private thisBookKey As String
    Private mhBookDatas As Hashtable

    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Init runs before Load, so the session's book table is in place when Page_Load looks up
        ' the key.
        mhBookDatas = CType(Session("bookDatas"), Hashtable)
    End Sub


    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sTp As String
        Dim sRc As String
        Dim sPrint As String
        ' Without a session connection the reply carries CESF_NOT_LOGIN and S00272.
        If CType(Session("conn"), Object) Is Nothing Then
            mbHasError = True
            miErrNum = CESEnum_File.CESF_NOT_LOGIN
            msErrMsg = mRm.GetString("S00272") 'CESSTR_NOT_LOGIN
        Else
            Try
                ' Query parameter k selects the book. The posted data is merged into its session
                ' copy before the XML is built.
                thisBookKey = CType(Request.QueryString("k"), String)
                thisBookData = CType(mhBookDatas.Item(thisBookKey), BookData)
                Dim obj As New BaseBook(thisConn, mhBookDatas.Item(thisBookKey))
                Dim t_ As String
                t_ = CStr(request.form("data"))
                mArrV = joinClnArrvToSession(t_, page, thisBookKey)
                
                Dim tmp As String = Request.Form("options")
                ' Only the part before the first "|" counts, and only when the pipe is not the
                ' first character.
                If tmp.indexof("|") > 0 Then
                    tmp = tmp.Split("|"c)(0)
                End If

                Dim iSheetNo As Integer = -1
                ' When the third comma-separated option is 1, output is limited to the active
                ' sheet, whose posted zero-based index becomes one-based; for example,
                ' activesheet=2 gives iSheetNo 3. Otherwise -1 is passed.
                If CDbl(tmp.Split(","c)(2)) = 1 Then
                    iSheetNo = CInt(CDbl(Request.Form("activesheet")) + 1)
                End If

                Dim sRetXml As String
                sRetXml = obj.makeRcXml(obj.moTpRoot, False, False, False, mbHasError, , , , iSheetNo, mRm)
                Dim oCal10 As New ESCal10.Calculator

                ' The template XML, the generated XML and the decrypted print properties are each
                ' re-encrypted by EncryptMessage with the same key string before being sent.
                sTp = oCal10.EncryptMessage(obj.moTpRoot.OuterXml, "CUST_PUB_KEY_PLACEHOLDER")
                sRc = oCal10.EncryptMessage(sRetXml, "CUST_PUB_KEY_PLACEHOLDER")
                sPrint = PubWeb.Decrypt(thisBookData.printProp)
                sPrint = oCal10.EncryptMessage(sPrint, "CUST_PUB_KEY_PLACEHOLDER")
                oCal10 = Nothing
            Catch ex As Exception
                mbHasError = True
                miErrNum = CESEnum_SystemError.CESR_file_save_err
                msErrMsg = ex.Message
            End Try
        End If

        Dim sOutMsg As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim userState As New Hashtable
        ' On success the reply carries tp, rc and prop; on failure it carries errNum and errMsg
        ' instead.
        userState.Add("isOk", Not mbHasError)
        If mbHasError = True Then
            userState.Add("errNum", miErrNum)
            userState.Add("errMsg", msErrMsg)
        Else
            userState.Add("tp", sTp)
            userState.Add("rc", sRc)
            userState.Add("prop", sPrint)
        End If
        sOutMsg = publicCls.toJson(userState)
        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
        Response.Write(sOutMsg)
        Response.Flush()
        Response.Close()
        Return
    End Sub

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
