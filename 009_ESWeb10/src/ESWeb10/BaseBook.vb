Imports System.Xml

Namespace ESWeb10
''' <summary>
''' 一张打开的表单：模板 XML、单元格数据（ArrV）及其计算、格式
''' </summary>
Public Class BaseBook
    Public BookProp As BookProp
    Public moTpRoot As XmlElement
    Public moRulesInputsRoot As XmlElement
    Public moArrV As ArrayList
    Public moFormat As ESFormat
    Public msPrintProp As String

    ''' <summary>把表单放入会话数据</summary>
    Public Sub toSession(ByRef bData As BookData)
        If moTpRoot IsNot Nothing Then bData.TpXml = PubWeb.Encrypt(moTpRoot.OuterXml)
        If moRulesInputsRoot IsNot Nothing Then bData.InputVars = moRulesInputsRoot.OuterXml
        bData.ArrV = moArrV
        bData.printProp = PubWeb.Encrypt(msPrintProp)
        bData.thisBook = BookProp
    End Sub
End Class
End Namespace
