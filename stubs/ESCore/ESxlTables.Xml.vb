' Stand-in for ESCore's template tables as XML (ESxlTables.GenerateXML) and their fields
' (ESxlTable.Fields, ESxlField), from the server stand-in's store.
Imports System.Xml
Imports ESCommon

Public Enum Enum_LinkType
    notLink = 0
    noLink = 0
    esLinkToUrl = 2
End Enum

''' <summary>An XML document as the library hands it out: its text in xml.</summary>
Partial Public Class ESXmlDoc
    Private ReadOnly mXml As String

    Public Sub New(ByVal xml As String)
        mXml = xml
    End Sub

    Public ReadOnly Property xml() As String
        Get
            Return mXml
        End Get
    End Property
End Class

Partial Public Class ESxlField
    Friend mRow As DataRow

    Public ReadOnly Property Id() As Integer
        Get
            Return CInt(mRow("id"))
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property

    Public ReadOnly Property BaseType() As CESEnum_BaseType
        Get
            Return CType(CInt(mRow("bt")), CESEnum_BaseType)
        End Get
    End Property

    ''' <summary>The field must be filled in.</summary>
    Public ReadOnly Property required() As Boolean
        Get
            Return CInt(mRow("required")) <> 0
        End Get
    End Property

    Public ReadOnly Property linkType() As Enum_LinkType
        Get
            Return CType(CInt(mRow("linkType")), Enum_LinkType)
        End Get
    End Property
End Class

''' <summary>The fields of a table, 1-based, or by "F" and the field id (Nothing when absent).</summary>
Partial Public Class ESxlFields
    Friend mItems As New List(Of ESxlField)

    Public Function count() As Integer
        Return mItems.Count
    End Function

    Public Function item(ByVal key As Object) As ESxlField
        If TypeOf key Is String AndAlso CStr(key).StartsWith("F") Then
            Return mItems.Find(Function(f) "F" & f.Id = CStr(key))
        End If
        Return mItems(CInt(key) - 1)
    End Function
End Class

Partial Public Class ESxlTable
    Public ReadOnly Property Fields() As ESxlFields
        Get
            Dim l As New ESxlFields
            For Each r As DataRow In Store.Query("select * from xlFields where tId = @p0 order by id", Id).Rows
                l.mItems.Add(New ESxlField With {.mRow = r})
            Next
            Return l
        End Get
    End Property
End Class

Partial Public Class ESxlTables
    ''' <summary>
    ''' The tables got by GetAll as &lt;ts&gt;&lt;t i n s sh r1 c1 r2 c2&gt;&lt;f i n sh r1 c1 r2 c2 bt s hm [nn rules tree tpara]/&gt;...;
    ''' s of a field is its display type. rcField (the fields the record fills) goes to ts/@fp.
    ''' </summary>
    Public Function GenerateXML(ByVal b1 As Boolean, ByVal wftId As Integer, ByVal rcField As String) As ESXmlDoc
        Dim doc As New XmlDocument
        Dim ts As XmlElement = doc.CreateElement("ts")
        doc.AppendChild(ts)
        If Not String.IsNullOrEmpty(rcField) Then ts.SetAttribute("fp", rcField)
        For Each tb As ESxlTable In mItems
            Dim t As XmlElement = doc.CreateElement("t")
            ts.AppendChild(t)
            t.SetAttribute("i", tb.Id)
            t.SetAttribute("n", tb.Name)
            t.SetAttribute("s", CInt(tb.style))
            For Each a As String In {"sh", "r1", "c1", "r2", "c2"}
                t.SetAttribute(a, CStr(tb.mRow(a)))
            Next
            For Each fr As DataRow In Store.Query("select * from xlFields where tId = @p0 order by id", tb.Id).Rows
                Dim f As XmlElement = doc.CreateElement("f")
                t.AppendChild(f)
                f.SetAttribute("i", CStr(fr("id")))
                f.SetAttribute("n", CStr(fr("name")))
                For Each a As String In {"sh", "r1", "c1", "r2", "c2", "bt"}
                    f.SetAttribute(a, CStr(fr(a)))
                Next
                f.SetAttribute("s", CStr(fr("std")))
                f.SetAttribute("hm", CStr(fr("hm")))
                If CInt(fr("required")) <> 0 Then f.SetAttribute("nn", "1")
                For Each a As String In {"rules", "tree", "tpara"}
                    If CStr(fr(a)) <> "" Then f.SetAttribute(a, CStr(fr(a)))
                Next
            Next
        Next
        Return New ESXmlDoc(doc.OuterXml)
    End Function
End Class
