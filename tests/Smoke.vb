Public Class Smoke
    <Fact>
    Public Sub Runs()
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(GetType(Smoke).Assembly.Location), "libcoredll.so")))
    End Sub
End Class
