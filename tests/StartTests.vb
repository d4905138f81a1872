Imports NetcastXpress

Public Class StartTests

    <Fact>
    Public Sub Start_reads_the_shows_and_draws_the_list()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/a.xml", "Show A").Concat(Show("http://127.0.0.1/b.xml", "Show B")).ToArray())
        WriteData(root, "new_netcasts.dat", Episode("Show A", "First episode", "first.mp3"))

        Dim f As Form1 = StartForm1(root)

        Assert.Equal(2, galHeader.Count)
        Assert.Equal({" Show A", "     First episode", " Show B"}, Rows(f))
        Assert.Equal(root & "\data\", path_data)
        Assert.Equal("To Send: 00:01:00", f.lblSyncStatus.Text)
    End Sub

End Class
