' Stand-in for the server that the site talks to: its state lives in one SQLite database
' (appSetting ServerStore), created on first use from the seed scripts (*.sql of the folder
' that appSetting ServerSeed names, in name order).
Imports System.Configuration
Imports System.IO
Imports Mono.Data.Sqlite

Public NotInheritable Class Store
    Private Shared ReadOnly mLock As New Object
    Private Shared mPath As String

    ''' <summary>A path from the settings: "~/" is the site's root (or the program's folder).</summary>
    Public Shared Function MapPath(ByVal p As String) As String
        If p.StartsWith("~/") Then
            Dim root As String = System.Web.Hosting.HostingEnvironment.ApplicationPhysicalPath
            If root Is Nothing Then root = AppDomain.CurrentDomain.BaseDirectory
            p = Path.Combine(root, p.Substring(2))
        End If
        Return Path.GetFullPath(p)
    End Function

    ''' <summary>Opens the store, creating it from the seed the first time.</summary>
    Public Shared Function Open() As SqliteConnection
        SyncLock mLock
            If mPath Is Nothing OrElse Not File.Exists(mPath) Then
                mPath = MapPath(ConfigurationManager.AppSettings("ServerStore"))
                If Not File.Exists(mPath) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(mPath))
                    Dim seeds() As String = Directory.GetFiles(MapPath(ConfigurationManager.AppSettings("ServerSeed")), "*.sql")
                    Array.Sort(seeds, StringComparer.Ordinal)
                    Using cn As New SqliteConnection("Data Source=" & mPath & ";Version=3;")
                        cn.Open()
                        For Each seed As String In seeds
                            Using cmd As SqliteCommand = cn.CreateCommand()
                                cmd.CommandText = File.ReadAllText(seed)
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                    End Using
                End If
            End If
        End SyncLock
        Dim c As New SqliteConnection("Data Source=" & mPath & ";Version=3;")
        c.Open()
        Return c
    End Function

    Private Shared Function Command(ByVal cn As SqliteConnection, ByVal sql As String, ByVal args() As Object) As SqliteCommand
        Dim cmd As SqliteCommand = cn.CreateCommand()
        cmd.CommandText = sql
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>Runs a query whose values are @p0, @p1, ... and returns its rows.</summary>
    Public Shared Function Query(ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
        Using cn As SqliteConnection = Open(), cmd As SqliteCommand = Command(cn, sql, args)
            Dim t As New DataTable
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                t.Load(rd)
            End Using
            Return t
        End Using
    End Function

    ''' <summary>Runs a statement whose values are @p0, @p1, ... and returns the rows it changed.</summary>
    Public Shared Function Exec(ByVal sql As String, ByVal ParamArray args() As Object) As Integer
        Using cn As SqliteConnection = Open(), cmd As SqliteCommand = Command(cn, sql, args)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>The first value of a query, or Nothing.</summary>
    Public Shared Function Scalar(ByVal sql As String, ByVal ParamArray args() As Object) As Object
        Using cn As SqliteConnection = Open(), cmd As SqliteCommand = Command(cn, sql, args)
            Dim v As Object = cmd.ExecuteScalar()
            If v Is DBNull.Value Then Return Nothing
            Return v
        End Using
    End Function
End Class
