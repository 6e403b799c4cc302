Namespace ESWeb10
''' <summary>
''' 表单（一张报表记录）在会话中的属性：模板、记录、工作项及打开方式
''' </summary>
<System.Serializable()> Public Structure BookProp
    ''' <summary>
    ''' Because BookProp is a Structure, reading it through another object copies it, so setting a
    ''' field on that copy does not change the stored value. Serializable lets it be kept in session
    ''' state.
    ''' </summary>
    Public RtId As String, RcId As String, WiId As String, kk As String
    Public RtName As String, fn As String, version As Integer
    Public wftId As Integer, wftName As String, piId As Object, isFirst As Integer
    Public btnSaveCaption As String, RulesManul As String, RulesMenu As String, LinkFlds As String
    Public Flag As String, Para As String, AepUrl As String, TipDelay As Integer
    Public IsReadOnly As Boolean, IsNew As Boolean, IsLink As Boolean, hasTransData As Boolean
    Public Visible As Boolean, QryOnly As Boolean, LockFormula As Boolean, WiIsTempSaved As Boolean
    Public IsNewWi As Boolean, CanSaveTempWi As Boolean, CanUntreadWi As Boolean, canPrintCase As Boolean
    Public bLogoutAfterCommit As Boolean, bSaveRetData As Boolean, ForbidCopy As Boolean

    ''' <param name="Visible">True when the book is shown on the page</param>
    Public Sub New(ByVal Visible As Boolean, ByVal rtId As String, ByVal rcId As String, ByVal wiId As String)
        ' Only these four fields are set here. Every other field keeps its default: Nothing, 0 or
        ' False.
        Me.Visible = Visible
        Me.RtId = rtId
        Me.RcId = rcId
        Me.WiId = wiId
    End Sub

    ''' <summary>
    ''' Both Nothing and "" count as having no manual rules.
    ''' </summary>
    Public ReadOnly Property hasRulesManual() As Boolean
        Get
            Return Not String.IsNullOrEmpty(RulesManul)
        End Get
    End Property

    ''' <summary>
    ''' Like hasRulesManual, this is False for both Nothing and "" in RulesMenu.
    ''' </summary>
    Public ReadOnly Property hasRulesMenu() As Boolean
        Get
            Return Not String.IsNullOrEmpty(RulesMenu)
        End Get
    End Property
End Structure
End Namespace
