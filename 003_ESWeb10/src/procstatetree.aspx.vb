Imports System
Imports System.Web
Imports System.Xml

Imports privoTiaWeb10

Public Class ProcStateTree1
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without wiId the reply is an empty body.
        Dim iApp As String = Request.QueryString("wiId")
        If iApp Is Nothing Then Response.Write("") : Return
        Dim m_oProc As ESCore.ESProcInst = New ESCore.ESProcInstClass
        Dim strWIInfo As String = ""
        ' The process instance is connected using the session connection's state.
        m_oProc.connect(thisConn.m_state)

        Dim strMyWorkItem As String = ""

        ' getSchedule fills strWIInfo with XML for the work item. A False result gives an empty
        ' reply, and so does XML that fails to parse below.
        If m_oProc.getSchedule(iApp, strWIInfo, strMyWorkItem, 1) = False Then Response.Write("") : Return

        m_oProc = Nothing

        Dim oDocStru As XmlDocument = New XmlDocument()
        Try
            oDocStru.LoadXml(strWIInfo)
        Catch objXmlException As XmlException
            Response.Write("") : Return
        End Try
        Dim oStru As XmlElement = oDocStru.DocumentElement

        ' The root element is converted to JSON and written; unlike the other handlers, this one
        ' does not call Flush or Close.
        Response.Write(publicCls.Xml2Json(oStru))

    End Sub

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
End Class
