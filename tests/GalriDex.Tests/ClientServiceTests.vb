Imports GalriDex.ClientService
Imports GalriDex.ClientService.Service
Imports GalriDex.Core
Imports Xunit

''' <summary>
''' One StandInService fixture serves every test in this class; the constructor points the shared
''' service URL at it before each test.
''' </summary>
Public Class ClientServiceTests
    Implements IClassFixture(Of StandInService)

    Private ReadOnly service As StandInService

    Public Sub New(fixture As StandInService)
        service = fixture
        ' serviceConfig.url is global, so each ExService created after this talks to the fixture.
        ClientService.modstd.serviceConfig.url = fixture.Url & "/Service/GalriDexService.svc"
    End Sub

    <Fact>
    Public Sub Login_AnswersAccountJsonOnlyForTheRightPassword()
        Dim svc As New ExService
        Dim account As String = svc.Login("alice", "alice-pass")
        Assert.StartsWith("{", account)
        Dim info As AccountInfo = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of AccountInfo)(account)
        Assert.Equal("Alice Chen", info.UserName)
        Assert.False(svc.Login("alice", "wrong").StartsWith("{"))
        ' The saved password form, the encrypted text wrapped in ^* and #!, must be accepted as
        ' well as the plain password.
        Assert.StartsWith("{", svc.Login("alice", "^*" & JMOper.encrypt("alice-pass", "YOUR-ENCRYPTION-KEY") & "#!"))
    End Sub

    <Fact>
    Public Sub GetTenantsAsync_GivesTheUsersTenants()
        Dim result As String = Nothing
        ' The Completed event may be raised on another thread, so the test waits on an event with
        ' a timeout instead of hanging.
        Dim done As New Threading.ManualResetEvent(False)
        Dim svc As New ExService
        AddHandler svc.GetTenantsCompleted, Sub(sender As Object, e As GetTenantsCompletedEventArgs)
                                                result = e.Result
                                                done.Set()
                                            End Sub
        svc.GetTenantsAsync("alice", "alice-pass")
        Assert.True(done.WaitOne(10000))
        Dim tenants = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of List(Of TenantInfo))(result)
        ' The tenants must come back in the service's order, 1001 then 1002.
        Assert.Equal({1001L, 1002L}, tenants.Select(Function(t) t.TenantID))
        Assert.Equal("North Office", tenants(0).TenantName)
    End Sub

    <Fact>
    Public Sub GetAppsAsync_GivesAppsNewerThanTheDate_OrAnErrorWhenTheServiceIsDown()
        Dim apps As List(Of Client_App) = Nothing
        Dim done As New Threading.ManualResetEvent(False)
        Dim svc As New ExService
        AddHandler svc.GetAppsCompleted, Sub(sender As Object, e As GetAppsCompletedEventArgs)
                                             apps = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of List(Of Client_App))(e.Result)
                                             done.Set()
                                         End Sub
        svc.GetAppsAsync(New DateTime(2026, 2, 1))
        Assert.True(done.WaitOne(10000))
        ' The app codes are sorted before comparing, so the service's order does not matter.
        Assert.Equal({"GalriDex", "GalriDexPrint"}, apps.Select(Function(a) a.AppCode).OrderBy(Function(c) c))

        Dim errorSeen As Exception = Nothing
        done.Reset()
        Dim liveUrl As String = ClientService.modstd.serviceConfig.url
        ' Port 0 lets the system pick a free port; once the listener stops, nothing listens there,
        ' so the call cannot connect.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        ClientService.modstd.serviceConfig.url = "http://localhost:" & CType(probe.LocalEndpoint, Net.IPEndPoint).Port & "/Service/GalriDexService.svc"
        probe.Stop()
        Dim down As New ExService
        ' The test relies on ExService taking the URL when it is constructed: the live URL is
        ' restored right away, yet this proxy must still use the dead port.
        ClientService.modstd.serviceConfig.url = liveUrl
        AddHandler down.GetAppsCompleted, Sub(sender As Object, e As GetAppsCompletedEventArgs)
                                              errorSeen = e.Error
                                              done.Set()
                                          End Sub
        down.GetAppsAsync(New DateTime(2026, 2, 1))
        ' The longer wait leaves room for the connection attempt to fail.
        Assert.True(done.WaitOne(30000))
        Assert.NotNull(errorSeen)
    End Sub

    <Fact>
    Public Sub ExecgotoUrl_AsksTheServiceOnlyWhenLoggedIn()
        ' accInfo is the shared Core account, so this test changes it for the whole process.
        accInfo = New AccountInfo With {.UserCode = "bob", .PWD = "bob-pass", .isLogin = False}
        ExService.ExecgotoUrl("/logged/out")
        accInfo.isLogin = True
        ExService.ExecgotoUrl("/logged/in")
        ' Waiting for the logged-in request first gives the earlier logged-out call time to arrive
        ' had it been sent, so the next check is meaningful.
        Assert.True(service.WaitFor("gotoUrl bob /logged/in"))
        Assert.False(service.Received("gotoUrl bob /logged/out"))
    End Sub
End Class
