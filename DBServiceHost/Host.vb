''' <summary>
''' The start: serves GetRemotClassObject over .NET Remoting as DBServiceHost.exe.config says,
''' and runs until stopped.
''' </summary>
Public Module Host

    Public Sub Main()
        Console.WriteLine("Serving " & Serve(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Registers the channel and the object of the configuration file; returns the object's URL.</summary>
    Public Function Serve(ByVal configFile As String) As String
        RemotingConfiguration.Configure(configFile, False)
        Dim uri As String = RemotingConfiguration.GetRegisteredWellKnownServiceTypes()(0).ObjectUri
        Return CType(ChannelServices.RegisteredChannels(0), IChannelReceiver).GetUrlsForUri(uri)(0)
    End Function

End Module
