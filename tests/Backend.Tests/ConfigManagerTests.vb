''' <summary>
''' ConfigManagerTests checks how ConfigManager picks the connection string name and the command
''' timeout. ConfigManager keeps its settings in shared state that persists across tests. Because of
''' that, the fields capture the name, session variable, timeout and configuration system when each
''' test instance is built, and Dispose puts them all back after every test. Dispose also clears
''' HttpContext.Current and the session-wide flag. The tests cover a process-wide name, a name taken
''' from the web session, and a timeout that must reach executed commands.
''' </summary>
Public Class ConfigManagerTests
    Implements IDisposable

    ''' <summary>
    ''' These values are read before the test runs, so Dispose restores what the previous test left
    ''' in place.
    ''' </summary>
    Private ReadOnly name As String = ConfigManager.ConnectionStringName
    Private ReadOnly sessionVariable As String = ConfigManager.SessionVariableForConnectionStringName
    Private ReadOnly timeout As Integer = ConfigManager.CommandTimeOut
    ' Mono's System.Web takes over the process's configuration once an HttpContext is made.
    Private ReadOnly configSystem As Object = GetType(ConfigurationManager).GetProperty("ConfigurationSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)

    Public Sub Dispose() Implements IDisposable.Dispose
        ConfigManager.IsSessionWideConnectionString = False
        ConfigManager.ConnectionStringName = name
        ConfigManager.SessionVariableForConnectionStringName = sessionVariable
        ConfigManager.CommandTimeOut = timeout
        HttpContext.Current = Nothing
        ' The configuration system is restored through the non-public ChangeConfigurationSystem,
        ' putting back the object captured before any HttpContext was made.
        GetType(ConfigurationManager).GetMethod("ChangeConfigurationSystem", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {configSystem})
    End Sub

    Private Shared Function SelectOne() As Object
        Return AdDataAccessComponent.Select("select 1").Tables(0).Rows(0)(0)
    End Function

    <Fact>
    Public Sub ProcessWideNamePicksTheDatabase()
        ConfigManager.ConnectionStringName = "Backend"
        Assert.Equal(1, SelectOne())
        ConfigManager.ConnectionStringName = "Nowhere"
        ' An unknown name is expected to fail with a ConfigurationException rather than reach a
        ' database.
        Assert.ThrowsAny(Of ConfigurationException)(Function() SelectOne())
    End Sub

    <Fact>
    Public Sub SessionWideNameComesFromTheWebSession()
        ' A request, a response and an in-process session are built by hand, so
        ' HttpContext.Current.Session exists without a web server.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(New IO.StringWriter()))
        SessionStateUtility.AddHttpSessionStateToContext(HttpContext.Current, New HttpSessionStateContainer("id",
            New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current.Session("database") = "Backend"
        ConfigManager.ConnectionStringName = "Nowhere"
        ConfigManager.SessionVariableForConnectionStringName = "database"
        ConfigManager.IsSessionWideConnectionString = True
        ' With the session-wide flag on, the name comes from the session key "database" and
        ' overrides the process-wide "Nowhere".
        Assert.Equal("Backend", ConfigManager.ConnectionStringName)
    End Sub

    <Fact>
    Public Sub CommandTimeoutReachesTheCommands()
        ConfigManager.ConnectionStringName = "Backend"
        AdDataAccessComponent.ExecuteNonQuery(New AdDataAccessOptions With {.Query =
            "create or replace function cm_sleep(p_seconds float8) returns int as 'select 1 from pg_sleep(p_seconds)' language sql"})
        Dim sleep = New Dictionary(Of String, Object) From {{"p_seconds", 3.0}}
        ' A 3-second sleep under a 1-second timeout must fail, while a 5-second timeout lets the
        ' same call finish. This shows the setting reaches the command.
        ConfigManager.CommandTimeOut = 1
        Assert.ThrowsAny(Of Exception)(Function() AdDataAccessComponent.Execute("cm_sleep", sleep))
        ConfigManager.CommandTimeOut = 5
        AdDataAccessComponent.Execute("cm_sleep", sleep)
    End Sub
End Class
