Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Namespace ESWeb10
Partial Public Class chartCLs

    ''' <summary>
    ''' Handles every child of ChartsNode in document order, numbering them from 1. That number
    ''' becomes the chart's "no" attribute and part of its control IDs, so a chart keeps the same
    ''' IDs only while its position among the children stays the same. A Nothing element, or one
    ''' without children, does nothing.
    ''' </summary>
    Public Overloads Shared Sub setChartsObj(ByRef page As Page, ByRef ChartsNode As XmlElement, ByVal bkNode As XmlElement, Optional ByRef handle As EventHandler = Nothing)
        Dim i As Integer = 0
        If (ChartsNode Is Nothing) Then
            Return
        End If

        If ChartsNode.ChildNodes.Count = 0 Then
            Return
        End If

        For Each ChartNode As XmlElement In ChartsNode
            i += 1
            Call setChartObj(page, ChartNode, bkNode, handle, i)
        Next
    End Sub

    ''' <summary>
    ''' Creates, when missing, the positioned panel and image markup for one chart on its sheet's
    ''' panel. It also writes the "no" and "fileName" attributes onto ChartNode; setChart later
    ''' reads fileName when it exports the picture.
    ''' </summary>
    Private Overloads Shared Sub setChartObj(ByRef page As Page, ByRef ChartNode As XmlElement, ByVal bkNode As XmlElement, ByRef handle As EventHandler, ByVal no As Integer)
        Dim sheet As Integer = CInt(ChartNode.Attributes("sheet").Value)
        If (ChartNode Is Nothing) Then
            Return
        End If
        ChartNode.SetAttribute("no", no)

        Dim absolutePath As String = page.Server.MapPath("../chart")
        Dim relativePath As String = "../chart"

        Randomize()
        ' The name joins the current time as an OLE Automation date with a random number, so each
        ' call yields a new .gif name. The same name serves as the browser URL in imgSRC and,
        ' combined with the mapped folder, as the file path.
        Dim str As String = Now.ToOADate.ToString & CStr(Rnd()) & ".gif"
        Dim imgSRC As String = relativePath & "/" & str
        ' setChart exports to this absolute path, while the img tag below points at the relative
        ' URL of the same file.
        ChartNode.SetAttribute("fileName", System.IO.Path.Combine(absolutePath, str))

        ' The sheet panel is found through the fixed chain PanelTotal, Panel{sheet},
        ' PanelMain{sheet}; for sheet 2 that is PanelTotal, Panel2, PanelMain2.
        Dim Panel3 As Panel = CType(page.FindControl("PanelTotal").FindControl("Panel" & CStr(sheet)).FindControl("PanelMain" & CStr(sheet)), System.Web.UI.WebControls.Panel)

        ' Despite their names, Top holds the horizontal offset and Left the vertical one. Top is
        ' read from "left" and written as CSS left, so left="20" top="40" gives
        ' "left:20pt;top:40pt;". Without a "left" attribute the defaults give left 100pt and top
        ' 350pt.
        Dim Top As Single = 100
        Dim Left As Single = 350
        ' Only the presence of "left" is tested; "top" is then read as well.
        If ChartNode.Attributes("left") IsNot Nothing Then
            Top = CSng(ChartNode.GetAttribute("left"))
            Left = CSng(ChartNode.GetAttribute("top"))
        End If

        ' For sheet 2 and chart 3 the IDs are chartBox2_3, chartLbl2_3 and chartImg2_3. An
        ' existing panel or label is reused as it is, so its style and image src are written only
        ' when the control is first created.
        Dim chartFloaty As Panel = CType(Panel3.FindControl("chartBox" & CStr(sheet) & "_" & no.ToString), System.Web.UI.WebControls.Panel)
        If (chartFloaty Is Nothing) Then
            chartFloaty = New Panel
            chartFloaty.ID = "chartBox" & CStr(sheet) & "_" & no.ToString
            chartFloaty.Attributes.Add("style", "left:" & Top & "pt;" & "top:" & Left & "pt;" & "position:absolute;z-index:4;cursor:move;")
            Panel3.Controls.Add(chartFloaty)
        End If

        Dim lbl As Label = CType(chartFloaty.FindControl("chartLbl" & CStr(sheet) & "_" & no.ToString), System.Web.UI.WebControls.Label)
        If (lbl Is Nothing) Then
            lbl = New Label
            lbl.ID = "chartLbl" & CStr(sheet) & "_" & no.ToString
            ' The label renders as a span inside the panel's div, so on mousedown the image's
            ' grandparent, the chart panel, is handed to ES.chart.moveChart. On mouseenter,
            ' ES.chart.initChartMenu is called only when window.createMenu exists.
            lbl.Text = "<img id='chartImg" & CStr(sheet) & "_" & no.ToString & "'  src='" & imgSRC & "' " & _
                        "onmousedown='ES.chart.moveChart(this.parentElement.parentElement)' class='chart' " & _
                        " onmouseenter=" & Chr(34) & "if (window.createMenu) ES.chart.initChartMenu();" & Chr(34) & "/><br/>"
            chartFloaty.Controls.Add(lbl)
        End If
        PubWeb.DeleteOldFileInDir(absolutePath)
    End Sub

    ''' <summary>
    ''' Renders every chart element under ChartsNode to its image file, passing the whole workbook
    ''' data arrTotal to each call; the Boolean that setChart returns is ignored.
    ''' </summary>
    Public Overloads Shared Sub setCharts(ByVal ChartsNode As XmlElement, ByVal arrTotal As ArrayList)
        Dim colChartNode As XmlNode

        Dim xmlDoc As New XmlDocument
        If (ChartsNode Is Nothing) Then
            Return
        End If

        If ChartsNode.ChildNodes.Count = 0 Then
            Return
        End If

        For Each colChartNode In ChartsNode
            Call setChart(CType(colChartNode, XmlElement), arrTotal)
        Next
    End Sub

    ''' <summary>
    ''' Builds an OWC chart from the chart element and exports it as a GIF to the element's fileName
    ''' attribute. Cell references are resolved against mArrV, indexed as sheet, then row, then
    ''' column, with each cell holding a "v" item. The "sheet" attributes are 1-based, hence the -1.
    ''' Returns True once the export finishes.
    ''' </summary>
    Public Overloads Shared Function setChart(ByVal ChartNode As XmlElement, ByVal mArrV As ArrayList) As Boolean
        Dim myChart As OWC.ChartSpace = New OWC.ChartSpaceClass
        Dim arrOfCatagory, arrOfValues As ArrayList
        Dim c, i As Integer
        Dim myAxis As OWC.WCAxis = Nothing
        Dim hasNewCatagoryFlag As Boolean

        Dim oChart As OWC.WCChart = CType(myChart, OWC.WCWebChart).Charts.Add(-1)

        ' The chart type is changed only when chartType has text; that text is taken as an OWC
        ' chart type number.
        Dim oNode As XmlElement = ChartNode.SelectSingleNode("chartType")
        If (oNode.InnerText <> "") Then
            oChart.Type = CInt(oNode.InnerText)
        End If

        ' hasNewCatagoryFlag is passed by reference into getValues and is never reset inside the
        ' loop, so once any series has a non-empty category, every later series also sets
        ' categories. The category call receives the previous series' value list, which that
        ' branch does not touch.
        arrOfValues = Nothing
        hasNewCatagoryFlag = False
        Dim sNodeSeries As XmlNodeList = ChartNode.SelectNodes("datasource/series")
        For Each oNodeSeries As XmlElement In sNodeSeries
            Dim oSerie As OWC.WCSeries = CType(oChart.SeriesCollection.Add(-1), OWC.WCSeries)

            oNode = oNodeSeries.SelectSingleNode("caption")
            ' A caption with type 0 is a cell reference: sheet="1" r1="3" c1="2" reads
            ' mArrV(0)(3)(2)("v"). Any other type, or no type, uses the element's text.
            If (Not (oNode.Attributes("type") Is Nothing)) Then
                If (CDbl(oNode.Attributes("type").Value) = 0) Then
                    Dim tb As String = oNode.Attributes("sheet").Value
                    Dim r As Integer = CInt(oNode.GetAttribute("r1"))
                    Dim c2 As Integer = CInt(oNode.GetAttribute("c1"))
                    Dim strV As String = CStr(mArrV(CInt(CDbl(tb) - 1))(r)(c2).item("v"))
                    oSerie.Caption = strV
                Else
                    oSerie.Caption = oNode.InnerText
                End If
            Else
                oSerie.Caption = oNode.InnerText
            End If

            ' Categories are read before values because getValues, in value mode, removes a
            ' category whose value and label are both empty or "0", keeping the two lists aligned
            ' index by index.
            arrOfCatagory = New ArrayList
            oNode = oNodeSeries.SelectSingleNode("catagory/item")
            If (Not (oNode Is Nothing)) Then
                getValues(oNode, mArrV, "catagory", arrOfCatagory, arrOfValues, hasNewCatagoryFlag)
            End If

            arrOfValues = New ArrayList
            oNode = oNodeSeries.SelectSingleNode("values/item")
            If (Not (oNode Is Nothing)) Then
                getValues(oNode, mArrV, "value", arrOfCatagory, arrOfValues)
            End If

            ' Categories are given to the series only when some category seen so far had text;
            ' values are always set.
            If (hasNewCatagoryFlag) Then
                oSerie.SetData(OWC.ChartDimensionsEnum.chDimCategories, -1, arrOfCatagory.ToArray)
            End If
            oSerie.SetData(OWC.ChartDimensionsEnum.chDimValues, -1, arrOfValues.ToArray)

            ' Value labels are shown only when a dataLabel element exists with ifHas="1".
            If Not oNodeSeries.SelectSingleNode("dataLabel") Is Nothing AndAlso oNodeSeries.SelectSingleNode("dataLabel").Attributes("ifHas").Value = "1" Then
                Dim dataLBL As OWC.WCDataLabels = oSerie.DataLabelsCollection.Add()
                dataLBL.HasValue = True
            End If
        Next

        oChart.HasTitle = False
        oNode = ChartNode.SelectSingleNode("chartOption/title")
        ' The title is shown only when chartOption/title has a non-empty caption; the title's
        ' first child node is taken as the font description for setFont.
        If Not oNode Is Nothing AndAlso Not oNode.Attributes("caption") Is Nothing AndAlso oNode.Attributes("caption").Value <> "" Then
            oChart.HasTitle = True
            Dim t1 As OWC.WCTitle = CType(oChart.Title(), OWC.WCTitle)
            t1.Caption = oNode.Attributes("caption").Value
            If oNode.ChildNodes.Count > 0 Then
                Dim f1 As OWC.OWCFont = t1.Font()
                Dim fontnode As XmlElement = CType(oNode.ChildNodes.Item(0), XmlElement)
                Call setFont(f1, fontnode)
            End If
        End If

        ' Each axes element picks the chart's first category axis for "x" or its first value axis
        ' for "y", ignoring case; "z" clears myAxis, so that element is skipped.
        Dim nl As XmlNodeList = ChartNode.SelectNodes("chartOption/axes")
        For Each oNode In nl
            Dim typeStr As String = oNode.Attributes("type").Value.ToLower()
            If (typeStr = "x") Then
                For Each myAxis In oChart.Axes
                    If (myAxis.Type = OWC.ChartAxisTypeEnum.chCategoryAxis) Then
                        Exit For
                    End If
                Next
            ElseIf (typeStr = "y") Then
                For Each myAxis In oChart.Axes
                    If (myAxis.Type = OWC.ChartAxisTypeEnum.chValueAxis) Then
                        Exit For
                    End If
                Next
            ElseIf (typeStr = "z") Then
                myAxis = Nothing
            End If
            If (Not myAxis Is Nothing) Then
                myAxis.HasTitle = False
                Dim titleNode As XmlElement = oNode.SelectSingleNode("title")
                If (Not titleNode Is Nothing) Then
                    myAxis.HasTitle = True
                    Dim t1 As OWC.WCTitle = CType(myAxis.Title(), OWC.WCTitle)
                    If (Not (titleNode.Attributes.GetNamedItem("caption") Is Nothing)) Then
                        t1.Caption = titleNode.Attributes("caption").Value
                    Else
                        ' A title element without a caption attribute leaves the axis untitled,
                        ' though its font is still applied below.
                        myAxis.HasTitle = False
                    End If
                    If titleNode.ChildNodes.Count > 0 Then
                        Dim f1 As OWC.OWCFont = t1.Font()
                        Dim fontnode As XmlElement = CType(titleNode.ChildNodes.Item(0), XmlElement)
                        Call setFont(f1, fontnode)
                    End If

                End If
                ' Each of these four attributes is parsed as a number, and only 1 switches the
                ' setting on; any other value leaves the axis as the chart created it.
                If (CDbl(oNode.Attributes("HasAutoMajorUnit").Value) = 1) Then
                    myAxis.HasAutoMajorUnit = True
                End If
                If (CDbl(oNode.Attributes("HasAutoMinorUnit").Value) = 1) Then
                    myAxis.HasAutoMinorUnit = True
                End If
                If (CDbl(oNode.Attributes("HasMajorGridlines").Value) = 1) Then
                    myAxis.HasMajorGridlines = True
                End If
                If (CDbl(oNode.Attributes("HasMinorGridlines").Value) = 1) Then
                    myAxis.HasMinorGridlines = True
                End If
            End If
        Next

        oNode = ChartNode.SelectSingleNode("chartOption/legend")
        ' A legend is added only when ifHas equals 1. A missing position, or "0", keeps the
        ' default position; otherwise the number is assigned directly.
        If Not oNode Is Nothing AndAlso CDbl(oNode.Attributes("ifHas").Value) = 1 Then
            oChart.HasLegend = True
            Dim l As OWC.WCLegend = oChart.Legend
            If Not oNode.Attributes("position") Is Nothing AndAlso oNode.GetAttribute("position") <> "0" Then
                l.Position = CInt(oNode.Attributes("position").Value)
            End If
            If oNode.ChildNodes.Count > 0 Then
                Dim f1 As OWC.OWCFont = l.Font()
                Dim fontnode As XmlElement = CType(oNode.ChildNodes.Item(0), XmlElement)
                Call setFont(f1, fontnode)
            End If
        End If

        ' Zero or negative sizes become 100, so width="0" height="300" exports a 100 by 300 GIF.
        Dim chartWidth As Integer = CInt(ChartNode.Attributes("width").Value)
        Dim chartHeight As Integer = CInt(ChartNode.Attributes("height").Value)
        If chartWidth <= 0 Then chartWidth = 100
        If chartHeight <= 0 Then chartHeight = 100
        ' fileName is written by setChartObj, so setChartsObj must have run on the same chart
        ' element before this export.
        CType(myChart, OWC.WCWebChart).ExportPicture(ChartNode.GetAttribute("fileName"), "gif", chartWidth, chartHeight)

        Return True
    End Function

    ''' <summary>
    ''' Appends cell texts or a literal to one series' category or value list. With type 0 it walks
    ''' the rectangle r1..r2 by c1..c2 row by row on the 1-based sheet; otherwise the element's
    ''' inner text is a single entry. In category mode, catagoryFlag becomes True on any non-empty
    ''' text and is never set back to False here.
    ''' </summary>
    Private Overloads Shared Sub getValues(ByVal oNodeC As XmlElement, ByVal mArrV As ArrayList, _
         ByVal flag As String, _
         ByRef arrCatagory As ArrayList, ByRef arrValues As ArrayList, Optional ByRef catagoryFlag As Boolean = False)
        Dim r, c As Long
        Dim R2, c2 As Long
        Dim tb As Integer
        Dim i, j As Long
        Dim strV As String
        Dim flagR As Boolean
        If (CDbl(oNodeC.Attributes("type").Value) = 0) Then
            With oNodeC
                r = CLng(.GetAttribute("r1"))
                R2 = CLng(.GetAttribute("r2"))
                c = CLng(.GetAttribute("c1"))
                c2 = CLng(.GetAttribute("c2"))
                tb = CInt(.Attributes("sheet").Value)
            End With
            For i = r To R2
                For j = c To c2
                    strV = CStr(mArrV(tb - 1)(i)(j).item("v"))
                    If (flag = "catagory") Then
                        If (strV <> "") Then
                            catagoryFlag = True
                        End If
                        arrCatagory.Add(strV)
                    ElseIf (flag = "value") Then
                        flagR = True
                        ' An empty or "0" value is paired with the category at index
                        ' arrValues.Count, the one waiting for it; if that category is also empty
                        ' or "0", both are dropped. For example, categories A, "", B with values
                        ' 5, "", 7 give categories A, B and values 5, 7.
                        If strV = "" OrElse strV = "0" Then
                            If arrCatagory.Count > arrValues.Count Then
                                If arrCatagory(arrValues.Count) = "" OrElse arrCatagory(arrValues.Count) = "0" Then
                                    flagR = False
                                    arrCatagory.RemoveAt(arrValues.Count)
                                End If
                            End If
                        End If
                        If flagR Then
                            ' An empty value that is kept is stored as "0", the Integer 0
                            ' converted to a string.
                            If strV.Length = 0 Then
                                strV = 0
                            End If
                            arrValues.Add(strV)
                        End If
                    End If
                Next
            Next
        Else
            strV = oNodeC.InnerText
            If (flag = "catagory") Then
                arrCatagory.Add(strV)
            ElseIf (flag = "value") Then
                arrValues.Add(strV)
            End If
        End If
    End Sub
End Class
End Namespace
