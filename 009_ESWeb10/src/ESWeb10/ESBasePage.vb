' Base page that sets the request culture from the browser's first preferred language, accepting
' it only if it is listed in the pipe-delimited Cultures setting and otherwise using
' DefaultCulture. The UI culture then mirrors that choice. During Init it stores the lowercase
' culture name and picks up any connInfo kept in the session under "conn".
Imports System.Web.UI
Imports System.Resources
Imports System.Threading
Imports System.Globalization
Imports ESWeb10.ES
Imports System.Web
Imports System.Configuration
Namespace ESWeb10
Public MustInherit Class ESBasePage
    Inherits Page

    Public mRm As ResourceManager = Resources.res.ResourceManager
    Public mName As String = ""
    Public thisConn As connInfo
    Protected Overrides Sub InitializeCulture()
        Try
            Dim langStr As String = Request.UserLanguages(0)
            If IsNothing(langStr) Then
                langStr = ""
            End If
            langStr = langStr.ToLower()
            ' The surrounding pipes force a whole-entry match: a setting of "|en-us|fr-fr|"
            ' accepts "en-us" but not "en".
            If ConfigurationManager.AppSettings("Cultures").IndexOf("|" & langStr & "|") = -1 Then
                langStr = ConfigurationManager.AppSettings("DefaultCulture")
            End If
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(langStr)
        Catch
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(ConfigurationManager.AppSettings("DefaultCulture"))
        End Try
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentCulture
    End Sub
    Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        mName = Threading.Thread.CurrentThread.CurrentUICulture.Name.ToLower
        If Session("conn") IsNot Nothing Then
            thisConn = CType(Session("conn"), connInfo)
        End If
    End Sub
End Class
End Namespace
