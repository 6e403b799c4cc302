Imports ESWeb10.inc

Imports dhRichClient3
Imports ESCommon

Imports Microsoft.Web.UI.WebControls

''' <summary>
''' Builds the pick-list tree shown for one spreadsheet field in a popup page. On load it reads the
''' workbook, tree name, field id, current value and cell row and column from the query string, then
''' looks up the tree definition. It clears a local table named Tree_&lt;tree id&gt; and fills it
''' from one of two sources: a value set, or a recordset turned into rows of key, text and parent
''' key. showTree then reads that table back and builds TreeView nodes by parent key. A startup
''' script passes the selection settings and the fill limits to the client-side initTree function.
''' </summary>
Public Class Scratch
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

#Region "web 窗体设计器生成的代码"

    Protected WithEvents txtOldValue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tvTreeView As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnOK As System.Web.UI.WebControls.Button

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

#Region "类型定义"    '类型定义

    ''' <summary>
    ''' One row of the local tree table: k is the node key, v is the text shown, and fk is the
    ''' parent's key (empty for a root node).
    ''' </summary>
    Public Structure NodeV
        Public k As String
        Public v As String
        Public fk As String
    End Structure

#End Region

#Region "变量定义" '变量定义
    Private thisBookData As BookData
    Private thisBook As BookProp

    ''' <summary>
    ''' Holds the workbook data objects taken from Session("bookDatas") in Page_Init1. Page_Load
    ''' looks up the current workbook in it by the key kept in ViewState.
    ''' </summary>
    Private mhBookDatas As Hashtable       '所有单确定对象的集合，account前加s（加密的）

    ''' <summary>
    ''' Filled only when isAddReport stays True. getParasD passes it to Rules.getTreeParams to turn
    ''' each parameter token into a value.
    ''' </summary>
    Private moArrv As ArrayList

    Private msValue As String
    Private msTreeName As String
    Private msRtfId As String = ""
    ''' <summary>
    ''' Comma-separated parameter tokens from the query string. getParasD matches them by position
    ''' to the field ids listed in the template field's tpara attribute.
    ''' </summary>
    Private msParas As String = ""
    Private msTaskName As String = ""
    Private bIsMultiSel As Boolean = False '是否为多选
    Private bIsLeafOnly As Boolean = True   '是否只能选叶子节点

    ''' <summary>
    ''' Count written by whichever loader filled the local table. Page_Load disables OK when it is
    ''' zero and skips building the tree.
    ''' </summary>
    Private m_lNodeCount As Long        '生成的节点数

    ''' <summary>
    ''' Template XML, decrypted from the workbook data only when isAddReport is True. When it is not
    ''' loaded, moTpRoot stays Nothing and both getSpecAttForPopupTree and getParasD return early.
    ''' </summary>
    Private moTpXml As New System.Xml.XmlDocument
    Private moTpRoot As System.Xml.XmlElement

    ''' <summary>
    ''' Scratch document that getParasD uses to build the parameter record it writes into the local
    ''' DB.
    ''' </summary>
    Private moRcXml As New System.Xml.XmlDocument   'par
    ''' <summary>
    ''' Filled from the query string "r" and "c". getSpecAttForPopupTree uses them to limit how many
    ''' items can be selected, and getParasD stores them as the x and y of the parameter row.
    ''' </summary>
    Private r As Long        ' 行号,
    Private c As Long        ' 列号

    ''' <summary>
    ''' Starts True. Page_Load sets it to False when no workbook key is given, which skips the
    ''' session-array join and the template load.
    ''' </summary>
    Private isAddReport As Boolean = True

#End Region


