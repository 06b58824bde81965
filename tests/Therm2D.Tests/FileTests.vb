''' <summary>
''' データファイル読み込み, ファイルへ保存 and 最近使用したファイル (AnalDat6).
''' </summary>
Public Class FileTests
    Implements IDisposable

    <Fact>
    Sub ReadMakesBackupAndAddsRecentFile()
        Dim fm = Data.Copy("two.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(fm))
        menu.MenuFile0.PerformClick()
        Assert.Equal(13, Npoint)
        Assert.Equal(2, Nelem)
        Assert.Equal(fm, UFileB(1))
        Assert.True(File.Exists(Path.ChangeExtension(fm, ".bak")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
