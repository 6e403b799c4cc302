' Opens an existing case or creates a new one through the workflow manager, loads the template,
' its sheet tables and its rule queries once per instance, and builds an XML "tp" tree (template
' format plus a "ts" table node) that the web view is rendered from. NewBook drives the main path:
' CaseOpen or CaseNew fills the BookProp, SetThisBookPropOnTmp_ loads the shared m_oTmp, m_oESTabs
' and m_oRuleQrys caches through TmpInstance_, and then task rights, carried-over data, the tp
' tree, rule lists and view settings are applied before a BaseBook is returned. Helpers raise
' errors, and NewBook turns them into errNumber/errDesc with a Nothing result. dealMenu and
' dealRuleMenu record button states in maMenus and maRuleMenus, and GetTreeInfo gathers tree-field
' parameters into a caller's hashtable. The menu and view helpers read the caches, so a template
' must have been loaded first.
Option Strict Off
Imports ESCore
Imports ESCommon
Imports ESCommon._IDBAccessor
Imports ESSa10
Imports dhRichClient3
Imports ESWebbook8.ESWeb10.inc.pubfunc
Imports System.Text.Encoding
Imports System.Xml

Partial Public Class WebBook
    Public WorkDir As String
    ''' <summary>
    ''' Button id to state ("hidden", "show" or "disable"), filled by dealMenu; entries are mostly
    ''' added with Add, so the table is expected to be fresh when dealMenu runs.
    ''' </summary>
    Public maMenus As New Hashtable
    ''' <summary>
    ''' Rule button name to its text, filled only through dealRuleMenu.
    ''' </summary>
    Public maRuleMenus As New Hashtable
    ''' <summary>
    ''' Connection info shared by every manager object this class creates; the constructor may
    ''' replace its conn with a local connection.
    ''' </summary>
    Private thisConn As connInfo
    ''' <summary>
    ''' Data accessor created on the same connection in connESM_; case_FillPropFromLocal_ queries
    ''' through it.
    ''' </summary>
    Private m_oDba As IDBAccessor
    Private DBPub As ESCommon.DBPub = New ESCommon.DBPubClass '本类中使用的DBPub

    ''' <summary>
    ''' Connected in the constructor; NewBook relies on it for CaseOpen/CaseNew and copies its
    ''' errNumber/errDescription on failure.
    ''' </summary>
    Private m_oEm As New ESCore.ESM '工作流\文件管理器，只使用它的数据库连接
    ''' <summary>
    ''' Stays Nothing until TmpInstance_ first runs; after that, every later call reuses this same
    ''' template object.
    ''' </summary>
    Private m_oTmp As ESCore.ESTmp '模板
    ''' <summary>
    ''' Loaded together with m_oTmp in TmpInstance_, and loaded again by dealMenu; GetLinkFlds reads
    ''' it.
    ''' </summary>
    Private m_oESTabs As ESCore.ESxlTables '所有的xl表对象
    Private m_oFlds As New Scripting.Dictionary()
    ''' <summary>
    ''' Rule queries filtered by template id, rule type "0" and, when positive, the workflow task
    ''' id; GetRulesManul_, GetRulesMenu_ and GetInputParaInRules read it with 1-based indexes.
    ''' </summary>
    Private m_oRuleQrys As ESCore.ESRules

    '^ ----------------------<常量>---------------------------- 
    Private Const cstEmpty As String = "&nbsp;"
    Private Const cstTopStyle As String = "display:none;border:none;Z-INDEX:5;LEFT:40pt;" _
      + "OVERFLOW:hidden;POSITION:absolute;TOP:60pt;width:800;height:100;"
    Private Const cstLeftStyle As String = "display:none;border:none;Z-INDEX:6;LEFT:40pt;" _
        + "OVERFLOW:hidden;POSITION:absolute;TOP:60pt;Width:100;Height:500"
    Private Const cstMainStyle As String = "border:none;Z-INDEX:4;LEFT:40pt;" _
      + "OVERFLOW:hidden;POSITION:absolute;TOP:60pt;Height:500px;width:800"
    '^ ----</常量>------------------------------------------- 

    Private m_oRule As New Rules
    ''' <summary>
    ''' Zero after ResetErr_ means the last NewBook call succeeded; any failure path sets it through
    ''' pushErr_.
    ''' </summary>
    Public errNumber As Integer
    Public errDesc As String
    Private maSheetInfo As ArrayList
    ''' <summary>
    ''' When localConn is given it overwrites thisConn.conn before connESM_, so the workflow manager
    ''' and the data accessor both work on that local connection.
    ''' </summary>
    Public Sub New(ByRef conn As connInfo, ByRef localConn As dhRichClient3.cConnection)
        thisConn = conn
        If Not localConn Is Nothing Then
            thisConn.conn = localConn
        End If
        ' Must run here because NewBook calls m_oEm.CaseOpen/CaseNew without connecting first.
        connESM_()
    End Sub

    ''' <summary>
    ''' 定位一本案卷，取出所有信息，保存到thisBookData，成为Basebook实例的一个属性。
    ''' </summary>
    ''' <param name="thisBookData"></param>返回时保存该案卷的全部实际信息。
    ''' <returns></returns>返回结果：BaseBook实例，包括本案卷的全部信息，以便保存到Session中 
    ''' <remarks></remarks>
    Public Function loadFromSession(ByRef thisBookData As BookData) As BaseBook

        ' Rebuilds a BaseBook from already loaded book data (third argument False); the
        ' template-derived properties are then refreshed on its BookProp, which also fills the
        ' template caches if they are still empty.
        Dim bk As New BaseBook(thisConn, thisBookData, False)
        SetThisBookPropOnTmp_(bk.BookProp)
        Return bk

    End Function

    Private Sub ResetErr_()
        errNumber = 0
        errDesc = ""
    End Sub
    Private Sub pushErr_(ByVal num As Integer, ByVal desc As String)
        errNumber = num
        errDesc = desc
    End Sub
    Private Sub connESM_()
        ' The workflow manager is connected first and the accessor is then built on the same
        ' connection object, so both see the same database state.
        m_oEm.connect(thisConn.m_state, thisConn.conn, True)
        m_oDba = DBPub.CreateDBA_Local(thisConn.conn)

    End Sub

    '^ ----------------------<Public Methods>------------------ 
    ''' <summary>
    ''' 获取一本案卷的全部信息，保存到bookData中，该bookData作为BaseBook实例的一个属性，
    ''' 返回时作为BaseBook实例，可直接用于UserControl中。
    ''' </summary>
    ''' <param name="thisBook">完成时返回该案卷的信息，客户端需保存到Session（或其他地方），
    ''' 以后凡涉及该案卷的操作均可使用，传入的thisbook.RcId,WiId,isFirst为输入</param>
    ''' <returns>返回结果：BaseBook实例，包括本案卷的全部信息，以便保存到Session中 
    ''' </returns>
    ''' <remarks></remarks>
    Public Function NewBook(ByRef thisBook As BookProp _
                                                , Optional ByVal userId As Integer = 0 _
                                                , Optional ByVal lastRepref As String = "" _
                                                , Optional ByVal lastKK As String = "" _
                                                , Optional ByVal TransPara As Hashtable = Nothing _
                                                ) As BaseBook
        Dim sha_isDoc_VChange As Boolean
        Dim bk As BaseBook = Nothing
        Dim printProp As String = Nothing
        Dim inputsRoot As XmlElement = Nothing
        ResetErr_()
        ' Out values of CaseOpen/CaseNew. rcReturnDoc and rcReturn later become ProcView_'s lock
        ' and hide field lists, and DocId is passed to ProcTransData_ as sChangedFlds, so its
        ' value may change before BaseBook receives it.
        Dim rcReturnDoc, rcReturn, DocId As String
        Dim emptyPara As String = ""
        rcReturnDoc = ""
        rcReturn = ""
        DocId = ""
        ' Set to True by ProcTransData_ when an earlier book's detail data is carried over; it is
        ' then passed to ProcView_ and also decides the BaseBook save flag below.
        Dim bOnlyDetailChanged As Boolean '是从零用户界面/afterOpen,过来的一个明细表内容改变。这种情况不保存回Temp
        Try
            '^ ----------------------------------------------------
            '^ 初始化环境
            '^ ----------------------------------------------------
            '-- 打开案卷
            If thisBook.WiId <> "" Or thisBook.RcId <> "" Then
                ' 既有处理号，或者由工作编号直接打开案卷
                If Not thisBook.IsReadOnly Then
                    '保存模板时只记录了起草人，但实际上流程中可由所有人调用的，所以这个时候不设权限。
                End If

                ' CaseOpen fills many BookProp members by reference (RtId, kk, workflow ids,
                ' temp-saved flag, isFirst and so on); on False the manager's error is copied and
                ' Nothing is returned.
                If Not m_oEm.CaseOpen(thisBook.RcId, thisBook.WiId, thisBook.IsReadOnly _
                    , emptyPara, thisBook.RtId _
                    , emptyPara, sha_isDoc_VChange, thisBook.kk, thisBook.wftId, thisBook.wftName _
                        , thisBook.piId, rcReturnDoc, rcReturn, DocId _
                        , thisBook.WiIsTempSaved, thisBook.isFirst _
                        , thisBook.bLogoutAfterCommit, thisBook.bSaveRetData _
                    ) Then
                    pushErr_(m_oEm.errNumber, m_oEm.errDescription)
                    Return Nothing
                End If
            Else
                ' CaseNew assigns the new RcId, WiId and piId into thisBook and records userId;
                ' IsNew is set to True only after this succeeds.
                If Not m_oEm.CaseNew(thisBook.RtId, emptyPara, thisBook.RcId, thisBook.WiId, thisBook.piId _
                                            , thisBook.wftId, thisBook.wftName, thisBook.kk _
                                            , rcReturnDoc, rcReturn, DocId, False, Nothing, userId, thisBook.bLogoutAfterCommit _
                                            ) Then
                    pushErr_(m_oEm.errNumber, m_oEm.errDescription)
                    Return Nothing
                End If
                thisBook.IsNew = True
            End If

            '-- get Tmp form templet name.
            SetThisBookPropOnTmp_(thisBook)
            Dim tmpProp As CESType_TmpProp
            tmpProp = m_oTmp.Prop
            ' A template saved without the web-page option cannot be shown, so error -190 is
            ' pushed and Nothing is returned before any XML is built.
            If tmpProp.makeWeb = CESEnum_YN.No Then
                pushErr_(-190, "保存模板时未选择[生成web页格式]，请重新保存模板。")
                Return Nothing
            End If

            ' Placed after IsNew is settled, because the return and new-work-item flags it sets
            ' depend on IsNew.
            GetWiTaskInfo_(thisBook)

            '-- Prepare the XmlDoc for the TpRoot and update control arrays
            bOnlyDetailChanged = False
            ProcTransData_(thisBook, DocId, lastRepref, lastKK, bOnlyDetailChanged, TransPara)
            Dim TpRoot As XmlElement = Nothing
            ' Uses m_oTmp and m_oESTabs, which the template step above has already loaded.
            MakeTpRoot_(TpRoot, thisBook)
            If thisBook.Visible Then
                If Not thisBook.IsReadOnly Then
                    ' Manual and menu rule strings are built only for books that are visible and
                    ' editable; read-only books keep whatever values they already had.
                    GetRulesManul_(thisBook.RulesManul)
                    GetRulesMenu_(thisBook.RulesMenu)
                End If

                ' The case's return values act as field lists here: rcReturnDoc is used as the
                ' locked fields and rcReturn as the hidden fields.
                ProcView_(thisBook, TpRoot, printProp, inputsRoot, bOnlyDetailChanged, rcReturnDoc, rcReturn)
            End If

            ' The last flag is False only for a new book whose detail was not carried over. For
            ' example, IsNew=True with bOnlyDetailChanged=False gives Not(True And True)=False,
            ' while an opened book gives True.
            bk = New BaseBook(TpRoot, thisBook, thisConn, printProp, inputsRoot, Not (thisBook.IsNew And Not bOnlyDetailChanged), DocId)
            If Not bk Is Nothing Then
                bk.moTpRootOld = TpRoot
            End If
            Return bk
            '^ ----</加载模板架构文件>------------------------------- 
        Catch ex_com As System.Runtime.InteropServices.COMException
            ' Error code comes from the COM HRESULT, and the description is prefixed with the
            ' declaring type and method name of the failing call.
            pushErr_(ex_com.ErrorCode, ex_com.TargetSite.DeclaringType.FullName + "." + ex_com.TargetSite.Name + ": " + ex_com.Message)
            Return Nothing

        Catch ex As Exception
            ' Errors raised with Err.Raise in the helpers surface as exceptions and end here or in
            ' the COM handler, so NewBook never throws and always reports through
            ' errNumber/errDesc.
            pushErr_(-201, ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Does nothing when there are no rule queries; otherwise Rules.GetQryRules fills names and ids
    ''' for rule type "0". The result is "names|ids", and RulesManul is left unchanged if either
    ''' part is empty.
    ''' </summary>
    Private Sub GetRulesManul_(ByRef RulesManul As String)
        If m_oRuleQrys.Count = 0 Then Return
        Dim nameStr, idStr As String
        nameStr = ""
        idStr = ""
        '获取所有数据表单类的操作批注规则（传入：日期时间间隔）：“标识+|+名称”。
        Rules.GetQryRules(m_oRuleQrys, nameStr, "0", idStr)
        If nameStr.Length = 0 OrElse idStr.Length = 0 Then
            Exit Sub
        End If
        RulesManul = nameStr + "|" + idStr
    End Sub
    Private Sub GetRulesMenu_(ByRef RulesMenu As String)
        If m_oRuleQrys.Count = 0 Then Return
        Dim nameStr, idStr As String
        nameStr = ""
        idStr = ""
        ' Walks the 1-based rule list and keeps only rules whose Op list contains "0" and whose
        ' appMenu is set, appending id and name in the same pass so that the two lists stay in
        ' matching order.
        For i As Integer = 1 To m_oRuleQrys.Count
            '获取所有数据表单类的操作批注规则（传入：日期时间间隔）：“标识+|+名称”。
            If PubWeb.f_itemExists("0", m_oRuleQrys.item(i).Op, ",") Then
                If CType(m_oRuleQrys.item(i), ESCore.ESRuleQry).appMenu Then
                    PubWeb.f_appItemToList(m_oRuleQrys.item(i).RuleId, idStr, ",")
                    PubWeb.f_appItemToList(m_oRuleQrys.item(i).RuleName, nameStr, ",")
                End If
            End If


        Next

        If idStr.Length = 0 OrElse nameStr.Length = 0 Then
            Exit Sub
        End If
        ' Note the order is the reverse of GetRulesManul_: ids "5,7" and names "A,B" give
        ' "5,7|A,B".
        RulesMenu = idStr + "|" + nameStr
    End Sub

    ''' <summary>
    ''' 从模板获取更多附加信息保存到BookState中,不会有错误，无论如何都有返回值
    ''' </summary>
    ''' <param name="thisBook"></param>
    Private Sub SetThisBookPropOnTmp_(ByRef thisBook As BookProp)
        ' Loads the caches on first use, so the reads of m_oTmp below cannot meet Nothing.
        TmpInstance_(thisBook)
        thisBook.RtName = m_oTmp.rtName
        thisBook.version = m_oTmp.version
        ' File name is the template id and version joined by a dot, e.g. RtId "12" with version 3
        ' gives "12.3".
        thisBook.fn = thisBook.RtId & "." & CStr(thisBook.version)
        thisBook.QryOnly = m_oTmp.qryOnly
        ' Any value other than No, including unset values, counts as locked.
        thisBook.LockFormula = (m_oTmp.Prop.LockFormula <> CESEnum_YN.No)
    End Sub

    ''' <summary>
    ''' 从案卷的原表体和要生成的表体不一样时执行：
    ''' 这种情况出现在新建连环案卷时操作过当前表体时。
    ''' 把原案卷的表体填入新案卷。保存至sChangedFlds
    ''' </summary>
    ''' <param name="thisBook"></param>
    ''' <param name="sChangedFlds"></param>
    ''' <param name="lastRepref"></param>
    ''' <param name="lastKK"></param>
    ''' <param name="bNoClearDetail"></param>
    ''' <param name="TransPara"></param>
    ''' <remarks></remarks>
    Private Sub ProcTransData_(ByVal thisBook As BookProp _
                                , ByRef sChangedFlds As String _
                                , ByVal lastRepref As String _
                                , ByVal lastKK As String _
                                , ByRef bNoClearDetail As Boolean _
                                , ByVal TransPara As Hashtable)
        ' Carrying over data from the last book applies only to a new, non-linked book whose
        ' previous template equals this one and whose previous key is non-empty; noClear may then
        ' set bNoClearDetail and alter sChangedFlds.
        If Not thisBook.IsLink And thisBook.IsNew AndAlso Not lastRepref Is Nothing AndAlso Not lastKK Is Nothing Then
            If lastRepref = thisBook.RtId AndAlso lastKK.Length > 0 Then
                noClear(lastKK, thisBook.kk, bNoClearDetail, sChangedFlds)
            End If
        End If
        ' Runs after the carry-over step, so transferred parameters are applied on top of anything
        ' noClear has already put into sChangedFlds.
        If thisBook.hasTransData AndAlso Not TransPara Is Nothing Then
            '合并、修改后重新打开。
            TransData(TransPara, sChangedFlds, thisBook.kk)
        End If
    End Sub
    ''' <summary>
    ''' Only an editable book opened on a work item gets task rights; new cases without WiId and
    ''' read-only books keep their default flags.
    ''' </summary>
    Private Sub GetWiTaskInfo_(ByRef thisBook As BookProp)
        If Not thisBook.WiId = "" And Not thisBook.IsReadOnly Then
            Dim task As New ESCore.ESwfTask
            task.connect(thisConn.m_state)
            If Not task.GetOne(thisBook.wftId) Then
                ' Raised errors propagate to NewBook's handlers, which abort the whole load.
                Err.Raise(task.errNumber, , task.errDescription)
            End If
            ' Any co-operation manner other than a single-person task allows a temporary save of
            ' the work item.
            If task.flag <> ESCore.CESEnum_wftaskCoManner.Task_singleOne Then
                thisBook.CanSaveTempWi = True
            End If
            '已开始工作流的退回，只能第一次，不需该步有退回权限，但是整个工作流需有退回权限。
            If Not thisBook.IsNew And task.canReturn And thisBook.isFirst <> 2 Then
                thisBook.CanUntreadWi = True
            End If
            If Not thisBook.IsNew Then
                ' A work item that was never temp-saved counts as new.
                thisBook.IsNewWi = Not thisBook.WiIsTempSaved
            End If
            If task.saveCaption.Length > 0 Then
                thisBook.BtnSaveCaption = task.saveCaption
            End If
        End If


    End Sub

    ''' <summary>
    ''' The Nothing check makes the template, tables and rule queries load once per WebBook; a later
    ''' call with another RtId still gets the first template. Each load step raises on failure,
    ''' leaving later caches unset.
    ''' </summary>
    Private Function TmpInstance_(ByVal thisBook As BookProp) As ESCore.ESTmp
        If m_oTmp Is Nothing Then

            m_oTmp = New ESCore.ESTmp()
            If Not m_oTmp.GetOne_Local(thisBook.RtId, thisConn.conn) Then
                Err.Raise(m_oTmp.errNumber, , m_oTmp.errDescription)
            End If
            If Not m_oTmp.GetProp_Local(thisConn.conn, thisBook.RtId) Then
                Err.Raise(m_oTmp.errNumber, , m_oTmp.errDescription)
            End If
            '取得模板对应的所有表（适用于类型信息）
            m_oESTabs = New ESCore.ESxlTables
            m_oESTabs.connect(thisConn.m_state, thisConn.conn)
            If Not m_oESTabs.GetAll(thisBook.RtId, thisConn.conn) Then
                Err.Raise(m_oESTabs.errNumber, , m_oESTabs.errDescription)
            End If
            '获取所有规则定义的查询
            m_oRuleQrys = New ESCore.ESRules
            m_oRuleQrys.conn(thisConn.m_state)
            Dim filter As New CESType_FilterRule
            filter.rtIds = thisBook.RtId
            filter.RuleType = "0"
            ' A zero or negative task id leaves the filter unrestricted by workflow task.
            If thisBook.wftId > 0 Then
                filter.wftId = thisBook.wftId
            End If

            m_oRuleQrys.setFilter(filter)
            If Not m_oRuleQrys.GetAllRuleQrys(thisConn.conn) Then
                Err.Raise(m_oRuleQrys.errNumber, , m_oRuleQrys.errDescription)
            End If

        End If
        Return m_oTmp
    End Function
    ''' <summary>
    ''' 构建一个tp节点：ts，xl,fldmap,<custom>
    ''' </summary>
    ''' <param name="TpRoot"></param>要返回的tp节点，包括所有表模板相关的标记及格式。
    ''' <param name="thisBook"></param>输入：案卷工作信息，如工作id,工作流id
    ''' <remarks></remarks>
    Private Sub MakeTpRoot_(ByRef TpRoot As XmlElement, ByVal thisBook As BookProp)
        '模板格式
        Dim oTmp As New ESCore.ESTmp()
        ' A separate template object is used only to fetch the stored format XML; an empty format
        ' raises error -1.
        oTmp.conn(thisConn.m_state)
        Dim tpFmt As String = oTmp.GetCss(thisBook.RtId)
        If Len(tpFmt) = 0 Then Err.Raise(-1, , "模板格式未保存过。")

        Dim tpFmtDoc As XmlDocument = New XmlDocument()
        ' One XmlDocument is reused for both loads. TpRoot is created by it but is never in its
        ' tree, so the second LoadXml does not discard TpRoot, and each loaded root element is
        ' moved under TpRoot by AppendChild without any import.
        tpFmtDoc.LoadXml(tpFmt)
        Dim tpNode As System.Xml.XmlElement = tpFmtDoc.DocumentElement
        '加载模板
        TpRoot = tpFmtDoc.CreateElement("tp")
        TpRoot.AppendChild(tpNode)
        '基本属性
        TpRoot.SetAttribute("popprint", m_oTmp.Prop.PromptPrint)

        Dim tabsStr, tabsStr_FldId As String
        '每个表之间是｜分隔，每个表的内容是【rtfid+space+数据】
        tabsStr_FldId = case_FillPropFromLocal_(thisBook.RtId)
        tabsStr = m_oESTabs.GenerateXML(True, thisBook.wftId, tabsStr_FldId).xml
        tpFmtDoc.LoadXml(tabsStr)
        Dim tsNode As System.Xml.XmlElement = tpFmtDoc.DocumentElement
        TpRoot.AppendChild(tsNode)
        ' Tree parameters are attached only for visible books.
        If thisBook.Visible Then '只有可显示的才加载工具条,目前是在客户端做了
            GetTreeParas(tsNode, thisBook.RtId)
        End If

    End Sub
    '取得所有属性
    Private Function case_FillPropFromLocal_(ByVal rtId As String) As String
        ' Returns Fields(1) of the first Rt_FillProp row matching rtId, or an empty string when no
        ' row matches; only dbCol(1) is filled.
        Dim retStr As String = ""
        Dim dbCol(1) As CESType_dbCol
        DBPub.SetDbCol(dbCol(1), rtId, "rtId")

        Dim oRs As IRecordset
        oRs = m_oDba.SelectTable("Rt_FillProp", "*", dbCol)
        If Not oRs.EOF Then retStr = oRs.Fields(1)
        Return retStr
    End Function


    '从原ID前获得不带< F >的ID
    Private Function GetRtfIdInPara_(ByVal s As String) As String
        ' Strips one wrapping character from each end and then a leading "F": "<F12>" becomes
        ' "F12" and then "12", "F7" becomes "7", and "12" is left unchanged.
        If s.StartsWith("<") Then
            s = s.Substring(1, s.Length - 2)
        End If
        If s.StartsWith("F") Then
            s = s.Substring(1)
        End If
        Return s
    End Function

    Private Sub MakeRcRoot_(ByRef RcRoot As XmlElement, ByVal kk As String)
        Dim RcDoc As New XmlDocument
        ' The rc root is created in a fresh document and not attached to it; operation data goes
        ' under the "d" child, while links and pictures hang directly on rc.
        RcRoot = RcDoc.CreateElement("rc")

        Dim DataNode As System.Xml.XmlElement
        DataNode = NewNode(RcRoot, "d")
        MakeRcRoot_ops(DataNode, kk)
        MakeRcRoot_links(RcRoot, kk)
        MakeRcRoot_pics(RcRoot, kk)
    End Sub

    ''' <summary>
    ''' 生成一个节点，并挂在父节点上
    ''' </summary>
    ''' <param name="PNode"></param>要在其上挂节点的父节点
    ''' <param name="tag"></param>节点标记
    ''' <param name="atts"></param>两两一组，第一个是属性名，第二个是属性值
    ''' <returns></returns>返回挂上的子节点
    ''' <remarks></remarks>
    Private Function NewNode(ByRef PNode As XmlElement, ByVal tag As String, ByVal ParamArray atts() As Object) As XmlElement
        ' The new element is created in the parent's own document and appended before any
        ' attributes are set; atts is read as name/value pairs, e.g. ("i","12","s","1") sets
        ' i="12" and s="1".
        Dim PDoc As XmlDocument = PNode.OwnerDocument
        Dim newElem As XmlElement = PDoc.CreateElement(tag)
        PNode.AppendChild(newElem)
        Dim i, attLen As Integer
        attLen = atts.GetLength(0)
        If attLen = 0 Then Return newElem
        attLen = CInt(attLen / 2)
        With newElem
            For i = 0 To attLen - 1
                .SetAttribute(atts(i * 2), atts(i * 2 + 1))
            Next
        End With
        Return newElem
    End Function

#Region " Code for ProcView_ and it's subs. "

    ''' <summary>
    ''' Applies access and view settings to the tp tree: print rights and sheet print properties,
    ''' lock/hide styles, CSS and format ids on fields, rule input variables and link fields. Only
    ''' the format step is skipped for read-only books.
    ''' </summary>
    Public Sub ProcView_(ByRef thisBook As BookProp _
            , ByRef tpRoot As XmlElement _
            , ByRef printProp As String _
            , ByRef inputsRoot As XmlElement _
            , ByVal bNoClearDetail As Boolean _
            , ByVal sLockFlds As String _
            , ByVal sHideFlds As String)
        '设置打印权限
        Dim tmp_bPrintTmpOk As Boolean  '用于获取而忽略的参数。
        Dim acMgr As New ESCore.ESACMgr
        acMgr.connect(thisConn.m_state)
        ' UserTmpAcl writes canPrintCase into thisBook; the template-print flag it also returns is
        ' not used.
        If Not acMgr.UserTmpAcl(thisConn.m_state.userId, thisBook.RtId, tmp_bPrintTmpOk, thisBook.canPrintCase) Then
            Err.Raise(acMgr.errNumber, , acMgr.errDescription)
        End If

        'Form()的主状态过程：根据新旧案卷、存在情况，还有操作权限确定None、ReadOnly、Edit状态。
        If thisBook.canPrintCase Then
            Dim sps As New ESCore.ESSheetProps
            sps.conn(thisConn.m_state)
            sps.init(thisBook.RtId, 0)
            sps.Load()
            ' printProp stays Nothing when the sheet has no stored properties or printing is not
            ' allowed.
            If Not sps.Prop Is Nothing Then
                printProp = sps.Prop.xml
            End If
            sps = Nothing
        End If

        '_flds和linkFlds是case_FillProp得到的

        '将所有的事实描述信息，包括：待生成xml节点引用，隐藏，锁定，盖章
        Dim tsNode As XmlElement
        ' The "ts" node is the table tree that MakeTpRoot_ appended to tpRoot.
        tsNode = tpRoot.SelectSingleNode("ts")
        case_setArea(tsNode, sLockFlds, sHideFlds, thisBook.IsReadOnly)

        '第二步，在imgHeight的计算起来之后，再一次性设置其他信息。
        Dim cssNode As XmlElement = tpRoot.SelectSingleNode("WebContent/css") '这里取得的是xml格式
        If Not (cssNode Is Nothing) Then
            setFldCss(tsNode, cssNode)
        End If
        Dim chartsNode As XmlElement = tpRoot.SelectSingleNode("WebContent/charts")
        Dim bkNode As XmlElement = tpRoot.SelectSingleNode("WebContent/bk")
        If Not (chartsNode Is Nothing) Then
            setSheetToNo(chartsNode, bkNode)
        End If
        If Not thisBook.IsReadOnly Then
            Dim stsRoot As XmlElement
            stsRoot = tpRoot.SelectSingleNode("WebContent/sts")
            setFldFormat(stsRoot, tsNode)
        End If
        ' Always replaces inputsRoot with a new node built from the cached rule queries.
        GetInputParaInRules(inputsRoot)
        thisBook.LinkFlds = GetLinkFlds() '计算一个逗号分隔的所有链接字段
    End Sub

    ''' <summary>
    ''' Collects, across all cached tables and fields (1-based), the ids of every field whose
    ''' linkType is not noLink, separated by commas.
    ''' </summary>
    Private Function GetLinkFlds() As String
        Dim rtn As String = ""
        Dim xlTab As ESCore.ESxlTable
        Dim xlFld As ESCore.ESxlField
        For i As Integer = 1 To m_oESTabs.Count
            xlTab = m_oESTabs.item(i)
            For j As Integer = 1 To xlTab.Fields.Count
                xlFld = xlTab.Fields.item(j)
                If xlFld.linkType <> ESCore.Enum_LinkType.noLink Then
                    inc.pubfunc.f_appItemToList(xlFld.Id, rtn, ",", False)
                End If
            Next
        Next
        Return rtn
    End Function

#Region " Set table area: hidden, imgHeight. "
    Private Sub case_setArea(ByRef tsNode As XmlElement, ByVal sLockFlds As String, ByVal sHiddenFlds As String, ByVal isReadOnly As Boolean)
        Dim fNodes As XmlNodeList
        Dim fNode As XmlElement

        ' Lock styles apply only to editable books. The XPath wraps the list in commas so that
        ' whole ids match: for "3,5", @i=5 finds ",5," in ",3,5,", while @i=35 does not match.
        If Not isReadOnly AndAlso Not sLockFlds Is Nothing AndAlso sLockFlds.Length > 0 Then
            '锁定的
            fNodes = tsNode.SelectNodes("t/f[contains('," & sLockFlds & ",',concat(',',@i,','))]")
            For Each fNode In fNodes
                fNode.SetAttribute("s", editStyle.disableEdit)
            Next
        End If

        If Not sHiddenFlds Is Nothing AndAlso sHiddenFlds.Length > 0 Then
            '一般是盖章后要隐藏原内容输入域,但应该在html中接着保留原值，作为盖章后返回数据的备份用
            Dim sas() As String = sHiddenFlds.Split(";")
            Dim i As Integer
            Dim flds As String = ","
            If sas.Length > 0 Then
                For i = 0 To sas.Length - 1
                    If sas(i).Length > 0 Then
                        flds = flds & sas(i).Substring(sas(i).IndexOf(":") + 1) & ","
                    End If
                Next
            End If

            ' Hiding runs after locking and also for read-only books, so a field in both lists
            ' ends up hidden.
            fNodes = tsNode.SelectNodes("t/f[contains('" & flds & "',concat(',',@i,','))]")
            For Each fNode In fNodes
                fNode.SetAttribute("s", editStyle.hidden)
            Next
        End If

    End Sub
#End Region

   
#Region " set map-table's template "
    ''' <summary>
    ''' For each css xl entry with a non-empty flds list, every listed field id that exists in ts
    ''' gets that entry's id as its "xl" attribute; when a field is listed twice, the later entry
    ''' wins.
    ''' </summary>
    Private Sub setFldCss(ByRef tsNode As XmlElement, ByRef cssNode As XmlElement)
        '^ <old macro: setTmpRule > 
        '解释设计时指定的Part.TmpRule，放入ActiveMap,ActiveTable中
        'Set the Map and Tbl properties

        Dim s As Integer
        Dim oFs() As String

        If cssNode Is Nothing Then
            Return
        End If
        Dim xlId As String = ""
        Dim flds As String
        Dim cssNodeList As XmlNodeList = cssNode.SelectNodes("xl[@flds!='']")

        For Each cssXl As XmlElement In cssNodeList
            xlId = cssXl.Attributes("id").Value
            flds = cssXl.GetAttribute("flds")
            oFs = flds.Split(",")
            For s = 0 To UBound(oFs, 1)
                Dim fNode As XmlElement = tsNode.SelectSingleNode("t/f[@i='" & oFs(s) & "']")
                If Not (fNode Is Nothing) Then
                    fNode.SetAttribute("xl", xlId)
                End If
            Next
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Same mapping as setFldCss, but for format entries: listed fields get the st id in their "st"
    ''' attribute, and ids with no matching field are skipped.
    ''' </summary>
    Private Sub setFldFormat(ByRef stsRoot As XmlElement, ByRef tsNode As XmlElement)
        '^ <old macro: getFmts > 

        Dim s As Integer
        Dim oFs

        If stsRoot Is Nothing Then Return
        Dim stsNodeList As XmlNodeList = stsRoot.SelectNodes("st[@flds!='']")
        Dim stId As String = ""
        Dim flds As String
        For Each stNode As XmlElement In stsNodeList
            stId = stNode.Attributes("id").Value
            flds = stNode.GetAttribute("flds")
            oFs = flds.Split(",")
            For s = 0 To UBound(oFs, 1)
                Dim fNode As XmlElement = tsNode.SelectSingleNode("t/f[@i='" & oFs(s) & "']")
                If Not (fNode Is Nothing) Then fNode.SetAttribute("st", stId)
            Next
        Next

    End Sub
#End Region
    Private Sub setSheetToNo(ByVal chartsNode As XmlElement, ByVal bkNode As XmlElement)

    End Sub

    ''' <summary>
    ''' Builds one InputVars node for each rule with non-empty InputVars. Each comma part such as
    ''' "dt[d" yields name "dt" and bt "d" (the first character after "["); parts without "[" are
    ''' skipped and never appended.
    ''' </summary>
    Private Sub GetInputParaInRules(ByRef inputsRoot As XmlElement)
        Dim parts
        Dim a_i, p_i As Integer
        Dim a_b As String
        Dim p_a_InputVarsNode, InputVarsNode As XmlElement
        Dim qry As ESCore.ESRuleQry
        Dim inputVar As String

        Dim varName As String = ""

        Dim theDoc As XmlDocument = New XmlDocument()
        inputsRoot = theDoc.CreateElement("allInputVars")
        For i As Integer = 1 To m_oRuleQrys.Count
            qry = CType(m_oRuleQrys.item(i), ESCore.ESRuleQry)
            With qry
                inputVar = .InputVars
                If inputVar <> "" Then
                    InputVarsNode = theDoc.CreateElement("InputVars")
                    inputsRoot.AppendChild(InputVarsNode)
                    InputVarsNode.SetAttribute("id", .RuleId)
                    InputVarsNode.SetAttribute("rulename", .RuleName)
                    parts = Split(inputVar, ",")
                    For a_i = 0 To UBound(parts)
                        p_a_InputVarsNode = theDoc.CreateElement("InputVar")
                        p_i = InStr(1, parts(a_i), "[")
                        If p_i = 0 Then
                            Continue For
                        End If
                        varName = Mid(parts(a_i), 1, p_i - 1)
                        a_b = Mid(parts(a_i), p_i + 1, 1)
                        p_a_InputVarsNode.SetAttribute("name", varName)
                        p_a_InputVarsNode.SetAttribute("bt", a_b)
                        InputVarsNode.AppendChild(p_a_InputVarsNode)
                    Next
                End If
            End With
        Next

    End Sub
#Region " menu "
    '不能读改案卷的菜单处理
    Private Function testIsReadOnly() As Boolean
        Return True
    End Function
''' <summary>
''' Read-only and query-only books start from the all-hidden set, and query-only books then show
''' btnQry. Otherwise btnQry is hidden, and the temp-save and return buttons are hidden when the
''' right is missing or there is no work item. Because of the Add calls, a second call on the same
''' maMenus raises on duplicate keys.
''' </summary>
Public Sub dealMenu(ByVal thisBook As BookProp)

    If thisBook.IsReadOnly Then
        dealMenu_hideAllBtn()
    Else
        If thisBook.QryOnly Then
            dealMenu_hideAllBtn()
            If maMenus.ContainsKey("btnQry") Then
                maMenus("btnQry") = "show"
            End If
        Else
            maMenus.Add("btnQry", "hidden")

            If Not thisBook.WiId = "" Then

                If Not thisBook.CanSaveTempWi Then
                    maMenus.Add("btnSaveTempWi", "hidden")
                End If

                If Not thisBook.CanUntreadWi Then
                    maMenus.Add("btnUntreadWi", "hidden")
                End If

            Else
                maMenus.Add("btnSaveTempWi", "hidden")
                maMenus.Add("btnUntreadWi", "hidden")

            End If
        End If


        ' With manual rules, the rules button is only switched to "show" when an entry already
        ' exists. Without them, the indexer assignment adds or replaces the "disable" entry, so no
        ' duplicate-key error can occur.
        If thisBook.hasRulesManual Then
            If maMenus.ContainsKey("btnAppRules") Then

                maMenus("btnAppRules") = "show"

            End If
        Else
            If maMenus.ContainsKey("btnQry") Then
                maMenus("btnAppRules") = "disable"
            Else
                maMenus.Add("btnAppRules", "disable")
            End If
        End If

    End If

    '还要明细初始情况下才起作用，后来编辑过后不按本条设置
    If (Not thisBook.canPrintCase) Or (m_oTmp.Prop.NoSaveNoPrint And thisBook.IsNew) Then
        maMenus.Add("tbtn_print", "disable")
        maMenus.Add("tbtn_print_preview", "disable")
        maMenus.Add("tbtn_print_custom", "disable")
    End If
    
    If thisBook.WiId = "" Then maMenus.Add("btnSchedule", "hidden")

    ' Reloads the table list, replacing the cached one, so the save check below reflects the
    ' current tables for this template.
    m_oESTabs = New ESCore.ESxlTables
    m_oESTabs.connect(thisConn.m_state, thisConn.conn)
    If Not m_oESTabs.GetAll(thisBook.RtId, thisConn.conn) Then
        Err.Raise(m_oESTabs.errNumber, , m_oESTabs.errDescription)
    End If

    ' The guard avoids adding btnSave twice when the all-hidden set already contains it.
    If m_oESTabs.Count = 0 AndAlso Not maMenus.ContainsKey("btnSave") Then
        maMenus.Add("btnSave", "disable")
    End If

    

End Sub
Public Sub dealRuleMenu(ByVal btnName As String, ByVal sText As String)

    ' Add raises if the same button name is registered twice.
    maRuleMenus.Add(btnName, sText)

End Sub

Private Sub dealMenu_hideAllBtn()

    ' Uses Add, so this must run on a maMenus that holds none of these five keys.
    maMenus.Add("btnSave", "hidden")
    maMenus.Add("btnQry", "hidden")
    maMenus.Add("btnSaveTempWi", "hidden")
    maMenus.Add("btnUntreadWi", "hidden")
    maMenus.Add("btnAppRules", "disable")
    
End Sub

    '获取主要信息
Public Sub GetTreeInfo(ByRef clientHash As Hashtable, ByRef tpRoot As XmlElement, ByRef tsNode As XmlElement)

    ' Clears clientHash first, so a call that finds no editable tree fields leaves it empty with
    ' no "treeSpec" entry.
    clientHash.Clear()

    Dim fNode As XmlElement
    Dim nodeList As XmlNodeList

    ' Only fields that can be written or take new images, and that have a non-empty tree
    ' attribute, are considered.
    nodeList = tsNode.SelectNodes("t/f[(@s=" & editStyle.canWrite & " or @s=" & editStyle.newImg & ") and @tree!='']")

    If nodeList.Count = 0 Then
        Exit Sub
    End If

    For Each fNode In nodeList

        With New ES.Field(fNode)

            If Not .tree Is Nothing Then
                
                If Not clientHash.ContainsKey("treeSpec") Then
                    clientHash.Add("treeSpec", New Hashtable())
                End If

                Dim treeSpec As Hashtable = clientHash("treeSpec")

                ' Keyed by "tree,fieldId", so each tree/field pair is recorded once; the value is
                ' an ArrayList of the field id and a comma-joined list.
                If Not treeSpec.ContainsKey(.tree & "," & .fieldId) Then

                    Dim stpara As String = .tpara
                    Dim Retpara As String = ""

                    If Not stpara Is Nothing Then

                        ' Each id in tpara is looked up in tpRoot, and the value that field gives
                        ' for the current field's tabId is appended, separated by commas.
                        For Each tappened As String In stpara.Split(",")
                            Dim tfld As ES.Field = New ES.Field(tpRoot, tappened)
                            If Retpara.Length > 0 Then Retpara += ","
                            Retpara += tfld(.tabId)
                        Next

                    End If

                    Dim para As New ArrayList(2)
                    para.Add(.fieldId)
                    para.Add(Retpara)
                    treeSpec.Add(.tree & "," & .fieldId, para)

                    clientHash("treeSpec") = treeSpec

                End If

            End If

        End With

   
    Next

End Sub




#End Region

    Public Enum clickedBtnSave
        notClicked = 0
        clicked = 1
    End Enum

End Class
