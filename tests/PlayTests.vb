''' <summary>
''' Plays a downloaded episode from its context menu and checks three things. The player shows the
''' file's full path and starts playing. Removing a playing episode is refused. A click on the
''' player stops and hides it and leaves the file in place.
''' </summary>
Public Class PlayTests

    <Fact>
    Public Sub Play_Episode_shows_the_player_with_the_file_and_stopping_hides_it()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/a.xml", "Show A"))
        WriteData(root, "new_netcasts.dat", Episode("Show A", "First episode", "first.mp3"))
        Directory.CreateDirectory(Path.Combine(root, "netcasts", "Show A"))
        File.WriteAllBytes(Path.Combine(root, "netcasts", "Show A", "first.mp3"), New Byte(99) {})
        Dim f As Form1 = StartForm1(root)

        ' Row 0 is the show and row 1 is its only episode.
        f.lv1.Items(1).Selected = True
        f.PlayEpisodeToolStripMenuItem.PerformClick()

        Assert.True(f.media_episode.Visible And f.wm_art.Visible)
        Assert.Equal(root & "\netcasts\Show A\first.mp3", f.media_episode.URL)
        Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, f.media_episode.playState)
        ' Removal is tried while playback is still running, so exactly one warning is expected.
        Using m As Modal = Modal.CloseAll()
            f.RemoveEpisodeToolStripMenuItem.PerformClick()
            Assert.Contains("Please stop playing this episode before removing it.", m.Shown.Single())
        End Using

        ' The user stops the player by clicking it.
        ClickOn(f.media_episode)

        Assert.False(f.media_episode.Visible Or f.wm_art.Visible Or f.wm_label.Visible)
        Assert.Equal("", f.media_episode.URL)
        Assert.True(File.Exists(Path.Combine(root, "netcasts", "Show A", "first.mp3")))
    End Sub

End Class
