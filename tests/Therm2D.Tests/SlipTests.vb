''' <summary>
''' Slips mended in place: the contour time check (Th2DPos1), names derived from the data file
''' (FileName), データチェック with an undefined node, and the FEM2D import (AnalDat6).
''' </summary>
Public Class SlipTests
    Implements IDisposable

    <Fact>
    Sub ContourRefusesTimeMeshNotWritten()
        Dim dat = Data.Copy("square.dat")
        Dim rep = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "square-t.rep")
        ' The transient results are copied under the model's own .rep name, which Th2DPost offers
        ' by default, so its 設定 can be pressed without typing a name.
        File.Copy(rep, Path.ChangeExtension(dat, ".rep"))
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(dat))
        menu.MenuFile0.PerformClick()
        menu.MenuContour.PerformClick()
        Application.OpenForms.OfType(Of Th2DPost)().Single().Button1.PerformClick()
        Dim pos1 = Application.OpenForms.OfType(Of Th2DPos1)().Single()
        ' 5 is refused with the over-range message before any plot window is opened.
        pos1.TextBox4.Text = "5"
        pos1.Button1.PerformClick()
        Assert.Equal("入力エラー: 指定の計算メッシュ番号がオーバーです！", Ui.Seen.Single())
        Assert.Empty(Application.OpenForms.OfType(Of Th2DPos2)())
    End Sub

    <Fact>
    Sub ResultsFileNameKeepsDottedFolder()
        Dim dir = Path.GetDirectoryName(Data.Copy("square.dat"))
        ' The folder name gains a dot, so the default result name must replace only the file's
        ' extension, e.g. dir.v2/square.dat becomes dir.v2/square.rep and not a path cut at the
        ' folder's dot.
        Directory.Move(dir, dir & ".v2")
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(Path.Combine(dir & ".v2", "square.dat")))
        menu.MenuFile0.PerformClick()
        menu.MenuContour.PerformClick()
        Dim post = Application.OpenForms.OfType(Of Th2DPost)().Single()
        Assert.Equal(Path.Combine(dir & ".v2", "square.rep"), post.TextBox2.Text)
    End Sub

    <Fact>
    Sub DataCheckReportsUndefinedElementNode()
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(Data.Copy("square.dat")))
        menu.MenuFile0.PerformClick()
        ' The data check must name the element and the missing node instead of failing on the
        ' index.
        NNelem(1, 2) = 9   ' beyond Npoint, as if typed so in the element grid
        menu.MenuFile8.PerformClick()
        Assert.StartsWith("データエラー: Error1  要素番号 1の 節点番号 9は定義されていません！", Ui.Seen.Single())
    End Sub

    <Fact>
    Sub Fem2dImportSizesInitialTemperaturesAndDivisions()
        TempInit = Nothing : NMdivMax = 0   ' as at start, before any model was read
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(Data.Copy("fem2d.dat")))
        menu.MenuFile9.PerformClick()
        ' After the import, NMdivMax must be set again and TempInit sized for the new model, since
        ' both were reset above.
        Assert.Equal(1, NMdivMax)
        Ui.Expect(Type("1"), Type("50"))
        menu.MenuMatTemp.PerformClick()
        Assert.Equal("設定完了: 指定材料の初期温度を一括設定しました！", Ui.Seen.Single())
        ' Node 8 is the last of the imported model's 8 nodes, so the setting reaches the end of
        ' the array.
        Assert.Equal(50, TempInit(8))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
