''' <summary>
''' Exposes a COM-visible object under fixed class, interface and events ids that connects to a
''' server and opens a new case from a card template. Calls run in order: conn fills the shared
''' connection state through ESSa10.ESAgent and creates the local database, then NewCase reconnects
''' through ESCore.ESM when the database name changes, builds a WebBook, copies its table
''' definitions to the local store and saves the case. conn and NewCase clear the last error on
''' entry and report failure by returning False, storing a number and text that callers read back
''' through errNumber and errDesc.
''' </summary>
<ComClass(ESWebBook.ClassId, ESWebBook.InterfaceId, ESWebBook.EventsId)> _
Public Class ESWebBook

    Private _errNumber As Integer
    Private _errDesc As String
    ''' <summary>
    ''' Filled by conn and reused by NewCase; connInfo is a Structure, so this field holds its own
    ''' copy.
    ''' </summary>
    Dim thisConn As connInfo
    Dim m_oBook As WebBook

#Region "向IE暴露的接口"
    Public Const ClassId As String = "A84271BA-84F7-471C-BF60-2DA7B0AAEC18"
    Public Const InterfaceId As String = "E32E9BA4-D99C-49BD-8939-9535E8CBE729"
    Public Const EventsId As String = "DC2CD103-8307-4BC7-960A-0EDD464FFE4D"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' 获取上一个发生的错误的错误编号; 无错误时，值为0
    ''' </summary>
    Public Function errNumber() As Integer
        Return _errNumber
    End Function
    ''' <summary>
    ''' 获取上一个发生的错误的描述
    ''' </summary>
    Public Function errDesc() As String
        Return _errDesc
    End Function
    ''' <summary>
    ''' Called at the start of each operation so errNumber reads 0 after a success.
    ''' </summary>
    Private Sub ResetErr_()
        _errNumber = 0
        _errDesc = ""
    End Sub

    ''' <summary>
    ''' 将错误编号，描述压入错误栈
    ''' </summary>
    ''' <param name="num"></param>
    ''' <param name="desc"></param>
    ''' <remarks></remarks>
    Private Sub pushErr_(ByVal num As Integer, ByVal desc As String)
        ' Only the latest error is kept; each push overwrites the previous number and text.
        _errNumber = num
        _errDesc = desc
    End Sub

    ''' <summary>
    ''' 登录到服务器
    ''' </summary>
    ''' <param name="server"></param>
    ''' <param name="port"></param>
    ''' <returns></returns>
    Public Function conn(ByVal server As String, ByVal port As Integer) As Boolean

        ResetErr_()
        Dim ag As ESSa10.ESAgent = New ESSa10.ESAgent
        Try
            '开始连接数据库
            thisConn.m_state = ag.getConnState(server, port)
            ' Runs only after getConnState succeeds; a failure in either call is caught below and
            ' makes conn return False.
            localDB.NewDB(thisConn, "")
            Return True
        Catch ex1 As Runtime.InteropServices.COMException
            ' COM errors keep their HRESULT as the number and name the failing method in the text;
            ' other exceptions are recorded as -64.
            Me.pushErr_(ex1.ErrorCode, ex1.TargetSite.DeclaringType.FullName & "." & ex1.TargetSite.Name & ": " & ex1.Message)
            Return False
        Catch ex As Exception
            pushErr_(-64, ex.Message)
            Return False

        Finally
            ag = Nothing
        End Try
    End Function

    ''' <summary>
    ''' 新案件
    ''' </summary>
    ''' <param name="db">显示新案件的目标数据库</param>
    ''' <param name="rtId">卡片模板编号</param>
    ''' <param name="userId">用户编号</param>
    ''' <param name="initData">用于初始化的脚本</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NewCase(ByVal db As String, ByVal rtId As String, ByVal userId As Integer, Optional ByVal initData As String = "") As Boolean
        ResetErr_()
        Dim esM As ESCore.ESM = New ESCore.ESM

        Try

            '判断是否是，新数据库
            If (thisConn.m_state.db <> db) Then
                ' A changed database name triggers a new server connection and new local tables;
                ' the same name reuses what exists.
                thisConn.m_state.db = db
                '连接服务器
                Call esM.connect(thisConn.m_state, thisConn.conn)
                '创建本地临时表
                Call esM.CreateLocalTabs()

            End If
            m_oBook = New WebBook(thisConn, thisConn.conn)
            Dim newBookProp As BookProp = New BookProp(False, rtId, "", "")
            Dim transPara As Hashtable
            '将透过的数据序列化 ，放到bookProp里面
            If initData.Length > 0 Then
                transPara = New Hashtable
                MakeTransPara_(transPara, initData)
                ' hasTransData is set only when the init XML produced at least one entry; without
                ' initData, transPara stays Nothing when passed to NewBook.
                newBookProp.hasTransData = (transPara.Count > 0)
            End If
            Dim aWB As BaseBook = m_oBook.NewBook(newBookProp, userId, , , transPara)
            If m_oBook.errNumber <> 0 Then
                ' Err.Raise throws, which hands the book's error to the catch blocks below; they
                ' record it and return False.
                Err.Raise(m_oBook.errNumber, , m_oBook.errDesc)
                Return False
            End If
            '将表的定义信息保存到了本地临时表中
            If Not aWB.xl_2_localDb = True Then Throw New Exception(aWB.ErrDescription)
            ' The save runs on a fresh connection made after the definitions are copied.
            Call esM.connect(thisConn.m_state, thisConn.conn)

            Dim sPara As String
            Dim sResult As String
            ' Saves with the key values the new book now carries; a False result becomes an
            ' exception carrying esM's error.
            If Not esM.CaseSave(aWB.BookProp.kk, aWB.BookProp.RtId, aWB.BookProp.RcId, aWB.BookProp.IsNew, aWB.BookProp.WiId, aWB.BookProp.wftId, aWB.BookProp.wftName, False, userId, sPara, , sResult) Then
                Err.Raise(esM.errNumber, , esM.errDescription)
                Return False
            End If
        Catch excep As Runtime.InteropServices.COMException
            Me.pushErr_(excep.ErrorCode, excep.TargetSite.DeclaringType.FullName & "." & excep.TargetSite.Name & ": " & excep.Message)
            Return False
        Catch ex As Exception
            ' Non-COM failures in NewCase are recorded as -124, just as conn uses -64.
            pushErr_(-124, ex.Message)
            Return False
        Finally
            esM = Nothing
        End Try

        Return True


    End Function

    ''' <summary>
    ''' 用傳入的脚本解析成一個HashTable
    ''' </summary>
    ''' <param name="TransPara"></param>
    ''' <param name="data"></param>
    ''' <remarks></remarks>
    Private Sub MakeTransPara_(ByRef TransPara As Hashtable, ByVal data As String)
        ' Walks three levels below the root, and each third-level element adds its "v" attribute
        ' to the list stored under its "i" attribute. Repeated ids collect several values: i="5"
        ' v="a" and i="5" v="b" give key "5" with [a, b].
        If (data Is Nothing) OrElse (data.Length = 0) Then Exit Sub
        Dim xDoc As New System.Xml.XmlDocument()
        ' With no resolver, external entities and DTDs are not fetched during parsing.
        xDoc.XmlResolver = Nothing
        xDoc.LoadXml(data)
        Dim root As System.Xml.XmlElement = xDoc.DocumentElement
        Dim xe1, xe2, xe3 As System.Xml.XmlElement
        ' For Each casts every child to XmlElement, so text or comment nodes at these levels raise
        ' an InvalidCastException.
        For Each xe1 In root
            For Each xe2 In xe1.ChildNodes
                For Each xe3 In xe2.ChildNodes
                    Dim sI As String
                    Dim sV As String
                    sI = xe3.GetAttribute("i")
                    sV = xe3.GetAttribute("v")
                    Dim a As ArrayList
                    If TransPara.ContainsKey(sI) Then
                        a = TransPara.Item(sI)
                    Else
                        a = New ArrayList
                        TransPara.Add(sI, a)
                    End If
                    a.Add(sV)
                Next
            Next
        Next
    End Sub

End Class
