''' <summary>
''' 定常解析, 非定常解析 and the batch runs (Th2DCalc, Th2DCalB, solved by Th2DCal4).
''' </summary>
Public Class CalcTests
    Implements IDisposable

    <Fact>
    Sub SteadySolveGivesLinearProfile()
        Dim rep = Solve("square.dat", Sub(m) m.MenuCal0.PerformClick())
        Dim t = Blocks(rep).Single()
        Assert.Equal({50.0, 50.0}, {t(1), t(5)})
    End Sub

    <Fact>
    Sub TransientWritesEachOutputTimeRisingToSteady()
        Dim rep = Solve("square.dat", Transient("1", "4", "0.01"))
        Dim mid = Blocks(rep).Select(Function(t) t(1)).ToList()
        Assert.Equal(5, mid.Count)
        For i = 1 To 4
            Assert.True(mid(i) > mid(i - 1), String.Join(", ", mid))
        Next
        Assert.InRange(mid(4), 49.0, 50.0)
    End Sub

    <Fact>
    Sub RadiationGroupSideSeenOnlyByItsLaterPointsStillExchanges()
        ' Of side 2 (nodes 15, 16, 9) only the first Gauss point lies above the plane of side 1,
        ' so side 1 sees the later two.
        Dim rep = Solve("cavity.dat", Transient("1", "1", "0.01"))
        Dim t = Blocks(rep).Last()
        Assert.True(t(1) < 999.0 And t(15) > 301.0, t(1) & ", " & t(15))
    End Sub

    <Fact>
    Sub EmptyResultFileIsRefusedAndWindowStays()
        Fm = Data.Copy("square.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuCal0.PerformClick()
        Dim calc = Application.OpenForms.OfType(Of Th2DCalc)().Single()
        calc.TextBox2.Text = ""
        Ui.Expect()
        calc.Button1.PerformClick()
        Assert.Equal({"入力エラー: 計算結果ファイルが指定されていません！"}, Ui.Seen)
        Assert.True(calc.Visible)
    End Sub

    <Fact>
    Sub BatchSolvesEachFileWithoutMessages()
        Dim fa = Data.Copy("square.dat")
        Dim fb = Data.Copy("two.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuCal2.PerformClick()
        Dim calc = Application.OpenForms.OfType(Of Th2DCalB)().Single()
        Ui.Expect(PickFile("""" & fa & """ """ & fb & """"))
        calc.Button3.PerformClick()
        calc.Button1.PerformClick()
        Assert.Equal({"バッチ処理終了: 2 個のデータファイルの計算が終了しました。"}, Ui.Seen)
        Assert.True(File.Exists(Path.ChangeExtension(fa, ".rep")))
        Assert.True(File.Exists(Path.ChangeExtension(fb, ".rep")))
    End Sub

    <Fact>
    Sub SteadyBatchIsRefusedForAModelWithRadiation()
        Fm = Data.Copy("group.dat")
        DfileInputU(Fm)
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect()
        menu.MenuCal2.PerformClick()
        Assert.Equal({"条件エラー: 熱放射がある場合は非定常解析になります！"}, Ui.Seen)
        Assert.Empty(Application.OpenForms.OfType(Of Th2DCalB)())
    End Sub

    <Fact>
    Sub FixedTemperatureOfMinus999IsOff()
        Dim rep = Solve("square-off.dat", Sub(m) m.MenuCal0.PerformClick())
        Assert.All(Blocks(rep).Single(), Sub(v) Assert.Equal(100.0, v))
    End Sub

    ''' <summary>Opens the set-up window from the menu on a copy of the model, presses 設定 and
    ''' returns the result file.</summary>
    Private Function Solve(name As String, open As Action(Of Th2DMenu)) As String
        Fm = Data.Copy(name)
        Dim menu As New Th2DMenu
        menu.Show()
        open(menu)
        Ui.Expect(Press("OK"))
        Application.OpenForms.OfType(Of Th2DCalc)().Single().Button1.PerformClick()
        Return Path.ChangeExtension(Fm, ".rep")
    End Function

    ''' <summary>Opens 非定常解析 and sets the end time, the number of output times and the
    ''' initial time step.</summary>
    Private Function Transient(timeMax As String, outputs As String, dtime As String) As Action(Of Th2DMenu)
        Return Sub(m)
                   m.MenuCal1.PerformClick()
                   Dim calc = Application.OpenForms.OfType(Of Th2DCalc)().Single()
                   calc.TextBox3.Text = timeMax
                   calc.TextBox4.Text = outputs
                   calc.TextBox7.Text = dtime
               End Sub
    End Function

    ''' <summary>The node temperatures of each block of the result file, node 1 first.</summary>
    Private Function Blocks(rep As String) As List(Of Double())
        Dim lines = File.ReadAllLines(rep)
        Return Enumerable.Range(0, lines.Length).Where(Function(i) lines(i) = "＜節点番号、温度＞").
            Select(Function(i) lines.Skip(i + 1).Take(Npoint).Select(Function(l) Val(l.Split(","c)(1))).ToArray()).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
