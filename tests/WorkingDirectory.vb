<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts in a new empty working directory, since the jobs write beside it. The
''' stand-in sites start once, on a free loopback port, before any job reads the site addresses.
''' </summary>
Public MustInherit Class WorkingDirectory
    Shared Sub New()
        Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
        Probe.Stop()
        Dim Listener = Sites.Program.Start(Port)
        Task.Run(Sub() Sites.Program.Serve(Listener))
        For Each Name In {"REDFIN_URL", "REGRID_URL", "SEARCHPEOPLEFREE_URL"}
            Environment.SetEnvironmentVariable(Name, $"http://127.0.0.1:{Port}")
        Next
    End Sub

    Sub New()
        Dim Folder = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(Folder)
        IO.Directory.SetCurrentDirectory(Folder)
    End Sub
End Class
