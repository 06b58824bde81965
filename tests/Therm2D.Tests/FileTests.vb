''' <summary>
''' データファイル読み込み, ファイルへ保存 and 最近使用したファイル (AnalDat6).
''' </summary>
Public Class FileTests
    Implements IDisposable

    ''' <summary>
    ''' Data.Copy puts a fresh copy of two.dat in its own folder, so the .bak checked below can only
    ''' come from this read; UFileB(1) is the head of the recent-file list.
    ''' </summary>
    <Fact>
    Sub ReadMakesBackupAndAddsRecentFile()
        Dim fm = Data.Copy("two.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        ' The reply must be queued before the click, because PerformClick does not return until
        ' the modal file dialog closes; Ui's timer picks the file meanwhile.
        Ui.Expect(PickFile(fm))
        menu.MenuFile0.PerformClick()
        Assert.Equal(13, Npoint)
        Assert.Equal(2, Nelem)
        Assert.Equal(fm, UFileB(1))
        Assert.True(File.Exists(Path.ChangeExtension(fm, ".bak")))
    End Sub

    <Fact>
    Sub ReadRefusesOtherFile()
        ' two.dat is loaded first, so the refused read must leave its 13 nodes in memory rather
        ' than clear or half-replace them.
        DfileInputU(Data.Copy("two.dat"))
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(Data.Copy("fem2d.dat")))
        menu.MenuFile0.PerformClick()
        Assert.Contains("データエラー: データファイルが違います！", Ui.Seen)
        Assert.Equal(13, Npoint)
    End Sub

    <Fact>
    Sub SaveWritesModel()
        Dim model = Data.Copy("two.dat")
        DfileInputU(model)
        ' Marks the model as changed, so a successful save can be seen resetting the flag to 0.
        KdataChange = 1
        Dim saved = Path.Combine(Path.GetDirectoryName(model), "saved.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        ' PickSave rather than PickFile leaves the timer free to answer any prompt the save dialog
        ' opens next.
        Ui.Expect(PickSave(saved))
        menu.MenuFile3.PerformClick()
        Assert.Contains("ファイル保存完了: データをファイルへ保存しました。", Ui.Seen)
        Assert.Equal(0, KdataChange)
        Assert.Equal(saved, UFileB(1))
        ' Clearing the node count proves that the values checked after the next read come from the
        ' saved file and not from memory.
        Npoint = 0
        DfileInputU(saved)
        Assert.Equal({13, 2, 1}, {Npoint, Nelem, Namb})
        Assert.Equal({2.0F, 100.0F}, {X(10), TempAmb(1, 1)})
    End Sub

    <Fact>
    Sub RecentFileOpensEntry()
        Dim model = Data.Copy("two.dat")
        ' The recent-file list the menu reads at start gets the copy of two.dat as its only entry,
        ' so UseFileB1 points at it.
        File.WriteAllLines(Path.Combine(Application.StartupPath, "Th2DUFileB.tmp"), {model})
        Npoint = 0
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(Press("Open"))
        menu.UseFileB1.PerformClick()
        Assert.Equal(13, Npoint)
        Assert.Equal(model, Fm)
    End Sub

    <Fact>
    Sub RecentFileAsksBeforeDroppingChanges()
        ' Entry 1 is two.dat while the current, changed model is square.dat; answering No to the
        ' warning must keep square.dat's 8 nodes.
        File.WriteAllLines(Path.Combine(Application.StartupPath, "Th2DUFileB.tmp"), {Data.Copy("two.dat")})
        Fm = Data.Copy("square.dat")
        DfileInputU(Fm)
        KdataChange = 1
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(Press("No"))
        menu.UseFileB1.PerformClick()
        Assert.Equal({"データ変更の警告: " & Fm & "ファイルが変更されていますが、保存なしでよいですか？"}, Ui.Seen)
        Assert.Equal(8, Npoint)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' CloseAll runs after every test and removes option, list and name state, so no test sees
        ' another's files or flags.
        CloseAll()
    End Sub
End Class