#Region "属性定义"

    ''' <summary>
    ''' 获取页面的Profile对象，不再使用Page.Profile
    ''' </summary>
    ''' <returns>页面的个性化属性</returns>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' Casts the context profile to the default profile type, so the Page.Profile member is
            ' hidden here.
            Return CType(MyBase.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' 获取当前的应用程序实例，强类型访问Global
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            ' Gives typed access to the application's Global class instance.
            Return CType(MyBase.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Runs before Load, so mhBookDatas and the OK button caption are ready before Page_Load reads
    ''' them.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        mhBookDatas = Session("bookDatas")

        btnOK.Text = mRm.GetString("S00098")

    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Binding runs only when the resource manager exists, because binding expressions may read
        ' strings from it.
        If mRm Is Nothing = False Then
            Page.DataBind()
        End If

        ' Without a session connection nothing can be loaded, so the page shows the error and
        ' stops.
        If (Session("conn") Is Nothing) Then
            errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
            Exit Sub
        End If

        Try

            If Page.IsPostBack = False Then
                ' The workbook key is read from the query string only on the first request.
                ' ViewState keeps it across postbacks.
                ViewState("thisBookKey") = Me.Page.Request.QueryString("k")
            End If

            '从session中得到指定的工作簿
            If ViewState("thisBookKey") = "" Then   '新增加的报表 => 
                ' An empty key means a new report. Only its report-type id comes from the query
                ' string, and thisBookData stays unset.
                isAddReport = False
                Me.thisBook.RtId = Me.Page.Request.QueryString("rtId")
            Else   '已有的spreadSheet => 
                Me.thisBookData = CType(Me.mhBookDatas(ViewState("thisBookKey")), BookData)
                Me.thisBook = Me.thisBookData.thisBook
            End If

            If isAddReport Then
                Try
                    ' Merges the client data from the "data" query value into the session and
                    ' returns the resulting array. Any failure stops the page load.
                    Me.moArrv = mainfunc.joinClnArrvToSession(Me.Page.Request.QueryString("data"), Me.Page, ViewState("thisBookKey"), True)
                Catch ex As Exception
                    errWindow.errDebug(Me, -3001, ex.Message, True)
                    Exit Sub
                End Try
            End If

            Me.msTreeName = Me.Page.Request.QueryString("treeName")
            Me.msValue = Me.Page.Request.QueryString("value")
            Me.msParas = Me.Page.Request.QueryString("paras")
            TextBox1.Text = Me.msValue
            txtOldValue.Value = msValue

            Me.msRtfId = Me.Page.Request.QueryString("id")    '字段Id
            ' The query strings are converted implicitly to Long, so a missing or non-numeric r or
            ' c raises an exception that the outer Catch handles.
            Me.r = Me.Page.Request.QueryString("r")              '行号
            Me.c = Me.Page.Request.QueryString("c")              '列号

            Dim iTree As New ESCore.ESStdTree
            iTree.conn(thisConn.m_state)
            ' Loads the tree definition by name. If it fails, the page reports the error and tells
            ' the client to cancel.
            If iTree.GetOne(2, Me.msTreeName) = False Then
                errWindow.errDebug(Me, iTree.errNumber - vbObjectError, iTree.errDescription, True)
                iTree = Nothing
                doCancel()
                Exit Sub
            End If

            '创建本地的表:
            Dim sSql As String
            ' The table is created on demand and emptied just after, so each load rebuilds the
            ' tree data from scratch. Its primary key is the generated id, not k, so repeated keys
            ' can be stored.
            sSql = "create table if not exists Tree_" & iTree.Id & " ("
            sSql = sSql & "id int not null,"
            sSql = sSql & "k nvarchar(50) not null,"
            sSql = sSql & "v nvarchar(50) not null,"
            sSql = sSql & "fk nvarchar(50) null,"
            sSql = sSql & "flag int DEFAULT 0 not null,"
            sSql = sSql & "primary key(id)"
            sSql = sSql & ");"
            thisConn.conn.Execute(sSql)

            '删除现有的数据:
            sSql = "delete from Tree_" & iTree.Id
            thisConn.conn.Execute(sSql)

            Dim iRT As New ESCore.ESxlTables
            iRT.connect(thisConn.m_state, thisConn.conn)

            '得到这个Tree在哪个表中或者哪些表中会有应用
            If ViewState("thisBookKey") = "" Then   '新增加的报表
                ' Both branches load every table of the report type. For an existing workbook the
                ' local connection is passed as well.
                iRT.GetAll(thisBook.RtId)
            Else
                iRT.GetAll(thisBook.RtId, thisConn.conn)
            End If

            Dim lPopupMode As Integer = 0
            Dim iTable As ESCore.ESxlTable
            Dim iField As ESCore.ESxlField

            '如果字段已设置自己的填充方式
            For Each iTable In iRT     '因为filterSpec可能不同.
                ' Takes the first table that has a field named "F" plus the field id. If no table
                ' has one, iField stays Nothing and the popup mode stays 0.
                iField = iTable.Fields.item("F" & Me.msRtfId)
                If Not (iField Is Nothing) Then Exit For
            Next

            If Not (iField Is Nothing) Then
                ' Separate fill sets popup mode 1. Only mode 1 later reads the template to compute
                ' the fill style and the selection limit.
                If iField.TreeSeparateFill Then
                    lPopupMode = 1 '分区填充方式
                Else
                    lPopupMode = 0 '全范围填充方式
                End If
            End If


            Dim sTpXml As String
            If isAddReport Then
                sTpXml = Decrypt(thisBookData.TpXml, esSec_OP.EN_DECRYPT)
                moTpXml.LoadXml(sTpXml)
                moTpRoot = moTpXml.DocumentElement
            End If

            ' Fills Tree_<id>. If it fails, the error has already been shown, so only the cancel
            ' script is added.
            If Me.TreeData2Local(iTree, iTable, iField, iRT) = False Then
                iTree = Nothing
                doCancel()
                Exit Sub
            End If

            Dim bIsMIA As Integer
            bIsMIA = IIf(iTree.mia, 1, 0)

            bIsMultiSel = iTree.multiSelect '是否为多选
            bIsLeafOnly = iTree.leafOnly   '是不是只能选叶子节点

            ' The text box can be edited only when the tree's mia flag is set. Otherwise the value
            ' can change only by picking from the tree.
            TextBox1.ReadOnly = (bIsMIA = 0)

            Dim tFillStyle As Integer = 0

            Dim iMaxSelNum As Long = 0 'default
            If lPopupMode = 1 Then
                ' Overwrites tFillStyle and iMaxSelNum only for a multi-select tree with a loaded
                ' template entry for this field. Otherwise both stay 0.
                Call getSpecAttForPopupTree(iTree, tFillStyle, iMaxSelNum)
            End If


            Dim jsSciprt As String = ""
            jsSciprt = "<SCRIPT LANGUAGE=javascript>"
            ' The arguments are, in order: leaf-only, multi-select, fill style, popup mode,
            ' maximum selection and the field id. The booleans are lower-cased so they are valid
            ' JavaScript literals.
            jsSciprt = jsSciprt & " initTree(" & bIsLeafOnly.ToString.ToLower & "," & bIsMultiSel.ToString.ToLower & ""
            jsSciprt = jsSciprt & "," & tFillStyle.ToString
            jsSciprt = jsSciprt & "," & lPopupMode
            jsSciprt = jsSciprt & "," & iMaxSelNum.ToString
            ' The field id comes from the query string and is placed in a single-quoted JavaScript
            ' literal, so it is escaped with JsStr.
            jsSciprt = jsSciprt & ",'" & JsStr(Me.msRtfId) & "'"
            jsSciprt = jsSciprt & ");"
            jsSciprt = jsSciprt & "</SCRIPT>"

            '注册客户端启动脚本
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "initScript", jsSciprt)

            ' With no rows loaded, the current value is cleared and OK is disabled, since there is
            ' nothing to choose.
            If Me.m_lNodeCount = 0 Then
                TextBox1.Text = ""
                btnOK.Enabled = False
            Else
                '将Tree生成到treeView中
                showTree(iTree)
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            ' COM errors are reported with their HRESULT and the name of the failing method before
            ' the page cancels.
            errWindow.errDebug(Me, CType(ex.ErrorCode, String), ex.TargetSite.DeclaringType.FullName & "." & ex.TargetSite.Name & ": " & ex.Message, True)
            doCancel()
        Catch ex As Exception
            errWindow.errDebug(Me, -&HAC, ex.Message, True)
            doCancel()
        End Try

    End Sub

    ''' <summary>
    ''' Fills the local tree table inside one transaction on the local connection. Table sources go
    ''' through GetRsOfTree and then one of the three row loaders, chosen by tree style. Every other
    ''' source type goes through the value-set loader. It returns True only after the commit. An
    ''' unknown style or a failed query jumps to PROC_EXIT and returns False.
    ''' </summary>
    Private Function TreeData2Local(ByRef oTree As ESCore.ESStdTree, ByRef t As ESCore.ESxlTable, ByRef f As ESCore.ESxlField, ByRef oTabs As ESCore.ESxlTables) As Boolean
        Dim oRs As ESCommon.IRecordset


        Try
            Try

                ' The inserts are grouped in a transaction so that a partial load is never
                ' committed.
                thisConn.conn.BeginTrans()

                With oTree.ds

                    Select Case .dsType
                        Case GlobalVar.CeTreeValType.CeTree_table
                            '读取数据组成一个记录集
                            If GetRsOfTree(oTree, t, f, oTabs, oRs) = False Then
                                ' The GoTo still runs the Finally block, so the open transaction
                                ' is rolled back before False is returned.
                                GoTo PROC_EXIT
                            End If

                            '将记录集转成本地Db中的记录集:
                            Select Case oTree.style
                                Case ESCore.CESEnum_TreeStyle.EN_DoubleTree
                                    creLocalRs_0(oTree, oRs)
                                Case ESCore.CESEnum_TreeStyle.EN_DoubleTree_Sym
                                    creLocalRs_1(oTree, oRs)
                                Case ESCore.CESEnum_TreeStyle.EN_SingleTree
                                    creLocalRs_2(oTree, oRs)
                                Case Else
                                    GoTo PROC_EXIT
                            End Select

                        Case Else
                            Me.TreeData2Local_valSet(oTree)
                    End Select

                End With

                thisConn.conn.CommitTrans()


                TreeData2Local = True

            Catch ex As System.Runtime.InteropServices.COMException
                '得到错误代码:
                errWindow.errDebug(Me, CType(ex.ErrorCode, String), ex.TargetSite.DeclaringType.FullName & "." & ex.TargetSite.Name & ": " & ex.Message, True)
                TreeData2Local = False
            Catch ex As Exception
                errWindow.errDebug(Me, -&HFA, ex.Message, True)
                TreeData2Local = False
            End Try
        Finally
            ' Any transaction still open here, after an exception or the PROC_EXIT jump, is rolled
            ' back. This discards the rows that were only partly inserted.
            If thisConn.conn.TransactionStackCounter > 0 Then
                thisConn.conn.RollbackTrans()
            End If
        End Try

        Exit Function
PROC_EXIT:
        TreeData2Local = False
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can go inside a quoted SQL literal. Nothing becomes an
    ''' empty string through the concatenation, and O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlStr(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

    Private Function JsStr(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In value & ""
            Dim code As Integer = AscW(ch)
            If code < 32 OrElse code = &H2028 OrElse code = &H2029 OrElse "'""\<>&".IndexOf(ch) >= 0 Then
                sb.Append("\u").Append(code.ToString("x4"))
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Turns each recordset row into a chain of nodes, one per non-empty column from left to right.
    ''' Each key is the concatenation of the column values so far, and the parent key is the
    ''' previous key. Row A,B,C gives the keys A, AB and ABC, with parents "", A and AB.
    ''' m_lNodeCount counts source rows, not the nodes inserted.
    ''' </summary>
    Private Sub creLocalRs_0(ByRef oTree As ESCore.ESStdTree, ByRef oRs As ESCommon.IRecordset)
        Dim i As Integer, jj As Integer, ik As Integer
        Dim bFirst As Boolean = False
        Dim iId As Integer
        Dim sSql As String

        Do While Not oRs.EOF
            '得到数据项:
            Dim k As String = ""
            Dim v As String = ""
            Dim fk As String = ""
            For ik = 0 To oRs.FieldCount - 1
                ' The row is read by index through RowFields(iId, ·). iId therefore has to advance
                ' together with moveNext.
                If IsDBNull(oRs.RowFields(iId, ik)) = False Then
                    If oRs.RowFields(iId, ik).ToString <> "" Then
                        ' A node is inserted only if the column value is not a whole
                        ' comma-delimited token of the accumulated key. Because k has no
                        ' separators, this skips a column only when its value equals everything
                        ' accumulated so far. Later rows that share a prefix still insert
                        ' duplicate keys, and showTree merges them.
                        If InStr("," & k & ",", "," & oRs.RowFields(iId, ik) & ",") <= 0 Then
                            bFirst = True
                        Else
                            bFirst = False
                        End If
                        '得到新的 k,v,fk
                        k = k & oRs.RowFields(iId, ik)
                        v = oRs.RowFields(iId, ik)
                        If ik = 0 Then
                            fk = ""
                        Else
                            ' fk is the same for the whole row and grows by the nearest non-empty
                            ' earlier column. As a result it equals the key of the parent node
                            ' built so far.
                            For i = 1 To ik
                                If oRs.RowFields(iId, ik - i) <> "" Then
                                    fk = fk & oRs.RowFields(iId, ik - i)
                                    Exit For
                                End If
                            Next
                        End If
                        '得到ID
                        jj = jj + 1

                        '生成本地DB中的数据:
                        sSql = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" & jj + 1 & ",'" & SqlStr(k) & "','" & SqlStr(v) & "','" & SqlStr(fk) & "')"
                        If bFirst Then
                            thisConn.conn.Execute(sSql)
                        End If
                    End If
                End If
            Next

            iId = iId + 1
            oRs.moveNext()
        Loop

        Me.m_lNodeCount = iId

    End Sub


    ''' <summary>
    ''' 从一个记录集中创建本地的记录集: 按照每个字段的长度定义 创建一个分层的树:
    ''' </summary>
    Private Sub creLocalRs_1(ByRef oTree As ESCore.ESStdTree, ByRef oRs As ESCommon.IRecordset)
        ' The parent comes from the code-length list. With codeLen "2,2,3", a key of length 2 is a
        ' root, and "0102" (length 4) has the parent "01". A key whose length matches no running
        ' total also becomes a root. The text comes from the second column, or from the key itself
        ' if there is only one column.
        Dim arr As Object
        Dim i As Integer
        Dim icolCnt As Integer
        Dim sKey As String
        Dim iLen As Integer
        Dim iId As Integer
        Dim sVal As String
        Dim sFk As String
        Dim sSql As String

        arr = Split(oTree.codeLen, ",", -1)
        Dim j As Integer

        icolCnt = oRs.FieldCount

        Do While Not oRs.EOF
            sKey = oRs.Fields(0)
            iLen = Len(sKey)

            If icolCnt = 1 Then
                sVal = sKey
            Else
                sVal = oRs.Fields(1)
            End If

            j = 0
            sFk = ""
            For i = 0 To UBound(arr)
                ' The array elements are strings from Split. The + and = compare numerically
                ' because of late binding, so j is a running total of the lengths.
                j = j + arr(i)
                If iLen = arr(0) Then
                    sFk = ""
                    Exit For
                Else
                    If iLen = j Then
                        sFk = Mid(sKey, 1, j - arr(i))
                        Exit For
                    End If
                End If
            Next

            iId = iId + 1

            '生成本地DB中的数据:
            sSql = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" & iId & ",'" & SqlStr(sKey) & "','" & SqlStr(sVal) & "','" & SqlStr(sFk) & "')"
            thisConn.conn.Execute(sSql)

            oRs.moveNext()
        Loop

        Me.m_lNodeCount = oRs.RowCount
    End Sub


    ''' <summary>
    ''' Copies each row as is: the three recordset columns map in order to fk, k and v, and the id
    ''' is the 1-based row number. The insert lists four columns, so the recordset must supply
    ''' exactly three fields in that order.
    ''' </summary>
    Private Sub creLocalRs_2(ByRef oTree As ESCore.ESStdTree, ByRef oRs As ESCommon.IRecordset)
        Dim i As Integer
        Dim j As Integer
        Dim sSql As String
        Dim sF As String

        For i = 0 To oRs.RowCount - 1
            sF = i + 1
            For j = 0 To oRs.FieldCount - 1
                sF = sF & ",'" & SqlStr(oRs.RowFields(i, j)) & "'"
            Next
            sSql = "insert into Tree_" & oTree.Id & " (id,fk,k,v) values (" & sF & ")"
            thisConn.conn.Execute(sSql)

            oRs.moveNext()
        Next

        Me.m_lNodeCount = i
    End Sub

    ''' <summary>
    ''' Loads the tree's fixed value set into the table. Items are 1-based, and each position
    ''' becomes the row id. An empty set inserts nothing and leaves m_lNodeCount unchanged.
    ''' </summary>
    Private Sub TreeData2Local_valSet(ByRef oTree As ESCore.ESStdTree)
        Dim i As Integer
        Dim oValSet As New ESCore.ESStdValSet
        Dim sSql As String
        oValSet = oTree.valSet
        If oValSet.Count = 0 Then
            oValSet = Nothing
            Exit Sub
        End If
        For i = 1 To oValSet.Count
            Dim oItem As ESCore.CESType_StdValItem
            oItem = oValSet.item(i)
            sSql = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" & i & ",'" & SqlStr(oItem.key) & "','" & SqlStr(oItem.val) & "','" & SqlStr(oItem.fkey) & "')"
            thisConn.conn.Execute(sSql)
        Next

        Me.m_lNodeCount = oValSet.Count
        oValSet = Nothing
    End Sub


    ''' <summary>
    ''' 得到这个树的对象
    ''' </summary>
    Private Function GetRsOfTree(ByRef oTree As ESCore.ESStdTree, ByRef t As ESCore.ESxlTable, ByRef f As ESCore.ESxlField, ByRef oTabs As ESCore.ESxlTables, ByRef oRs As ESCommon.IRecordset) As Boolean
        ' Returns the recordset for a table-based tree. With no field, or a field without a
        ' standard filter, the tree runs its own query. Otherwise the field's stored filter spec
        ' is used, or built and saved through UpdFilterSpec when it is empty. The spec is then run
        ' through a rule agent set up for the current workbook. For value-set trees it returns
        ' True without setting oRs.
        Dim oAgent As ESCore.ESRuleAgent
        Dim sFs As String

        '处理数据值的来源：
        '1、单元格设置       2、按标准设置    3、单元格设置为空的话，再按标准设置
        Select Case oTree.ds.dsType
            Case GlobalVar.CeTreeValType.CeTree_valSet
                GetRsOfTree = True
                Exit Function

            Case GlobalVar.CeTreeValType.CeTree_table
                If f Is Nothing OrElse Len(f.StdFilter) = 0 Then
                    oRs = oTree.Execute(thisBook.RtId, thisBook.kk)
                    If oTree.errNumber <> 0 Then
                        errWindow.errDebug(Me, oTree.errNumber - vbObjectError, oTree.errDescription, True)
                        GetRsOfTree = False
                        Exit Function
                    End If
                Else
                    sFs = f.stdFilterSpec
                    If Len(sFs) = 0 Then
                        Dim oFld As New ESCore.ESxlField
                        oFld.connect(thisConn.m_state)
                        sFs = oFld.UpdFilterSpec(f.Id, f.StdFilter, thisBook.RtId, oTree, True)
                        If oFld.errNumber <> 0 Then
                            errWindow.errDebug(Me, oFld.errNumber - vbObjectError, oFld.errDescription, True)
                            GetRsOfTree = False
                            Exit Function
                        End If
                    End If

                    oAgent = New ESCore.ESRuleAgent
                    oAgent.connect(thisConn.m_state, thisConn.conn)
                    oAgent.initForApply(thisBook.RtId, thisConn.m_state.userId, thisBook.RcId, thisBook.kk, thisBook.wftName, oTabs.TabsProp)

                    ' Parameter values are written into the local DB before the filter spec is
                    ' applied.
                    If Len(msParas) > 0 Then   '给全局变量数组赋值
                        Call getParasD()
                    End If

                    oRs = oAgent.ApplySimple(sFs)
                    If oAgent.errNumber <> 0 Then
                        errWindow.errDebug(Me, oAgent.errNumber - vbObjectError, oAgent.errDescription, True)
                        GetRsOfTree = False
                        Exit Function
                    End If
                End If
        End Select

        GetRsOfTree = True

    End Function

    '更改指定字段得数据填充方式
    Private Sub getSpecAttForPopupTree(ByVal oTree As ESCore.ESStdTree, ByRef fillStyle As ESCore.CESEnum_TabStyle, ByRef maxSelNum As Long)
        '------------------------------------------------------------------------------------
        '弹出树中，需要将填充弹出树对单元格得影响改为一下： 2008-7-28
        '1、如果是单选，处理方式不变。
        '2、如果是多选：
        '    2.1  真实填充方式仍为“全范围”；但是需要搞清楚影响之后得区域大小；
        '        例如：到目前为止选择得行数为 x，那么在弹出树中，最大应该能选择得行数为 n-r+1
        '    2.2 虚拟填充方式需要搞清楚：
        '        2.2.1  如果本身得填充方式为“不填充”，则对弹出树中选择项不做影响：填充方式设为“不填充”；
        '        2.2.2  如果原真实填充方式为“局部”，则虚拟填充方式也为“局部”；
        '        2.2.3  如果原真实填充方式为“纵向填充”，而原虚拟填充方式为“不填充”
        '                   此时应该给出一个填充方式描述信息框，让用户选择虚拟填充方式； 
        '             例如：
        '             原真实填充方式为“全范围”，为多选，那么此时强制改为“局部”，虚拟填充方式由用户选择，
        '             最大选择范围暂定为 （n-r+1)*(m-c+1)  行列都没有确定，无法很好控制。  
        '                原真实填充方式为“纵向”“不填充”，为多选，那么此时最大选择范围定为：m-c+1
        '
        '        2.2.4  如果原真实填充方式为“横向”"不填充"，为多选，那么此时最大选择范围定为：n-r+1
        '       总的原则为：
        '          保持原有填充方式不变，只是改变填充范围，对于单选的情况不受影响。
        '---------------------------------------------------------------------------------------------------
        ' 没有指定tree得多选属性的情况，暂不考虑；得了，还是保持原来得填充
        If oTree.multiSelect = False Then
            Exit Sub
        End If
        ' For a multi-select tree, finds this field in the template and reads the fill style of
        ' its parent table. From that it sets the selection limit from the cell position: Row uses
        ' r2-r+1 and Col uses c2-c+1. For example, r2=10 and r=4 allow 7 picks. Any other style
        ' gives 0. The last step shifts the style down by one before it reaches the client.
        Dim oField As System.Xml.XmlElement
        If moTpRoot Is Nothing Then
            Exit Sub
        End If
        oField = moTpRoot.SelectSingleNode("ts/t/f[@i='" & msRtfId & "']")
        If oField Is Nothing Then
            Exit Sub
        End If
        '获取popupMode属性
        fillStyle = CType(oField.ParentNode.Attributes.GetNamedItem("s").Value, ESCore.CESEnum_TabStyle)

        '  begin 2008-9-27, 由于hm属性造成了选择性赋值得问题，故需要进一步考虑此种情况得修改
        '  在32个属性得情况下，此时得p.s值可能为4： 填充方式为：不填充，但是hm=4
        If fillStyle = ESCore.CESEnum_TabStyle.CeTab_None Then
            ' When the table style is None, the field's hm attribute decides the style: 0 maps to
            ' AllRegion, 1 to Row, and any other value to Col.
            If CDbl(oField.GetAttribute("hm")) = 0 Then  ' hm=0表示默认值  2008-11-28
                fillStyle = ESCore.CESEnum_TabStyle.CeTab_AllRegion
            Else
                fillStyle = IIf(CDbl(oField.GetAttribute("hm")) = 1, _
                            ESCore.CESEnum_TabStyle.CeTab_Row, ESCore.CESEnum_TabStyle.CeTab_Col)
            End If
        End If
        '  end.

        If fillStyle = ESCore.CESEnum_TabStyle.CeTab_Row Then
            ' 水平填充：
            maxSelNum = CLng(CDbl(oField.GetAttribute("r2")) - r + 1)
        ElseIf fillStyle = ESCore.CESEnum_TabStyle.CeTab_Col Then
            ' 垂直填充：
            maxSelNum = CLng(CDbl(oField.GetAttribute("c2")) - c + 1)
        Else
            '不填充：垂直和水平水平
            maxSelNum = 0
        End If

        ' 将开始得+1 去掉
        fillStyle = fillStyle - 1


    End Sub

    ''' <summary>
    ''' Builds a "d" record with one "t" element per table referenced by the field's tpara list.
    ''' Each "t" gets a first row "r" with n=1 and x,y set to the current r and c. Each parameter
    ''' field is added with its value from Rules.getTreeParams. The record is then written into the
    ''' local DB for the current workbook.
    ''' </summary>
    Private Sub getParasD()
        Dim vParas As Object
        Dim vParasMy As Object
        Dim i As Integer
        Dim oTmp As System.Xml.XmlElement
        Dim oField As System.Xml.XmlElement
        Dim oTable As System.Xml.XmlElement
        Dim oRow As System.Xml.XmlElement
        Dim tRc As System.Xml.XmlElement
        tRc = moRcXml.CreateElement("d")

        Dim oTab As System.Xml.XmlElement
        If moTpRoot Is Nothing Then
            Exit Sub
        End If
        oField = moTpRoot.SelectSingleNode("ts/t/f[@i='" & Me.msRtfId & "']")
        If Not (oField.Attributes.GetNamedItem("tpara") Is Nothing) Then

            Dim oAtp As String
            Dim tTbId As String
            Dim tFdId As String
            oAtp = oField.GetAttribute("tpara")
            If oAtp.Trim <> "" Then   '配置得有参数
                ' Parameter i of tpara is paired by position with token i of msParas, so msParas
                ' needs at least as many comma-separated tokens as tpara.
                vParas = Split(oAtp, ",", -1)
                vParasMy = Split(msParas, ",", -1)
                For i = 0 To UBound(vParas)

                    tFdId = vParas(i)
                    oTmp = moTpRoot.SelectSingleNode("ts/t/f[@i='" & tFdId & "']")
                    oTab = oTmp.ParentNode

                    tTbId = oTab.GetAttribute("i")
                    ' Fields that belong to the same table share one "t" element and its existing
                    ' first row, instead of creating a new table entry.
                    oTable = tRc.SelectSingleNode("t[@i='" & tTbId & "']")
                    If oTable Is Nothing Then
                        oTable = moRcXml.CreateElement("t")
                        tRc.AppendChild(oTable)

                        oTable.SetAttribute("i", tTbId)

                        oTable.SetAttribute("rn", 1)
                        oTable.SetAttribute("rn1", 1)
                        oTable.SetAttribute("rn2", 1)

                        oRow = moRcXml.CreateElement("r")
                        oTable.AppendChild(oRow)

                        oRow.SetAttribute("n", 1)

                        oRow.SetAttribute("x", r)
                        oRow.SetAttribute("y", c)

                        oRow.SetAttribute("nu", 0)

                    Else
                        oRow = oTable.ChildNodes(0)
                    End If

                    Dim tmpS As String
                    If IsArray(vParasMy) Then
                        tmpS = Rules.getTreeParams(vParasMy(i), moArrv, r, c)
                    Else
                        tmpS = ""
                    End If

                    ' A value such as A:B:C is spread over rows 1 to 3, one "f" per row, creating
                    ' rows as needed, and rn is set to 3. The test uses > 0, so a colon in first
                    ' position is not treated as a separator.
                    If tmpS.IndexOf(":") > 0 Then   ' 如果含有N:M

                        Dim arr() As String
                        Dim j As Long

                        arr = tmpS.Split(":")
                        For j = 0 To arr.Length - 1
                            If j > 0 Then
                                If j + 1 > oTable.ChildNodes.Count Then
                                    oRow = moRcXml.CreateElement("r")
                                    oTable.AppendChild(oRow)

                                    oRow.SetAttribute("n", j + 1)

                                Else
                                    oRow = oTable.ChildNodes(CInt(j))
                                End If
                            End If

                            oField = moRcXml.CreateElement("f")
                            oRow.AppendChild(oField)
                            With oField
                                .SetAttribute("i", oTmp.GetAttribute("i"))
                                ' 填充方式，需要取得原字段定义中得填充方式
                                .SetAttribute("s", IIf(CDbl(oTmp.GetAttribute("s")) = -1, 0, oTmp.GetAttribute("s")))
                                .SetAttribute("bt", oTmp.GetAttribute("bt"))
                                .SetAttribute("v", arr(j))
                            End With
                        Next

                        oTable.SetAttribute("rn", arr.Length)
                    Else

                        oField = moRcXml.CreateElement("f")
                        oRow.AppendChild(oField)
                        With oField
                            .SetAttribute("i", oTmp.GetAttribute("i"))
                            ' 填充方式，需要取得原字段定义中得填充方式
                            .SetAttribute("s", IIf(CDbl(oTmp.GetAttribute("s")) = -1, 0, oTmp.GetAttribute("s")))
                            .SetAttribute("bt", oTmp.GetAttribute("bt"))
                            .SetAttribute("v", tmpS)
                        End With

                    End If
                Next i

            End If

        End If

        localDB.RcXml2LocalDB(tRc, thisBook.RtId, thisBook.kk, thisConn.conn, False)
    End Sub

    ''' <summary>
    ''' Reads every local row and builds an in-memory map by key, where the first row with a given
    ''' key wins. It then adds each row through AddTreeNode, which returns nodes already built, so
    ''' repeated keys produce a single TreeView node.
    ''' </summary>
    Private Sub showTree(ByRef oTree As ESCore.ESStdTree)
        Dim sSql As String
        sSql = "select k,v,fk from Tree_" & oTree.Id

        Dim oRs As dhRichClient3.cRecordset
        oRs = thisConn.conn.OpenRecordset(sSql)
        If oRs.RecordCount = 0 Then
            Exit Sub
        End If

        Dim oTemp3 As Object
        Dim key As String
        Dim val As String
        Dim fkey As String
        Dim i As Long

        Dim hNodes As Hashtable, hTreeNodes As Hashtable
        Dim oNodeV As NodeV

        Dim iCnt As Long
        hNodes = New Hashtable

        ' GetRows returns a field-by-row array, so (0, i), (1, i) and (2, i) are k, v and fk of
        ' row i.
        oTemp3 = oRs.GetRows()
        iCnt = oRs.RecordCount - 1
        For i = 0 To iCnt
            key = oTemp3(0, i) : val = oTemp3(1, i) : fkey = oTemp3(2, i)
            If key Is Nothing OrElse IsDBNull(key) Then key = ""
            If val Is Nothing OrElse IsDBNull(val) Then val = ""
            If fkey Is Nothing OrElse IsDBNull(fkey) Then fkey = ""
            '先将所有的nodeV放到一个map中：
            '=============================
            If hNodes.ContainsKey(key) = False Then
                oNodeV = New NodeV
                oNodeV.k = key.ToString
                oNodeV.v = val.ToString
                oNodeV.fk = fkey.ToString

                hNodes.Add(oNodeV.k, oNodeV)
            End If
        Next

        hTreeNodes = New Hashtable
        For i = 0 To iCnt
            '根据NodeV得到真实的Tree.
            '========================
            key = oTemp3(0, i)
            If key Is Nothing OrElse IsDBNull(key) Then key = ""
            key = key.ToString
            oNodeV = hNodes(key)

            AddTreeNode(oNodeV, hNodes, hTreeNodes)
        Next

    End Sub

    ''' <summary>
    ''' 加入树的节点: 递归
    ''' </summary>
    Private Function AddTreeNode(ByRef oNodeV As NodeV, ByRef hNodes As Hashtable, ByRef hTreeNodes As Hashtable) As Microsoft.Web.UI.WebControls.TreeNode


        ' A node is created only once per key. Later calls for the same key, from other rows or
        ' from children, return the node already built.
        If hTreeNodes.ContainsKey(oNodeV.k) Then
            Return hTreeNodes.Item(oNodeV.k)
        End If

        Dim oTreeNode As Microsoft.Web.UI.WebControls.TreeNode
        Dim nodesP As Microsoft.Web.UI.WebControls.TreeNodeCollection
        Dim key As String

        If oNodeV.fk.Length = 0 Then
            '加入跟节点:
            nodesP = tvTreeView.Nodes
        Else
            '加入指定的父节点
            '1、父节点存在
            '2、父节点不存在
            Dim fatherNode As Microsoft.Web.UI.WebControls.TreeNode
            ' A missing parent is built first through recursion. If no row has that key, a root
            ' placeholder is added with the parent key as its text.
            If hTreeNodes.ContainsKey(oNodeV.fk) Then
                fatherNode = hTreeNodes.Item(oNodeV.fk)
            Else
                '递归式创建父vertial node
                If hNodes.ContainsKey(oNodeV.fk) = False Then
                    Dim oNoe As New NodeV
                    oNoe.k = oNodeV.fk.ToString
                    oNoe.v = oNodeV.fk.ToString
                    oNoe.fk = ""
                    hNodes.Add(oNoe.k, oNoe)
                End If
                fatherNode = Me.AddTreeNode(hNodes.Item(oNodeV.fk), hNodes, hTreeNodes)
            End If

            ' Every node starts as "leaf" and becomes "nonleaf" as soon as a child is attached.
            fatherNode.Type = "nonleaf"

            '如果只能选择子节点，则不能再为父节点加checkbox
            If bIsMultiSel And bIsLeafOnly And fatherNode.CheckBox Then
                fatherNode.CheckBox = False
            End If
            nodesP = fatherNode.Nodes
        End If

        oTreeNode = New Microsoft.Web.UI.WebControls.TreeNode
        With oTreeNode
            .Text = oNodeV.v
            .ID = oNodeV.k

            '如果是多选，则要加checkbox
            If bIsMultiSel Then .CheckBox = True  '根据是否树定义的那个.

            .Type = "leaf"

        End With

        nodesP.Add(oTreeNode)

        key = oNodeV.k.ToString

        hTreeNodes.Add(key, oTreeNode)

        Return oTreeNode

    End Function

#Region "返回"
    ''' <summary>
    ''' Registers a client script that calls the page's doCancel function, which the error paths in
    ''' Page_Load use to close or cancel the popup.
    ''' </summary>
    Public Sub doCancel()

        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)

        Exit Sub
    End Sub
#End Region

End Class
