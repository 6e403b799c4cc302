' Builds a filter-condition editor for one table: a header row, one row per condition restored
' from the XML in Session("filter"), then one blank row for each of the table's fields not already
' listed. Each row shows the table and field names, an operator drop-down and two value boxes, and
' carries hidden cells with ids, type, data type and item data. Page_Load rebuilds the rows on
' every request, so on the OK postback MarkFilter can read the same controls back. It turns each
' filled row into a cond element and stores the resulting XML in Session("filter") before the
' window closes.
Option Strict Off
Option Explicit On
Imports ESCommon
Imports ESCore
Imports System.Xml
Public Class Appfunc_dataFilter
    Inherits ESBasePage

    ''' <summary>
    ''' Column order of every row: cells 0 to 4 are visible, and cells 5 to 9 are hidden and hold
    ''' ids and types; MarkFilter and the duplicate check in initTabCond read cells by these
    ''' positions.
    ''' </summary>
    Private Enum colHeader
        rtTName
        rtfName
        Op
        Value1
        Value2
        rttId

        rtfId
        type
        dataType
        itemData
    End Enum

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Me.DataBind()

        ' The table name comes from the query string and is kept in ViewState for initTabCond's
        ' field lookup.
        Me.ViewState("tbName") = Request.QueryString("tbName")

        ' Runs on postbacks too, with no IsPostBack check, so the dynamic rows exist again when
        ' btnOk_ServerClick reads them.
        InitApp(Me.Session("filter"))
    End Sub
#Region "app - 标准代码,初始化屏幕"
    ''' <summary>
    ''' The header comes first, then the saved conditions, then the remaining fields; this order
    ''' matters because initTabCond skips any field whose id already appears in cell 6 of an
    ''' existing row.
    ''' </summary>
    Private Sub InitApp(ByVal DataFilter As String)
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim objElem As XmlElement

        setTabCondHead()
        Select Case DataFilter
            ' An empty filter adds no saved rows, so only the header and field rows appear.
            Case ""
            Case Else
                ' External entities are not resolved while the session XML is parsed.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.LoadXml(DataFilter)
                Dim objElemRoot As XmlElement = xmlDoc.DocumentElement
                ' Each child of the root is a cond element as written by MarkFilter; op is the
                ' 1-based operator number, and the op1 attribute is not read back here.
                For Each objElem In objElemRoot.ChildNodes()
                    setTabCondContent(objElem.GetAttribute("rtTName"), objElem.GetAttribute("rtfName"), objElem.GetAttribute("op"), objElem.GetAttribute("v1"), objElem.GetAttribute("v2"), objElem.GetAttribute("rttId"), objElem.GetAttribute("rtfId"), objElem.GetAttribute("type"), objElem.GetAttribute("dataType"), objElem.GetAttribute("itemData"))
                Next
        End Select

        initTabCond()

        tabCond.Attributes.Add("style", "margin-top: 20px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
    End Sub
    Private Sub initTabCond()
        '读取数据项定
        Dim async As New ESStdList
        Dim gotIdx As Boolean

        Dim iRow As Integer
        Dim iCnt As Integer
        async.conn(thisConn.m_state)
        ' On failure the error is shown and no field rows are added, leaving the header and any
        ' restored conditions.
        If Not async.GetOne(2, Me.ViewState("tbName")) Then
            errWindow.errDebug(Me, async.errNumber - vbObjectError, async.errDescription, True)
            Exit Sub
        End If

        Dim op As String
        Dim rtfName As String
        Dim rtTName As String
        rtTName = async.ds.dtName

        For iRow = 1 To async.CountListFld()
            With async.ListFld(iRow)
                '先检查是否已存在

                gotIdx = False
                ' Scans every row, header included, comparing the hidden field-id cell; for n
                ' fields and m rows this is n×m comparisons.
                For iCnt = 0 To tabCond.Rows.Count - 1
                    If tabCond.Rows(iCnt).Cells(6).Text = .FldId.ToString Then
                        gotIdx = True
                        Exit For
                    End If
                Next

                If gotIdx = False Then
                    rtfName = .dispName
                    If .BaseType = ebFldTypes.ebTypeDate Or .BaseType = ebFldTypes.ebTypeDateTime Then
                        op = 8
                    Else
                        op = 1
                    End If
                    ' New field rows get an empty operator, so setTabCondContent selects the
                    ' default, "like" for string fields and "=" otherwise; type is 0.
                    Call setTabCondContent(rtTName, rtfName, "", "", "", async.ds.dtId, .FldId, 0, .BaseType, "")
                End If
            End With
        Next

    End Sub

#End Region
    Private Sub setTabCondHead()
        Dim oTableCell As System.Web.UI.WebControls.TableCell
        Dim oTabRow As New System.Web.UI.WebControls.TableRow


        oTableCell = New System.Web.UI.WebControls.TableCell
        ' Five visible captions come from the resource manager, followed by five hidden empty
        ' cells, so the header has the same ten columns as a condition row.
        oTableCell.Text = mRm.GetString("S01048")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = mRm.GetString("S01044")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = mRm.GetString("S01045")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = mRm.GetString("S01049")
        oTabRow.Cells.Add(oTableCell)
        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = mRm.GetString("S01050")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = ""
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = ""
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = ""
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = ""
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = ""
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        ' The header colour comes from the application-level setting thBgColor.
        oTabRow.BackColor = Drawing.Color.FromName(Me.Application("thBgColor"))

        tabCond.Rows.Add(oTabRow)

    End Sub
    ''' <summary>
    ''' The parameters are untyped and late-bound under Option Strict Off; op arrives as a string
    ''' from the XML, or empty for a new field row.
    ''' </summary>
    Private Sub setTabCondContent(ByVal rtTName, ByVal rtfName, ByVal op, ByVal v1, ByVal v2, ByVal rttId, ByVal rtfId, ByVal type, ByVal datatype, ByVal itemdata)
        Dim oTableCell As System.Web.UI.WebControls.TableCell
        Dim oTabRow As New System.Web.UI.WebControls.TableRow

        Dim ddlOpt As New System.Web.UI.WebControls.DropDownList
        Dim txtFilter As New System.Web.UI.WebControls.TextBox


        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = rtTName
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = rtfName
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        ddlOpt = New System.Web.UI.WebControls.DropDownList
        ' The drop-down id is built from the field id, so each row's operator list gets a distinct
        ' id as long as field ids are distinct.
        ddlOpt.ID = "opDll" & rtfId.ToString
        ddlOpt.Page = Me

        Dim callParam As String
        ' Ten operators in a fixed order; each one's 1-based position is the op number used
        ' throughout, e.g. 7 between, 8 like, 9 is not null, 10 is null.
        callParam = "=,<>,>,>=,<,<=,between:" & mRm.GetString("S00287") & ",like:" & mRm.GetString("S00073") & ",is not null:" & mRm.GetString("S00285") & ",is null:" & mRm.GetString("S00286")

        Dim _sDefautlt As String
        _sDefautlt = IIf(datatype = enumFldType.ebString, "like", "=")
        publicCls.CreateDropListBydef(ddlOpt, callParam, _sDefautlt)
        ' The saved op is 1-based and SelectedIndex is 0-based, so op "7" selects index 6,
        ' between.
        If op <> "" Then ddlOpt.SelectedIndex = op - 1

        oTableCell.Controls.Add(ddlOpt)
        oTabRow.Cells.Add(oTableCell)


        oTableCell = New System.Web.UI.WebControls.TableCell
        txtFilter = New System.Web.UI.WebControls.TextBox
        txtFilter.Text = v1
        txtFilter.Style.Add("width", "110px")
        oTableCell.Style.Add("width", "110px")

        oTableCell.Controls.Add(txtFilter)
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        txtFilter = New System.Web.UI.WebControls.TextBox
        txtFilter.Text = v2
        txtFilter.Style.Add("width", "110px")
        oTableCell.Style.Add("width", "110px")

        oTableCell.Controls.Add(txtFilter)
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        ' The hidden cells keep ids and types on the row so MarkFilter can write them back without
        ' another lookup.
        oTableCell.Text = rttId
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = rtfId
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = type
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = datatype
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        oTableCell = New System.Web.UI.WebControls.TableCell
        oTableCell.Text = itemdata
        oTableCell.Style.Add("display", "none")
        oTabRow.Cells.Add(oTableCell)

        tabCond.Rows.Add(oTabRow)
    End Sub

    Protected Sub btnOk_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.ServerClick
        Dim _filter As String

        _filter = MarkFilter()
        Me.Session("filter") = _filter
        ' The filter goes back through Session, and the injected script then closes the window.
        errWindow.innerScript(Me, "window.close();", "JavaScript", "showMsgClientScript", True, 1)
    End Sub

    Private Function MarkFilter() As String
        Dim rtTName As String
        Dim rtfName As String
        Dim rttId As String
        Dim rtfId As String
        Dim op As Integer
        Dim i As Long
        Dim datatype As String
        Dim itemdata As String
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim xmlElem As XmlElement, xmlElemRoot As XmlElement
        Dim ddlOpt As New System.Web.UI.WebControls.DropDownList

        Dim type As String
        Dim v1 As String
        Dim v2 As String
        Dim s2 As System.Web.UI.WebControls.TextBox
        Dim s1 As System.Web.UI.WebControls.TextBox
        Dim opstr As String
        Dim opstr1 As String

        s1 = New System.Web.UI.WebControls.TextBox
        s2 = New System.Web.UI.WebControls.TextBox

        xmlElemRoot = xmlDoc.CreateElement("filter")
        xmlElemRoot.SetAttribute("op", "and")

        ' Row 0 is the header, so reading starts at 1.
        For i = 1 To tabCond.Rows.Count - 1

            rtTName = tabCond.Rows(i).Cells(0).Text

            rtfName = tabCond.Rows(i).Cells(1).Text
            rttId = tabCond.Rows(i).Cells(5).Text

            rtfId = tabCond.Rows(i).Cells(6).Text

            type = tabCond.Rows(i).Cells(7).Text
            datatype = tabCond.Rows(i).Cells(8).Text
            itemdata = tabCond.Rows(i).Cells(9).Text
            ' Controls(0) of cells 2, 3 and 4 are the drop-down and the two text boxes added in
            ' setTabCondContent; changing that cell layout breaks these assignments.
            ddlOpt = tabCond.Rows(i).Cells(2).Controls(0)
            ' op is 0 only when nothing is selected, because SelectedIndex is then -1.
            op = ddlOpt.SelectedIndex + 1
            s1 = tabCond.Rows(i).Cells(3).Controls(0)
            v1 = Trim(s1.Text)
            s2 = tabCond.Rows(i).Cells(4).Controls(0)
            v2 = Trim(s2.Text)

            ' A row is kept only if an operator is chosen and one of these holds: the operator is
            ' is null or is not null (10, 9), which need no value, or v1 is non-empty. Between (7)
            ' also needs v2. Example: op 7 with v1 "1" and v2 "" is dropped, while op 9 with both
            ' boxes empty is kept.
            If op <> 0 And ((op = 10 Or op = 9) Or (op <> 10 And op <> 9 And v1 <> "")) And (op <> 7 Or (op = 7 And v2 <> "")) Then
                opstr = ddlOpt.Text
                xmlElem = xmlDoc.CreateElement("cond")
                xmlElemRoot.AppendChild(xmlElem)
                xmlElem.SetAttribute("rtTName", rtTName)
                xmlElem.SetAttribute("rtfName", rtfName)
                xmlElem.SetAttribute("rttId", rttId)
                xmlElem.SetAttribute("rtfId", rtfId)
                xmlElem.SetAttribute("type", type)
                ' For the first six operators the selected item's text is used; operators 7 to 10
                ' get a fixed keyword instead.
                If op <= 6 Then ''not between,like,is null
                    opstr1 = ddlOpt.SelectedItem.Text
                Else
                    If op = 7 Then
                        opstr1 = "between"
                    ElseIf op = 8 Then
                        opstr1 = "like"
                    ElseIf op = 9 Then
                        opstr1 = "is not null"
                    ElseIf op = 10 Then
                        opstr1 = "is null"
                    End If
                End If
                xmlElem.SetAttribute("op", CInt(op))
                xmlElem.SetAttribute("op1", opstr1)
                xmlElem.SetAttribute("v1", v1)
                xmlElem.SetAttribute("v2", v2)
                xmlElem.SetAttribute("dataType", datatype)
                xmlElem.SetAttribute("itemData", itemdata)
            End If
        Next


        ' Returns "" when no row qualified, so the next InitApp shows only the blank field rows.
        If xmlElemRoot.HasChildNodes() Then
            MarkFilter = xmlElemRoot.OuterXml
        Else
            MarkFilter = ""
        End If
    End Function

End Class
