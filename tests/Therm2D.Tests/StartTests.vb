''' <summary>
''' The start: Th2DMenu reads the options and the recent-file list from the program folder.
''' </summary>
Public Class StartTests
    Implements IDisposable

    <Fact>
    Sub MenuLoadsOptionsAndRecentFiles()
        Dim dir = Application.StartupPath
        ' The first three of the five option lines become Koption(1) to Koption(3) and the checks
        ' of the first option items.
        File.WriteAllLines(Path.Combine(dir, "Th2DMenu.tmp"), {"0", "1", "0", "0", "0"})
        ' With two entries, items 1 and 2 show the number and path and item 3 stays disabled.
        File.WriteAllLines(Path.Combine(dir, "Th2DUFileB.tmp"), {"/data/a.dat", "/data/b.dat"})
        Dim menu As New Th2DMenu
        menu.Show()
        Assert.Equal(dir, DirOpen)
        Assert.Equal({0, 1, 0}, {Koption(1), Koption(2), Koption(3)})
        Assert.False(menu.MenuOpt1.Checked)
        Assert.True(menu.MenuOpt2.Checked)
        Assert.Equal("1: /data/a.dat", menu.UseFileB1.Text)
        Assert.Equal("2: /data/b.dat", menu.UseFileB2.Text)
        Assert.False(menu.UseFileB3.Enabled)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
