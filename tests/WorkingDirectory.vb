<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts in a new empty working directory, since the jobs write beside it.
''' </summary>
Public MustInherit Class WorkingDirectory
    Sub New()
        Dim Folder = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(Folder)
        IO.Directory.SetCurrentDirectory(Folder)
    End Sub
End Class
