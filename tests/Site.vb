Imports System.IO

''' <summary>
''' A copy of the built site (../site) in a temp folder, on a fresh MariaDB database of its own,
''' hosted in this process by the ASP.NET runtime. Its requests go through Browser.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Each Site gets its own temp folder, so parallel or leftover copies don't clash.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "autoprov-site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Host As SiteHost
    Public ReadOnly Database As String

    Public Shared ReadOnly Property RepoRoot As String
        Get
            ' CodeBase points at the assembly's original location rather than a shadow copy. The
            ' loop then climbs parent folders until one holds App.vbproj.
            Dim dir As String = Path.GetDirectoryName(New Uri(GetType(Site).Assembly.CodeBase).LocalPath)
            Do Until File.Exists(Path.Combine(dir, "App.vbproj"))
                dir = Path.GetDirectoryName(dir)
            Loop
            Return dir
        End Get
    End Property

    Public Sub New()
        ' The database name is autoprov_test_ plus the first 8 hex digits of a new GUID.
        Me.New("autoprov_test_" & Guid.NewGuid().ToString("N").Substring(0, 8), 3306)
    End Sub

    ''' <summary>
    ''' The port is written only into the site's config.ini, while Db always uses 3306. With port 1,
    ''' as StartTests does, the database is still created and dropped, but the site can't reach it.
    ''' </summary>
    Friend Sub New(database As String, port As Integer)
        Me.Database = database
        ' The drop and create run first, so the site always starts on an empty database.
        Db.Execute("", String.Format("DROP DATABASE IF EXISTS `{0}`; CREATE DATABASE `{0}`", database))
        CopyFolder(Path.Combine(RepoRoot, "site"), Folder)
        ' The config lines are separated by vbLf: server, port, database, user and password.
        File.WriteAllText(Path.Combine(Folder, "App_Data", "config.ini"), String.Format("server=127.0.0.1{0}port={1}{0}database={2}{0}user=autoprov{0}password=autoprov{0}", vbLf, port, database))
        ' The test assembly is placed in the site's bin so the new application domain can load
        ' SiteHost and SiteResponse.
        File.Copy(GetType(Site).Assembly.Location, Path.Combine(Folder, "bin", "Tests.dll"), True)
        ' Mono compiles VB markup with vbnc; stubs/vbnc stands in for it.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(RepoRoot, "stubs") & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' This must come after the copy. It starts the site's application domain at Folder and
        ' returns a proxy to a SiteHost inside it.
        Host = CType(System.Web.Hosting.ApplicationHost.CreateApplicationHost(GetType(SiteHost), "/", Folder), SiteHost)
    End Sub

    Private Shared Sub CopyFolder(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Cleanup is best effort, and any error is swallowed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Db.Execute("", String.Format("DROP DATABASE IF EXISTS `{0}`", Database))
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>The test's own look at the database the site uses.</summary>
Public Class Db
    Public Shared Function Connection(database As String) As String
        ' With TreatTinyAsBoolean=false, tinyint flags read as numbers, so the tests compare them
        ' with "0" and "1".
        Return String.Format("Server=127.0.0.1;Port=3306;Database={0};User ID=autoprov;Password=autoprov;TreatTinyAsBoolean=false;", database)
    End Function

    ''' <summary>
    ''' Each call opens and closes its own connection. Several statements separated by ";" run as
    ''' one command.
    ''' </summary>
    Public Shared Sub Execute(database As String, sql As String)
        Using cn As New MySqlConnector.MySqlConnection(Connection(database))
            cn.Open()
            Using cmd As New MySqlConnector.MySqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' It returns the first column of the first row. COUNT(*) comes back as a Long, as StartTests
    ''' expects with 1L.
    ''' </summary>
    Public Shared Function Scalar(database As String, sql As String) As Object
        Using cn As New MySqlConnector.MySqlConnection(Connection(database))
            cn.Open()
            Using cmd As New MySqlConnector.MySqlCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class

''' <summary>
''' Classes marked with this collection share one Site, which is built once and disposed after them
''' all.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
