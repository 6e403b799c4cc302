' Stand-in for the Office Web Components chart library (OWC): the chart objects keep what they
' are given; a renderer is not rebuilt, so ExportPicture writes a blank picture of the asked size.
Imports System.Drawing

Public Enum ChartAxisTypeEnum
    chCategoryAxis = 0
    chValueAxis = 1
End Enum

Public Enum ChartDimensionsEnum
    chDimCategories = 1
    chDimValues = 2
End Enum

Partial Public Class OWCFont
    Public Name As String
    Public Size As Single
    Public Bold As Boolean
    Public Italic As Boolean
    Public Underline As Boolean
    Public Color As String
End Class

Partial Public Class WCTitle
    Public Caption As String
    Private ReadOnly mFont As New OWCFont

    Public Function Font() As OWCFont
        Return mFont
    End Function
End Class

Partial Public Class WCDataLabels
    Public HasValue As Boolean
End Class

Partial Public Class WCDataLabelsCollection
    Public ReadOnly Items As New List(Of WCDataLabels)

    Public Function Add() As WCDataLabels
        Items.Add(New WCDataLabels)
        Return Items(Items.Count - 1)
    End Function
End Class

Partial Public Class WCSeries
    Public Caption As String
    Public ReadOnly Data As New Dictionary(Of ChartDimensionsEnum, Object())
    Public ReadOnly DataLabelsCollection As New WCDataLabelsCollection

    Public Sub SetData(ByVal dimension As ChartDimensionsEnum, ByVal dataSourceIndex As Integer, ByVal values As Object)
        ' dataSourceIndex is ignored and values must be an Object array. In OWC a literal data
        ' source may also be a tab-delimited string, which throws an invalid cast here.
        Data(dimension) = CType(values, Object())
    End Sub
End Class

Partial Public Class WCSeriesCollection
    Public ReadOnly Items As New List(Of WCSeries)

    Public Function Add(Optional ByVal index As Integer = -1) As WCSeries
        ' index is ignored, so the new series always goes last. In OWC, index gives the new
        ' series' position.
        Items.Add(New WCSeries)
        Return Items(Items.Count - 1)
    End Function
End Class

Partial Public Class WCAxis
    Public Type As ChartAxisTypeEnum
    Public HasTitle As Boolean
    Public HasAutoMajorUnit As Boolean
    Public HasAutoMinorUnit As Boolean
    Public HasMajorGridlines As Boolean
    Public HasMinorGridlines As Boolean
    Private ReadOnly mTitle As New WCTitle

    Public Function Title() As WCTitle
        Return mTitle
    End Function
End Class

Partial Public Class WCLegend
    Public Position As Integer
    Private ReadOnly mFont As New OWCFont

    Public Function Font() As OWCFont
        Return mFont
    End Function
End Class

Partial Public Class WCChart
    Public Type As Integer
    Public HasTitle As Boolean
    Public HasLegend As Boolean
    Public ReadOnly SeriesCollection As New WCSeriesCollection
    Public ReadOnly Axes As New List(Of WCAxis) From {New WCAxis With {.Type = ChartAxisTypeEnum.chCategoryAxis}, New WCAxis With {.Type = ChartAxisTypeEnum.chValueAxis}}
    Public ReadOnly Legend As New WCLegend
    Private ReadOnly mTitle As New WCTitle

    Public Function Title() As WCTitle
        Return mTitle
    End Function
End Class

Partial Public Class WCCharts
    Public ReadOnly Items As New List(Of WCChart)

    Public Function Add(Optional ByVal index As Integer = -1) As WCChart
        Items.Add(New WCChart)
        Return Items(Items.Count - 1)
    End Function
End Class

Partial Public Class WCWebChart
    Public ReadOnly Charts As New WCCharts

    ''' <summary>Writes a blank (white) picture of width x height pixels to fileName.</summary>
    Public Sub ExportPicture(ByVal fileName As String, ByVal filterName As String, ByVal width As Integer, ByVal height As Integer)
        fileName = fileName.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Using bmp As New Bitmap(width, height), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' filterName is ignored and the file is always a GIF, whatever filter OWC would be
            ' asked for.
            bmp.Save(fileName, Imaging.ImageFormat.Gif)
        End Using
    End Sub
End Class

Partial Public Class ChartSpace
    Inherits WCWebChart
End Class

Partial Public Class ChartSpaceClass
    Inherits ChartSpace
End Class
