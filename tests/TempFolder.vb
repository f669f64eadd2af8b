' Each test works on files in a temp folder of its own.
Public MustInherit Class TempFolder
    Protected Dir As String

    <SetUp> Public Sub MakeFolder()
        Dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Dir)
    End Sub

    <TearDown> Public Sub RemoveFolder()
        Directory.Delete(Dir, True)
    End Sub
End Class
