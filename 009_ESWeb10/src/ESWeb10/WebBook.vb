' Builds the data a web page needs to show one case of a template. NewBook opens an existing case
' or creates a new one, then loads the template, its tables and its manual rule queries, once per
' WebBook. It assembles a detached tp XML tree, marks locked, hidden, styled and formatted fields
' in it, and hands the result to a BaseBook. Helpers raise through Err.Raise, and NewBook catches
' those errors and reports them through errNumber and errDesc with a Nothing result. dealMenu
' later reads the same loaded template to fill maMenus with button states, so on one instance it
' must follow NewBook or loadFromSession.
Imports System.Xml
Imports EsWeb10.ES
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports ESCommon.CESEnum_DataType
Imports System.Data.Odbc


Namespace ESWeb10
    Partial Public Class WebBook

        ''' <summary>
        ''' NewBook clears this and errDesc at its start, and pushErr_ sets them on failure: the
        ''' lower layer's code, the COM error code, -190 when makeWeb is 0, or -201 for any other
        ''' exception. A caller reads them when NewBook returns Nothing.
        ''' </summary>
        Public errNumber As Integer
        Public errDesc As String
        Public WorkDir As String
        ''' <summary>
        ''' Maps a button name to "hidden", "show" or "disable" and is filled by dealMenu. Most keys
        ''' go in through Hashtable.Add, which throws ArgumentException on a key already present.
        ''' </summary>
        Public maMenus As New Hashtable
        Public maRuleMenus As New Hashtable
        ''' <summary>
        ''' Connection state shared by every component this class connects; the constructor may
        ''' replace its conn member with the local connection.
        ''' </summary>
        Private thisConn As connInfo
        Private m_oDba As ESCommon.IDBAccessor
        Private DBPub As New ESCommon.DBPub
        Private m_oEm As New ESCore.ESM
        ''' <summary>
        ''' Loaded lazily by TmpInstance_ together with m_oESTabs and m_oRuleQrys, all for the RtId
        ''' of the first book seen. Later calls reuse them, so one WebBook serves one template.
        ''' </summary>
        Private m_oTmp As ESCore.ESTmp
        ''' <summary>
        ''' dealMenu replaces this with a freshly loaded table set for the book's RtId.
        ''' </summary>
        Private m_oESTabs As ESCore.ESxlTables
        Private m_oFlds As New Scripting.Dictionary
        ''' <summary>
        ''' Filled by TmpInstance_ with the template's manual rule queries, narrowed by task when
        ''' wftId is positive. GetRulesManul_, GetRulesMenu_ and GetInputParaInRules all read this
        ''' collection.
        ''' </summary>
        Private m_oRuleQrys As ESCore.ESRules
        Private Const cstEmpty As String = "&nbsp;"
        Private Const cstTopStyle As String = "display:none;border:none;Z-INDEX:5;LEFT:40pt;OVERFLOW:hidden;POSITION:absolute;TOP:60pt;width:800;height:100;"
        Private Const cstLeftStyle As String = "display:none;border:none;Z-INDEX:6;LEFT:40pt;OVERFLOW:hidden;POSITION:absolute;TOP:60pt;Width:100;Height:500"
        Private Const cstMainStyle As String = "border:none;Z-INDEX:4;LEFT:40pt;OVERFLOW:hidden;POSITION:absolute;TOP:60pt;Height:500px;width:800"

        Private m_oRule As New Rules
        Private maSheetInfo As ArrayList
        Public Enum clickedBtnSave
            notClicked
            clicked
        End Enum
        ''' <summary>
        ''' connESM_ runs after the optional connection swap, so both the component connection and
        ''' m_oDba use the chosen connection. m_oDba must exist before case_FillPropFromLocal_ runs.
        ''' </summary>
        Public Sub New(ByRef conn As connInfo, ByRef localConn As dhRichClient3.cConnection)
            'localConn 是一个本地连接，不为空情况下，conn.connection使用此连接，而不建新的连接
            thisConn = conn
            If Not (localConn Is Nothing) Then
                thisConn.conn = localConn
            End If

            connESM_()
        End Sub

        ''' <summary>
        ''' Rebuilds a book from stored data without reopening the case. It still loads the template
        ''' through SetThisBookPropOnTmp_, so m_oTmp is ready for dealMenu.
        ''' </summary>
        Public Function loadFromSession(ByRef thisBookData As BookData) As BaseBook
            Dim thisBook As New BaseBook(thisConn, thisBookData, False)
            SetThisBookPropOnTmp_(thisBook.BookProp)

            Return thisBook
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
            m_oEm.connect(thisConn.m_state, thisConn.conn)
            m_oDba = DBPub.CreateDBA_Local(thisConn.conn)
        End Sub

        ''' <summary>
        ''' Picks the path by identifiers: a non-empty WiId or RcId opens the existing case,
        ''' otherwise a new case is created from RtId and IsNew is set. Either call fills the book's
        ''' ids and the out strings for locked, hidden and changed fields used later. On success the
        ''' BaseBook receives the tp tree, print properties, input-parameter tree and changed
        ''' fields.
        ''' </summary>
        Public Function NewBook(ByRef thisBook As BookProp, Optional ByVal userId As Integer = 0, Optional ByVal lastRepref As String = "", Optional ByVal lastKK As String = "", Optional ByVal TransPara As Hashtable = Nothing) As BaseBook
            ResetErr_()
            Dim baseOb As BaseBook, rcId As String = ""
            Dim sFieldsChanged As String = "", sFieldsLocked_yyyymmdd As String = "", sYears_yyyymmdd As String = ""
            Dim bIsAutoOpenNewWi As Boolean

            Try
                If thisBook.WiId <> "" Or thisBook.RcId <> "" Then      'CASE,CASET
                    If m_oEm.CaseOpen(thisBook.RcId, thisBook.WiId, thisBook.IsReadOnly, rcId, thisBook.RtId, rcId, _
                          bIsAutoOpenNewWi, thisBook.kk, thisBook.wftId, thisBook.wftName, thisBook.piId, _
                          sFieldsLocked_yyyymmdd, sYears_yyyymmdd, sFieldsChanged, thisBook.WiIsTempSaved, thisBook.isFirst, _
                          thisBook.bLogoutAfterCommit, thisBook.bSaveRetData) = False Then
                        pushErr_(m_oEm.errNumber, m_oEm.errDescription)
                        Return baseOb
                    End If
                Else            'CASEN
                    If m_oEm.CaseNew(thisBook.RtId, rcId, thisBook.RcId, thisBook.WiId, thisBook.piId, thisBook.wftId, thisBook.wftName, thisBook.kk, sFieldsLocked_yyyymmdd, sYears_yyyymmdd, sFieldsChanged, False, Nothing, userId, thisBook.bLogoutAfterCommit) = False Then
                        pushErr_(m_oEm.errNumber, m_oEm.errDescription)
                        Return baseOb
                    End If
                    thisBook.IsNew = True
                End If
                ' Loads the template once and copies its settings onto the book. This must run
                ' before the makeWeb check, which reads m_oTmp.
                SetThisBookPropOnTmp_(thisBook)


                ' A makeWeb of 0 stops here with error -190 and a Nothing result.
                If m_oTmp.Prop.makeWeb = 0 Then
                    pushErr_(-190, Resources.res.S00641)
                    Return baseOb
                End If
                ' Default caption; GetWiTaskInfo_ may replace it with the task's own save caption,
                ' so this assignment must come first.
                thisBook.btnSaveCaption = Resources.res.S00402


                '取任务需要的属性(是否可存草稿)

                Call GetWiTaskInfo_(thisBook)
                '--------------------------------------------------------------

                Dim bNoClearDetail As Boolean

                ' Runs after the case is opened, so IsNew and kk are already set. It may set
                ' bNoClearDetail and add to sFieldsChanged.
                Call ProcTransData_(thisBook, sFieldsChanged, lastRepref, lastKK, bNoClearDetail, TransPara)

                'MAKE web:
                Dim oTpRoot As XmlElement = Nothing, sPopPrintProp As String, oRcRoot As XmlElement = Nothing
                Call MakeTpRoot_(oTpRoot, thisBook)

                ' A hidden book skips the rule strings and view processing, so sPopPrintProp and
                ' oRcRoot stay Nothing. A read-only book skips only the manual rule strings.
                If thisBook.Visible Then
                    If thisBook.IsReadOnly = False Then
                        GetRulesManul_(thisBook.RulesManul)
                        GetRulesMenu_(thisBook.RulesMenu)
                    End If
                    ProcView_(thisBook, oTpRoot, sPopPrintProp, oRcRoot, bNoClearDetail, sFieldsLocked_yyyymmdd, sYears_yyyymmdd)
                End If

                ' The sixth argument is False only for a new book whose details are to be cleared:
                ' IsNew True and bNoClearDetail False give Not(True And True) = False. An opened
                ' case, or a new one that kept its details, gives True.
                baseOb = New BaseBook(oTpRoot, thisBook, thisConn, sPopPrintProp, oRcRoot, Not (thisBook.IsNew And (Not bNoClearDetail)), sFieldsChanged)

                'reset tpRoot while modify rule Qry while work step inst
                If Not baseOb Is Nothing Then
                    baseOb.moTpRootOld = oTpRoot
                End If

            Catch ce As System.Runtime.InteropServices.COMException
                ' Builds a message of the form Namespace.Type.Method: text from the TargetSite of
                ' the COM exception.
                pushErr_(ce.ErrorCode, ce.TargetSite.DeclaringType.FullName + "." + ce.TargetSite.Name + ": " + ce.Message)
                Return baseOb
            Catch ex As Exception
                pushErr_(-201, ex.Message)
                Return baseOb
            End Try

            Return baseOb
        End Function

        ''' <summary>
        ''' Asks Rules.GetQryRules for the filter and field list of the manual rules and returns
        ''' them as filter|fields. With no rule queries, or when either part comes back empty, the
        ''' ByRef argument is left unchanged.
        ''' </summary>
        Private Sub GetRulesManul_(ByRef RulesManul As String)
            If Me.m_oRuleQrys.Count = 0 Then Exit Sub
            Dim sFilter As String = ""
            Dim sFldsManul As String = ""
            Rules.GetQryRules(Me.m_oRuleQrys, sFilter, RulesType.manual, sFldsManul)

            If sFilter.Length = 0 OrElse sFldsManul.Length = 0 Then Exit Sub
            RulesManul = sFilter + "|" + sFldsManul
        End Sub

        ''' <summary>
        ''' Collects, in rule order, the RuleId and RuleName of each rule query whose Op passes
        ''' f_itemExists for the manual type and whose appMenu is set, and returns them as
        ''' ids|names. If none qualify, the argument is left unchanged.
        ''' </summary>
        Private Sub GetRulesMenu_(ByRef RulesMenu As String)
            If Me.m_oRuleQrys.Count = 0 Then Exit Sub
            Dim sIds As String = ""
            Dim sNames As String = ""
            For i As Integer = 1 To Me.m_oRuleQrys.Count
                If inc.pubfunc.f_itemExists(RulesType.manual, Me.m_oRuleQrys.item(i).Op, ",") Then
                    If CType(Me.m_oRuleQrys.item(i), ESCore.ESRuleQry).appMenu Then
                        inc.pubfunc.f_appItemToList(Me.m_oRuleQrys.item(i).RuleId, sIds, ",")
                        inc.pubfunc.f_appItemToList(Me.m_oRuleQrys.item(i).RuleName, sNames, ",")
                    End If
                End If
            Next
            If sIds.Length = 0 OrElse sNames.Length = 0 Then Exit Sub
            RulesMenu = sIds + "|" + sNames
        End Sub

        ''' <summary>
        ''' fn joins RtId and version with a dot, so RtId 12 and version 3 give "12.3". LockFormula
        ''' is True for any non-zero template setting.
        ''' </summary>
        Private Sub SetThisBookPropOnTmp_(ByRef thisBook As BookProp)
            TmpInstance_(thisBook)
            thisBook.RtName = m_oTmp.rtName
            thisBook.version = m_oTmp.version
            thisBook.fn = thisBook.RtId & "." & CStr(thisBook.version)
            thisBook.QryOnly = m_oTmp.qryOnly
            thisBook.LockFormula = Not (m_oTmp.Prop.LockFormula = 0)
        End Sub

        ''' <summary>
        ''' noClear is tried only for a non-link new book when lastRepref equals RtId and lastKK is
        ''' non-empty. TransData runs afterwards whenever transfer data and TransPara exist, and
        ''' both calls receive sChangedFlds and thisBook.kk.
        ''' </summary>
        Private Sub ProcTransData_(ByVal thisBook As BookProp, ByRef sChangedFlds As String, ByVal lastRepref As String, ByVal lastKK As String, ByRef bNoClearDetail As Boolean, ByVal TransPara As Hashtable)
            '不是Link状态,并且是NewBook和上次的RT相同，则留下不Clean的细节
            If thisBook.IsLink = False And thisBook.IsNew = True Then
                If lastRepref IsNot Nothing AndAlso lastKK IsNot Nothing AndAlso lastRepref = thisBook.RtId AndAlso lastKK.Length > 0 Then
                    noClear(lastKK, thisBook.kk, bNoClearDetail, sChangedFlds)
                End If
            End If

            'IF has TransData， then Trans (override 1&2)
            If thisBook.hasTransData AndAlso TransPara IsNot Nothing Then
                TransData(TransPara, sChangedFlds, thisBook.kk)
            End If
        End Sub

        ''' <summary>
        ''' Loads the task by wftId and raises if that fails. Any co-manner flag other than sequence
        ''' allows a temp save, while untread needs an opened case, a task with canReturn, and
        ''' isFirst other than 2.
        ''' </summary>
        Private Sub GetWiTaskInfo_(ByRef thisBook As BookProp)
            ' Task settings apply only to an editable work item (a new case's first one too); other cases keep the defaults.
            If thisBook.WiId <> "" And thisBook.IsReadOnly = False Then

                Dim otsk As New ESCore.ESwfTask
                otsk.connect(thisConn.m_state)
                If Not otsk.GetOne(thisBook.wftId, Nothing, True) Then
                    Err.Raise(otsk.errNumber, , otsk.errDescription)
                End If
                If otsk.flag <> ESCore.CESEnum_wftaskCoManner.sequence Then thisBook.CanSaveTempWi = True

                If thisBook.IsNew = False And otsk.canReturn = True And Not (thisBook.isFirst = 2) Then   '20030105改,对非finished的任务都可以撤回,但它自己挂起的任务不能退
                    thisBook.CanUntreadWi = True
                End If


                If thisBook.IsNew = False Then
                    '有WiId的JustNew状态是,本任务是自动生成的,没有被挂起过
                    thisBook.IsNewWi = Not thisBook.WiIsTempSaved
                End If

                If otsk.saveCaption.Length > 0 Then thisBook.btnSaveCaption = otsk.saveCaption
            End If
        End Sub


        ''' <summary>
        ''' Only on the first call, loads the template and its properties, its tables, and its
        ''' manual rule queries from the book's RtId, raising on any failed load. Later calls return
        ''' the cached m_oTmp whatever RtId is passed.
        ''' </summary>
        Private Function TmpInstance_(ByVal thisBook As BookProp) As ESCore.ESTmp
            If m_oTmp Is Nothing Then
                m_oTmp = New ESCore.ESTmp
                If Not m_oTmp.GetOne_Local(thisBook.RtId, thisConn.conn) Then
                    Err.Raise(m_oTmp.errNumber, , m_oTmp.errDescription)
                End If
                If Not m_oTmp.GetProp_Local(thisConn.conn, thisBook.RtId) Then
                    Err.Raise(m_oTmp.errNumber, , m_oTmp.errDescription)
                End If


                m_oESTabs = New ESCore.ESxlTables
                m_oESTabs.connect(thisConn.m_state, thisConn.conn)

                If Not m_oESTabs.GetAll(thisBook.RtId, thisConn.conn) Then 'case
                    Err.Raise(m_oESTabs.errNumber, , m_oESTabs.errDescription)
                End If

                m_oRuleQrys = New ESCore.ESRules
                m_oRuleQrys.conn(thisConn.m_state)

                Dim uFil As ESCore.CESType_FilterRule

                uFil.rtIds = thisBook.RtId
                uFil.RuleType = RulesType.manual

                ' wftId goes into the filter only when positive, so a book without a task sends a
                ' filter with no task id.
                If thisBook.wftId > 0 Then uFil.wftId = thisBook.wftId
                m_oRuleQrys.setFilter(uFil)
                If Not m_oRuleQrys.GetAllRuleQrys(thisConn.conn) Then
                    Err.Raise(m_oRuleQrys.errNumber, , m_oRuleQrys.errDescription)
                End If
            End If
            Return m_oTmp
        End Function


        ''' <summary>
        ''' Builds a detached tp element: its first child is the template's css root, and its second
        ''' is the root of the table XML generated for this task. The same XmlDocument is reloaded
        ''' for the second part, which leaves TpRoot intact because TpRoot was never attached to
        ''' that document. An empty css string raises.
        ''' </summary>
        Private Sub MakeTpRoot_(ByRef TpRoot As XmlElement, ByVal thisBook As BookProp)
            Dim tpTable0 As XmlElement
            Dim tp As New ESCore.ESTmp
            tp.conn(thisConn.m_state)

            Dim sCss As String = tp.GetCss(thisBook.RtId)
            If Len(sCss) = 0 Then
                Err.Raise(-1, , "模板格式未保存过。")
            End If
            Dim TpDoc As New Xml.XmlDocument
            TpDoc.LoadXml(sCss)
            Dim sheetCss As XmlElement = TpDoc.DocumentElement

            TpRoot = TpDoc.CreateElement("tp")
            TpRoot.AppendChild(sheetCss)
            TpRoot.SetAttribute("popprint", CStr(m_oTmp.Prop.PromptPrint))

            Dim sRcField As String = case_FillPropFromLocal_(thisBook.RtId)
            Dim sXml As String = m_oESTabs.GenerateXML(True, thisBook.wftId, sRcField).xml

            TpDoc.LoadXml(sXml)
            tpTable0 = TpDoc.DocumentElement
            TpRoot.AppendChild(tpTable0)

            If thisBook.Visible Then
                'for webShowAllFmlaInTree-----------------------
                Dim myNodeList As XmlNodeList = tpTable0.SelectNodes("t/f[@s!='']")
                If myNodeList.Count > 0 Then
                    Dim myNode As XmlElement
                    For Each myNode In myNodeList
                        myNode.SetAttribute("s", CStr(ExcelView.stdType2TdStyle(CInt(myNode.GetAttribute("s")), editStyle.textbox)))
                    Next
                End If
                '-----------------------------------------

                GetTreeParas(tpTable0, thisBook.RtId)
            End If

        End Sub

        ''' <summary>
        ''' Selects the Rt_FillProp rows whose rtId matches and returns Fields(1) of the first row,
        ''' or an empty string when none exists. Only element 1 of the two-element column array is
        ''' filled. The result is passed to GenerateXML.
        ''' </summary>
        Private Function case_FillPropFromLocal_(ByVal rtId As String) As String
            Dim dbColRtClsid(1) As ESCommon.CESType_dbCol
            Dim sRtRcField As String = ""

            DBPub.SetDbCol(dbColRtClsid(1), rtId, "rtId")
            Dim rst As ESCommon.IRecordset = m_oDba.SelectTable("Rt_FillProp", "*", dbColRtClsid)

            If Not rst.EOF Then sRtRcField = rst.Fields(1)

            Return sRtRcField
        End Function

        '//把f_PK00_##->##

        Private Function GetRtfIdInPara_(ByVal s As String) As String
            If s.StartsWith("<") Then                     '-----
                s = s.Substring(1, s.Length - 2)        'for compatible
            End If
            If s.StartsWith("F") Then
                s = s.Substring(1)
            End If
            Return s
        End Function

        ''' <summary>
        ''' Creates the rc root in a new document. Its d child gets the ops and the root gets the
        ''' links and then the pics, all built from kk by three helpers.
        ''' </summary>
        Private Sub MakeRcRoot_(ByRef RcRoot As XmlElement, ByVal kk As String)
            Dim rcDoc As New Xml.XmlDocument
            RcRoot = rcDoc.CreateElement("rc")

            Dim crNode As XmlElement = NewNode(RcRoot, "d")

            Call MakeRcRoot_ops(crNode, kk)
            Call MakeRcRoot_links(RcRoot, kk)
            Call MakeRcRoot_pics(RcRoot, kk)
        End Sub

        ''' <summary>
        ''' Attributes arrive as name, value pairs in atts, so NewNode(p, "x", "id", 5) appends an x
        ''' element with id="5" to p. With no atts the bare element is returned. The element is
        ''' created by p's owner document, so it can be appended directly.
        ''' </summary>
        Private Function NewNode(ByRef PNode As XmlElement, ByVal tag As String, ByVal ParamArray atts() As Object) As XmlElement
            Dim cDoc As XmlDocument = PNode.OwnerDocument
            Dim newElem As XmlElement = cDoc.CreateElement(tag)
            PNode.AppendChild(newElem)
            Dim i As Integer
            Dim iAttsCount As Integer = atts.GetLength(0)
            If iAttsCount = 0 Then Return newElem
            iAttsCount = iAttsCount / 2
            With newElem
                For i = 0 To iAttsCount - 1
                    .SetAttribute(CStr(atts(i * 2)), CStr(atts(i * 2 + 1)))
                Next
            End With
            Return newElem
        End Function

        ''' <summary>
        ''' Checks the user's template access first, which also sets canPrintCase, raising on
        ''' failure; only then are print properties read. The ts field tree is then marked for
        ''' locked and hidden fields, css classes and, for editable books, formats, before the rule
        ''' input tree and the link-field list are built.
        ''' </summary>
        Public Sub ProcView_(ByRef thisBook As BookProp, ByRef tpRoot As Xml.XmlElement, ByRef printProp As String, ByRef inputsRoot As XmlElement, ByVal bNoClearDetail As Boolean, ByVal sLockFlds As String, ByVal sHideFlds As String)
            Dim m As New ESCore.ESACMgr
            m.connect(thisConn.m_state)

            If Not m.UserTmpAcl(thisConn.m_state.userId, thisBook.RtId, , thisBook.canPrintCase) Then
                Err.Raise(m.errNumber, , m.errDescription)
            End If
            If thisBook.canPrintCase Then
                Dim sheetProps As New ESCore.ESSheetProps
                sheetProps.conn(thisConn.m_state)
                sheetProps.init(thisBook.RtId)
                sheetProps.Load()
                If Not sheetProps.Prop Is Nothing Then
                    printProp = sheetProps.Prop.xml
                End If
                sheetProps = Nothing
            End If

            Dim chartsNode As XmlElement, bkNode As XmlElement
            Dim cssNode As XmlElement
            Dim tsNode As XmlElement = tpRoot.SelectSingleNode("ts")

            ' sLockFlds and sHideFlds are the locked and hidden field strings that CaseOpen or
            ' CaseNew returned to NewBook.
            case_setArea(tsNode, sLockFlds, sHideFlds, thisBook.IsReadOnly)
            cssNode = tpRoot.SelectSingleNode("WebContent/css")
            If cssNode IsNot Nothing Then setFldCss(tsNode, cssNode)

            chartsNode = tpRoot.SelectSingleNode("WebContent/charts")
            bkNode = tpRoot.SelectSingleNode("WebContent/bk")
            If chartsNode IsNot Nothing Then setSheetToNo(chartsNode, bkNode)
            Dim stsNode As XmlElement
            If Not thisBook.IsReadOnly Then
                stsNode = tpRoot.SelectSingleNode("WebContent/sts")
                setFldFormat(stsNode, tsNode)
            End If

            GetInputParaInRules(inputsRoot)
            thisBook.LinkFlds = GetLinkFlds()
        End Sub

        ''' <summary>
        ''' Walks every field of every loaded table, using 1-based indexes on both collections. It
        ''' lists the Id of each field whose linkType is not notLink, with a comma as separator.
        ''' </summary>
        Private Function GetLinkFlds() As String
            Dim fld As ESCore.ESxlField
            Dim tb As ESCore.ESxlTable
            Dim i As Integer, j As Integer
            Dim res As String = ""
            For i = 1 To m_oESTabs.Count
                tb = m_oESTabs.item(i)
                For j = 1 To tb.Fields.count()
                    fld = tb.Fields.item(j)
                    If fld.linkType <> ESCore.Enum_LinkType.notLink Then
                        inc.pubfunc.f_appItemToList(CStr(fld.Id), res, ",", False)
                    End If
                Next
            Next
            Return res
        End Function

        Private Sub case_setArea(ByRef tsNode As XmlElement, ByVal sLockFlds As String, ByVal sHiddenFlds As String, ByVal isReadOnly As Boolean)
            Dim aFlds As Array
            Dim sFilter As String
            Dim i As Integer
            Dim fldNodeList As XmlNodeList
            Dim fldNode As XmlElement
            sFilter = ","

            If Not isReadOnly And sLockFlds IsNot Nothing AndAlso sLockFlds.Length > 0 Then
                fldNodeList = tsNode.SelectNodes("t/f[contains('," & sLockFlds & ",',concat(',',@i,','))]")

                For Each fldNode In fldNodeList
                    fldNode.SetAttribute("s", -1)
                Next
            End If

            If sHiddenFlds IsNot Nothing AndAlso sHiddenFlds.Length > 0 Then
                ''''sHiddenFlds:  1:sum(f0001*f0002);3:sum(...)

                aFlds = sHiddenFlds.Split(";")
                If aFlds.Length > 0 Then
                    For i = 0 To aFlds.Length - 1
                        If CStr(aFlds(i)).Length > 0 Then
                            ' Each ';' segment adds the text after its first ':', so "1:a;3:b"
                            ' builds ",a,b,". A segment without ':' is added whole because IndexOf
                            ' returns -1, and empty segments are skipped.
                            sFilter &= CStr(aFlds(i)).Substring(CStr(aFlds(i)).IndexOf(":") + 1) & ","
                        End If
                    Next
                End If
                fldNodeList = tsNode.SelectNodes("t/f[contains('" & sFilter & "',concat(',',@i,','))]")
                For Each fldNode In fldNodeList
                    fldNode.SetAttribute("s", -3)
                Next
            End If

        End Sub

        ''' <summary>
        ''' For each xl entry with a non-empty flds list, sets xl to the entry's id on every listed
        ''' field found in ts. A field listed under several entries keeps the last one.
        ''' </summary>
        Private Sub setFldCss(ByRef tsNode As XmlElement, ByRef cssNode As XmlElement)
            Dim aFlds As String()
            Dim i, iCnt As Integer
            Dim xlNode As XmlElement
            Dim fldNode As XmlElement
            Dim xlNodeList As XmlNodeList
            Dim xlName, xlFlds As String
            If cssNode Is Nothing Then Exit Sub
            xlName = ""
            xlNodeList = cssNode.SelectNodes("xl[@flds!='']")
            For Each xlNode In xlNodeList
                xlName = xlNode.Attributes("id").Value
                xlFlds = xlNode.GetAttribute("flds")
                aFlds = xlFlds.Split(",")
                iCnt = UBound(aFlds)
                For i = 0 To iCnt
                    fldNode = tsNode.SelectSingleNode("t/f[@i='" & aFlds(i) & "']")
                    If Not fldNode Is Nothing Then
                        fldNode.SetAttribute("xl", xlName)
                    End If
                Next i
            Next
        End Sub

        ''' <summary>
        ''' Follows the same pattern as setFldCss for st entries and writes the st attribute;
        ''' ProcView_ calls it only for editable books.
        ''' </summary>
        Private Sub setFldFormat(ByRef stsRoot As XmlElement, ByRef tsNode As XmlElement)
            Dim aFlds
            Dim i, iCnt As Integer
            Dim stNode As XmlElement
            Dim fldNode As XmlElement
            Dim stNodeList As XmlNodeList
            Dim stName, stFlds As String
            If stsRoot Is Nothing Then Exit Sub
            stName = ""
            stNodeList = stsRoot.SelectNodes("st[@flds!='']")
            For Each stNode In stNodeList
                stName = stNode.Attributes("id").Value
                stFlds = stNode.GetAttribute("flds")
                aFlds = stFlds.Split(",")
                iCnt = UBound(aFlds)
                For i = 0 To iCnt
                    fldNode = tsNode.SelectSingleNode("t/f[@i='" & aFlds(i) & "']")
                    If Not fldNode Is Nothing Then
                        fldNode.SetAttribute("st", stName)
                    End If
                Next i
            Next
        End Sub

        ''' <summary>
        ''' Always replaces inputsRoot with a new allInputVars element, even when no rule has input
        ''' variables. Each rule query with non-empty InputVars adds one InputVars child carrying
        ''' its id and rulename, and each comma-separated entry adds one InputVar child.
        ''' </summary>
        Private Sub GetInputParaInRules(ByRef inputsRoot As XmlElement)
            Dim aParaNames
            Dim sTmp2 As String = ""
            Dim i, iCnt, j, k As Integer
            Dim inputsNode As XmlElement
            Dim ruleQry As ESCore.ESRuleQry
            Dim sInputVars As String   '"KKK:val,RRR:txt,  ...  ", 
            Dim quoNode As XmlElement
            Dim quoDoc As New Xml.XmlDocument

            Dim sParaName As String
            Dim sTp As String

            inputsRoot = quoDoc.CreateElement("allInputVars")
            For i = 1 To m_oRuleQrys.Count
                ruleQry = m_oRuleQrys.item(i)
                With ruleQry
                    sInputVars = .InputVars                     '"KKK:val,RRR:txt,  ...  "
                    If sInputVars <> "" Then
                        inputsNode = quoDoc.CreateElement("InputVars")
                        inputsRoot.AppendChild(inputsNode)
                        inputsNode.SetAttribute("id", .RuleId)
                        inputsNode.SetAttribute("rulename", .RuleName)

                        aParaNames = Split(sInputVars, ",")
                        iCnt = UBound(aParaNames)
                        For k = 0 To iCnt
                            quoNode = quoDoc.CreateElement("InputVar")
                            ' The name is the text before the first '[' and bt is the single
                            ' character after it, so "Amt[n]" gives name Amt and bt n.
                            j = InStr(1, aParaNames(k), "[")
                            sParaName = Mid(aParaNames(k), 1, j - 1)
                            sTp = Mid(aParaNames(k), j + 1, 1)
                            quoNode.SetAttribute("name", sParaName)
                            quoNode.SetAttribute("bt", sTp)
                            inputsNode.AppendChild(quoNode)
                        Next k
                    End If
                End With
            Next
        End Sub

        Private Sub setSheetToNo(ByVal chartsNode As XmlElement, ByVal bkNode As XmlElement)
        End Sub

        Private Function testIsReadOnly() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Read-only hides every button; query-only hides them too but shows btnQry; otherwise
        ''' btnQry is hidden and temp save and untread are hidden unless the task allowed them. It
        ''' needs m_oTmp from an earlier NewBook or loadFromSession, and a maMenus without these
        ''' keys, since Add throws on keys already present.
        ''' </summary>
        Public Sub dealMenu(ByVal thisBook As BookProp)
            If thisBook.IsReadOnly Then 'hide all menu btn
                dealMenu_hideAllBtn()
            Else

                If thisBook.QryOnly Then 'QryOnly=TRUE, 不可以编辑，不可以save,不可以提交，可以查询
                    dealMenu_hideAllBtn()
                    If maMenus.ContainsKey("btnQry") Then
                        maMenus("btnQry") = "show"
                    End If
                Else 'QryOnly=False,可以编辑，可以save，可以提交，
                    maMenus.Add("btnQry", "hidden")
                    If thisBook.WiId <> "" Then 'CASE
                        If thisBook.CanSaveTempWi = False Then 'hidden bTN save 
                            maMenus.Add("btnSaveTempWi", "hidden")
                        End If
                        If thisBook.CanUntreadWi = False Then 'hidden bTN save
                            maMenus.Add("btnUntreadWi", "hidden")
                        End If
                    Else 'CASEN
                        ' A case without a work item (a template without tasks) always hides temp-save and untread.
                        maMenus.Add("btnSaveTempWi", "hidden")
                        maMenus.Add("btnUntreadWi", "hidden")
                    End If
                End If
                ' For an editable book that is not query-only and has manual rules, btnAppRules
                ' gets no entry at all. Without manual rules it is set to disable, and the indexer
                ' adds the key when it is missing.
                If thisBook.hasRulesManual Then
                    If maMenus.ContainsKey("btnAppRules") Then
                        maMenus("btnAppRules") = "show"
                    End If
                Else 'has no menu rules
                    If maMenus.ContainsKey("btnQry") Then
                        maMenus("btnAppRules") = "disable"
                    Else
                        maMenus.Add("btnAppRules", "disable")
                    End If
                End If
            End If

            ' Printing is disabled when canPrintCase is False or when NoSaveNoPrint is set and the
            ' book is new. canPrintCase is set only by ProcView_, so a hidden book keeps whatever
            ' value it already had.
            If thisBook.canPrintCase = False Or _
            (m_oTmp.Prop.NoSaveNoPrint And thisBook.IsNew = True) Then

                maMenus.Add("tbtn_print", "disable")
                maMenus.Add("tbtn_print_preview", "disable")
                maMenus.Add("tbtn_print_custom", "disable")
            End If

            '没有WI只有Rc
            If thisBook.WiId = "" Then
                maMenus.Add("btnSchedule", "hidden")
            End If

            ' Reloads the tables for RtId, replacing the cached set. A template without tables
            ' gets btnSave disabled unless btnSave already has an entry.
            m_oESTabs = New ESCore.ESxlTables
            m_oESTabs.connect(thisConn.m_state, thisConn.conn)

            If Not m_oESTabs.GetAll(thisBook.RtId, thisConn.conn) Then 'case
                Err.Raise(m_oESTabs.errNumber, , m_oESTabs.errDescription)
            End If

            If m_oESTabs.Count = 0 AndAlso Not maMenus.ContainsKey("btnSave") Then
                maMenus.Add("btnSave", "disable")
            End If
        End Sub


        ''' <summary>
        ''' Add throws if btnName was already registered.
        ''' </summary>
        Public Sub dealRuleMenu(ByVal btnName As String, ByVal sText As String)
            maRuleMenus.Add(btnName, sText)
        End Sub

        Private Sub dealMenu_hideAllBtn()
            maMenus.Add("btnSave", "hidden")
            maMenus.Add("btnQry", "hidden")
            maMenus.Add("btnSaveTempWi", "hidden")
            maMenus.Add("btnUntreadWi", "hidden")
            maMenus.Add("btnAppRules", "disable")
        End Sub

        ''' <summary>
        ''' Clears clientHash and rebuilds it: under key treeSpec it holds a Hashtable keyed
        ''' "tree,fieldId", each value an ArrayList of the field id and a comma list built from the
        ''' field's tpara. When no field qualifies, clientHash stays empty with no treeSpec key. A
        ''' tree/field pair already present is skipped.
        ''' </summary>
        Public Sub GetTreeInfo(ByRef clientHash As Hashtable, ByRef tpRoot As XmlElement, ByRef tsNode As XmlElement)
            Dim fd As XmlElement
            Dim fo As ESWeb10.ES.Field
            clientHash.Clear()
            Dim uiFld As ESWeb10.ES.Field
            ' Search-text, tree-select and list fields that name a tree (a list field: its standard list) get entries.
            Dim fieldsWTree As XmlNodeList = tsNode.SelectNodes("t/f[(@s=" & editStyle.searchText & " or @s=" & editStyle.treeselect & " or @s=" & editStyle.list & ") and @tree!='']")
            If fieldsWTree.Count = 0 Then Exit Sub
            For Each fd In fieldsWTree
                Dim stdStyle As editStyle = CInt(fd.GetAttribute("s"))
                fo = New ESWeb10.ES.Field(fd)
                '-----------------------------
                If Not (fo.tree Is Nothing) Then 'for sumif and others with //@tree
                    If Not clientHash.ContainsKey("treeSpec") Then clientHash.Add("treeSpec", New Hashtable)
                    Dim treeHash As Hashtable = CType(clientHash.Item("treeSpec"), Hashtable)
                    If Not treeHash.ContainsKey(fo.tree & "," & fo.fieldId) Then
                        ' Each field id in tpara is looked up in tpRoot and contributes
                        ' uiFld(fo.tabId). For example, tpara "3,4" gives two such values joined
                        ' by a comma, and a missing tpara leaves ttpara empty.
                        Dim tpara As String = fo.tpara
                        Dim ttpara As String = ""
                        If Not tpara Is Nothing Then
                            Dim asFldIds As String() = tpara.Split(",")
                            For Each fldi As String In asFldIds
                                uiFld = New ESWeb10.ES.Field(tpRoot, fldi)
                                If ttpara.Length > 0 Then
                                    ttpara += ","
                                End If
                                ttpara += uiFld(fo.tabId)
                            Next
                        End If

                        Dim al As New ArrayList(2)

                        al.Add(fo.fieldId)
                        al.Add(ttpara)
                        treeHash.Add(fo.tree & "," & fo.fieldId, al) 'for fill up value
                        clientHash.Item("treeSpec") = treeHash

                    End If
                End If
            Next
        End Sub

    End Class
End Namespace
