Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels

Public Class HostTests

    <Fact>
    Public Sub AClientReachesTheServedObjectOverTcp()
        ' Serve is given the config file beside the test binaries, and it returns the URL the
        ' client connects to.
        Dim url As String = DBServiceHost.Host.Serve(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DBServiceHost.exe.config"))
        Try
            Dim proxy As GetRemotClassObject = Activator.GetObject(GetType(GetRemotClassObject), url)
            Assert.True(RemotingServices.IsTransparentProxy(proxy))
            Assert.Equal(12, proxy.GetDataConstitution().Tables("MonthHead").Rows.Count)
        Finally
            ' Sits in Finally so that the channel is removed even when an assertion fails.
            ChannelServices.UnregisterChannel(ChannelServices.RegisteredChannels(0))
        End Try
    End Sub

End Class
