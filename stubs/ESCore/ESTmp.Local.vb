' Stand-in for ESCore's template (ESTmp) as a record page reads it: its properties and its sheet
' XML (css), from the server stand-in's store.
Imports ESCommon

''' <summary>The properties of a template that a record page uses.</summary>
Partial Public Structure CESType_TmpProp
    Public makeWeb As Integer
    Public LockFormula As Integer
    Public PromptPrint As Integer
    Public NoSaveNoPrint As Boolean
End Structure

Partial Public Class ESTmp
    Private mProp As CESType_TmpProp

    ''' <summary>Loads template rtId for a record of this session (as GetOne by id).</summary>
    Public Function GetOne_Local(ByVal rtId As String, ByVal conn As dhRichClient3.cConnection) As Boolean
        Return GetOne(rtId, 1)
    End Function

    Public Function GetProp_Local(ByVal conn As dhRichClient3.cConnection, ByVal rtId As String) As Boolean
        If mRow Is Nothing OrElse CStr(mRow("rtId")) <> rtId Then
            If Not GetOne(rtId, 1) Then Return False
        End If
        mProp.makeWeb = CInt(mRow("makeWeb"))
        mProp.LockFormula = CInt(mRow("lockFormula"))
        mProp.PromptPrint = CInt(mRow("promptPrint"))
        mProp.NoSaveNoPrint = CInt(mRow("noSaveNoPrint")) <> 0
        mProp.canDownLoad = CInt(mRow("canDownLoad"))
        Return True
    End Function

    Public ReadOnly Property Prop() As CESType_TmpProp
        Get
            ReadSaveProps()
            Return mProp
        End Get
    End Property

    Public ReadOnly Property version() As Integer
        Get
            Return CInt(mRow("version"))
        End Get
    End Property

    Public ReadOnly Property qryOnly() As Boolean
        Get
            Return CInt(mRow("qryOnly")) <> 0
        End Get
    End Property

    ''' <summary>The template's sheet XML (WebContent); empty when its format was never saved.</summary>
    Public Function GetCss(ByVal rtId As String) As String
        Return CStr(If(Store.Scalar("select css from tmps where rtId = @p0", rtId), ""))
    End Function
End Class
