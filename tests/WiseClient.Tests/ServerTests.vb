''' <summary>
''' The Lynx jobs through WsClient against the server stand-in on a free loopback port.
''' </summary>
Public Class ServerTests
    Implements IDisposable

    Private ReadOnly Folder, Store As String
    Private ReadOnly Server As Net.HttpListener
    Private ReadOnly Client As WsClient

    ''' <summary>
    ''' Opens ProcessGetFile to the tests.
    ''' </summary>
    Private Class LynxProbe
        Inherits BackGroundFileWatcher_Lynx_Plugin
        Public Sub New(client As WsClient, token As String)
            ' The manager passed here is never started, so no timer runs Do_Work behind the test,
            ' and each test drives the steps itself.
            MyBase.New("LYNX1", client, token, New BackGroundTask_Manager, NLog.LogManager.GetLogger("test"))
        End Sub
        Public Function GetEvt(path As String) As ResponseDataObject
            Return ProcessGetFile(path)
        End Function
    End Class

    ''' <summary>
    ''' Each test gets its own temp folder, store and server. The devices line gives token T1,
    ''' plugin LYNX1, roles "Lynx,Display" and the watched folder, in that order.
    ''' </summary>
    Public Sub New()
        Dim root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)).FullName
        Folder = Directory.CreateDirectory(Path.Combine(root, "lynx")).FullName
        Store = Path.Combine(root, "store")
        File.WriteAllText(Path.Combine(root, "devices.txt"), "T1;LYNX1;Lynx,Display;" & Folder)
        ' Binding port 0 lets the system pick a free loopback port, which is released again so the
        ' server can listen on it.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Server = WiseServerStub.WiseServer.Start(port, Path.Combine(root, "devices.txt"), Store)
        Client = New WsClient("http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Close()
    End Sub

    Private Function Started() As LynxProbe
        Dim lynx As New LynxProbe(Client, "T1")
        Assert.Equal(0, lynx.Initialize())
        Return lynx
    End Function

    <Fact>
    Sub Initialize_RegistersAndTakesFolder_UnknownTokenIsUnbind()
        Assert.Equal(BackGroundTask_Plugin.BackGroundTaskPluginStatusENUM.initialized, Started().status)
        Dim stranger As New LynxProbe(Client, "T2")
        ' T2 is not in devices.txt, so the server replies rc 1, and the plugin is expected to fail
        ' and end in Unbind.
        Assert.NotEqual(0, stranger.Initialize())
        Assert.Equal(BackGroundTask_Plugin.BackGroundTaskPluginStatusENUM.Unbind, stranger.status)
    End Sub

    <Fact>
    Sub WorkStep_UploadsNewLynxFilesOldestFirst_Once()
        Dim lynx = Started()
        ' Only a.lif and b.jpg are expected in the store afterward, so lynx.evt, lynx.sch and
        ' c.txt must be left out by type or by name.
        For Each f In {"b.jpg", "a.lif", "lynx.evt", "lynx.sch", "c.txt"}
            File.WriteAllText(Path.Combine(Folder, f), "data of " & f)
        Next
        ' a.lif is two minutes old and b.jpg one minute old, so a.lif is sent first and the
        ' remembered date ends at b.jpg's write time.
        File.SetLastWriteTime(Path.Combine(Folder, "a.lif"), Now.AddMinutes(-2))
        File.SetLastWriteTime(Path.Combine(Folder, "b.jpg"), Now.AddMinutes(-1))
        lynx.Do_Work()
        Assert.Equal({"a.lif", "b.jpg"}, Directory.GetFiles(Store).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal("data of a.lif", File.ReadAllText(Path.Combine(Store, "a.lif")))
        ' Sent newest first, the step would leave the older date behind and send b.jpg again.
        For Each f In Directory.GetFiles(Store)
            File.Delete(f)
        Next
        lynx.Do_Work()
        Assert.Empty(Directory.GetFiles(Store))
    End Sub

    <Fact>
    Sub WorkStep_FetchesEventFile_OnlyWhenNewer()
        Dim lynx = Started()
        ' With no event file in the store, the server replies rc 0 with empty data, and
        ' ProcessGetFile is expected to report rc 20.
        Assert.Equal(20, lynx.GetEvt(Folder).rc)
        ' Writing into Store creates the server's event file, which the next work step fetches
        ' into Folder.
        File.WriteAllText(Path.Combine(Store, "lynx.evt"), "event 1")
        lynx.Do_Work()
        Assert.Equal("event 1", File.ReadAllText(Path.Combine(Folder, "lynx.evt")))
        ' The local copy is now written later than the server's, so the next step must leave it
        ' untouched.
        File.WriteAllText(Path.Combine(Folder, "lynx.evt"), "local")
        lynx.Do_Work()
        Assert.Equal("local", File.ReadAllText(Path.Combine(Folder, "lynx.evt")))
        ' Moving the server file a minute into the future makes it newer again, so it is fetched
        ' over the local copy.
        File.SetLastWriteTime(Path.Combine(Store, "lynx.evt"), Now.AddMinutes(1))
        lynx.Do_Work()
        Assert.Equal("event 1", File.ReadAllText(Path.Combine(Folder, "lynx.evt")))
        ' A fresh probe asked to write into a folder that does not exist is expected to give rc
        ' -13.
        Assert.Equal(-13, New LynxProbe(Client, "T1").GetEvt(Path.Combine(Folder, "missing")).rc)
    End Sub

    <Fact>
    Sub GetRoles_GivesTheDeviceRoles()
        ' The server sends the roles encrypted with its data key, and the client is expected to
        ' return them decrypted in data.
        Assert.Equal("Lynx,Display", Client.GetRoles("T1", "LYNX1").data)
    End Sub

End Class
