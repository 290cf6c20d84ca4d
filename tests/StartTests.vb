''' <summary>Issue "Build, start and CI": the first request sets up the database and sends the visitor to the login.</summary>
<Collection("site")>
Public Class StartTests
    Private ReadOnly pSite As Site

    Public Sub New(site As Site)
        pSite = site
    End Sub

    <Fact>
    Public Sub FirstRequestCreatesTheSchemaAndRedirectsToTheLogin()
        Dim r = New Browser(pSite).Get("/index.aspx")

        Assert.Equal(302, r.Status)
        Assert.EndsWith("/editor/builder/login.aspx", r.Header("Location"))
        Assert.Equal(1L, Db.Scalar(pSite.Database, "SELECT COUNT(*) FROM ninja_configurations"))
        Assert.Equal("admin", Db.Scalar(pSite.Database, "SELECT LoginName FROM ninja_agents WHERE isSuperAdmin=1"))

        ' The checks ran once: a removed configuration row is not written again.
        Db.Execute(pSite.Database, "DELETE FROM ninja_configurations")
        Assert.Equal(302, New Browser(pSite).Get("/index.aspx").Status)
        Assert.Equal(0L, Db.Scalar(pSite.Database, "SELECT COUNT(*) FROM ninja_configurations"))
    End Sub

    <Fact>
    Public Sub WithoutTheDatabaseAPageShowsTheDetailedError()
        Using down As New Site("autoprov_test_down_" & Guid.NewGuid().ToString("N").Substring(0, 8), 1)
            Dim r = New Browser(down).Get("/index.aspx")

            Assert.Contains("Data base is not accessible!", r.Text)
        End Using
    End Sub
End Class
