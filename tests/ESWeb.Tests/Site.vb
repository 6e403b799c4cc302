Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Linq
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>The site as the README starts it, on a fresh server store; one for all HTTP tests.</summary>
Public Class SiteFixture
    Implements IDisposable
    ''' <summary>The port of the test site: ESWEB_TEST_PORT, else 8080.</summary>
    Public Shared ReadOnly Port As Integer = CInt(If(Environment.GetEnvironmentVariable("ESWEB_TEST_PORT"), "8080"))
    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly BaseUrl As String = "http://127.0.0.1:" & Port & "/"

    Private Shared Function FindRoot() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(d, "start.sh"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        End While
        Return d
    End Function

    Public Sub New()
        Run("stop " & Port)
        If File.Exists(StorePath) Then File.Delete(StorePath)
        Run(CStr(Port))
    End Sub

    Private Shared ReadOnly StorePath As String = Path.Combine(Root, "site", "App_Data", "server.db3")

    ''' <summary>Runs statements on the site's store (values as @p0, @p1 ...); the first value of the last query comes back.</summary>
    Public Shared Function Store(ByVal sql As String, ByVal ParamArray args() As Object) As Object
        Using cn As New SqliteConnection("Data Source=" & StorePath & ";Version=3;")
            cn.Open()
            Using cmd As SqliteCommand = cn.CreateCommand()
                cmd.CommandText = sql
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Sub Run(ByVal args As String)
        Dim p As Process = Process.Start(New ProcessStartInfo("bash", Path.Combine(Root, "start.sh") & " " & args) With {.UseShellExecute = False})
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New Exception("start.sh " & args & " failed")
    End Sub

    ''' <summary>A new browser signed in through the external sign-in, requesturl/customlogin.aspx.</summary>
    Public Function SignIn(ByVal login As String, ByVal pwd As String) As Browser
        Dim b As New Browser(Me)
        Assert.Equal("{\""isOk\"":true}", b.Post("requesturl/customlogin.aspx", "uLogin", login, "uPwd", pwd))
        Return b
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("stop " & Port)
    End Sub
End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>A browser of one user: its own cookies (and so its own session).</summary>
Public Class Browser
    Private ReadOnly mClient As HttpClient
    Private ReadOnly mBase As String

    Public Sub New(ByVal site As SiteFixture)
        mBase = site.BaseUrl
        mClient = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
    End Sub

    Public Function [Get](ByVal url As String, Optional ByVal referrer As String = Nothing) As String
        Dim m As New HttpRequestMessage(HttpMethod.Get, mBase & url)
        If referrer IsNot Nothing Then m.Headers.Referrer = New Uri(referrer)
        Return Send(m)
    End Function

    ''' <summary>Posts form fields (name, value, name, value ...).</summary>
    Public Function Post(ByVal url As String, ByVal ParamArray fields() As String) As String
        Return PostFrom(url, Nothing, fields)
    End Function

    Public Function PostFrom(ByVal url As String, ByVal referrer As String, ByVal ParamArray fields() As String) As String
        Dim l As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To fields.Length - 1 Step 2
            l.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Dim m As New HttpRequestMessage(HttpMethod.Post, mBase & url) With {.Content = New FormUrlEncodedContent(l)}
        m.Headers.Add("xh-id", "1")
        If referrer IsNot Nothing Then m.Headers.Referrer = New Uri(referrer)
        Dim r As String = Send(m)
        ' customlogin and leave close their answer before the host stores or ends the session: give it the moment a browser would.
        If url.StartsWith("requesturl/customlogin.aspx") OrElse url.StartsWith("requesturl/leave.aspx") Then Threading.Thread.Sleep(150)
        Return r
    End Function

    ''' <summary>Opens a WebForms page and posts it back as a click on button, with the page's own fields.</summary>
    Public Function Submit(ByVal url As String, ByVal button As String, ByVal ParamArray fields() As String) As String
        Dim page As String = [Get](url)
        Dim f As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(page, "<input[^>]*type=""hidden""[^>]*>")
            Dim n As Match = Regex.Match(m.Value, "name=""([^""]*)""")
            Dim v As Match = Regex.Match(m.Value, "value=""([^""]*)""")
            If n.Success Then f(n.Groups(1).Value) = WebUtility.HtmlDecode(v.Groups(1).Value)
        Next
        f("__EVENTTARGET") = button
        For i As Integer = 0 To fields.Length - 1 Step 2
            f(fields(i)) = fields(i + 1)
        Next
        Return Post(url, f.SelectMany(Function(kv) {kv.Key, kv.Value}).ToArray())
    End Function

    Private Function Send(ByVal m As HttpRequestMessage) As String
        Dim r As HttpResponseMessage = mClient.SendAsync(m).Result
        Return r.Content.ReadAsStringAsync().Result
    End Function
End Class

''' <summary>
''' The store settings of this project's App.config, for the tests that call the classes directly (the
''' runner under Mono does not keep them in AppSettings between tests).
''' </summary>
Public Module StoreSettings
    Public Function Load() As Specialized.NameValueCollection
        Dim cfg As New Xml.XmlDocument
        cfg.Load(GetType(StoreSettings).Assembly.Location & ".config")
        ESCommon.Store.MapPath("~/")
        Dim st As Specialized.NameValueCollection = System.Configuration.ConfigurationManager.AppSettings
        GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(st, False)
        For Each a As Xml.XmlElement In cfg.SelectNodes("configuration/appSettings/add")
            st.Set(a.GetAttribute("key"), a.GetAttribute("value"))
        Next
        Return st
    End Function
End Module
