''' <summary>
''' 後処理 (Th2DPost): 等温線図の作画, スライドショー, 主要値表示 and グラフデータ, on the result
''' files data/square.rep (steady) and data/square-t.rep (transient, output at 0, .25, .5, .75 and
''' 1), both written by Th2DCal4 from square.dat.
''' </summary>
Public Class PostTests
    Implements IDisposable

    ''' <summary>Takes a copy of the model (square.dat unless named), opens 後処理 with the menu item
    ''' that click presses, gives it data/name (or name itself when it is a full path) as the result
    ''' file, presses 設定 and returns the model's path.</summary>
    Private Function Post(click As Action(Of Th2DMenu), name As String, Optional model As String = "square.dat") As String
        Fm = Data.Copy(model)
        Dim menu As New Th2DMenu
        menu.Show()
        click(menu)
        Dim form = Application.OpenForms.OfType(Of Th2DPost)().Single()
        form.TextBox2.Text = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
        form.Button1.PerformClick()
        Return Fm
    End Function

    ''' <summary>The colour drawn at model point (x, 0.5) of the picture.</summary>
    Private Function ColourAt(picture As Drawing.Image, x As Single) As Drawing.Color
        Dim y = 0.5F
        XYCalc2(Kaxis, x, y)
        Return CType(picture, Drawing.Bitmap).GetPixel(CInt(x), CInt(y))
    End Function

    <Fact>
    Sub ContourColoursSteadyResult()
        Post(Sub(m) m.MenuContour.PerformClick(), "square.rep")
        Dim setup = Application.OpenForms.OfType(Of Th2DPos1)().Single()
        Assert.Equal("温度範囲は 0～ 100", setup.Label3.Text)
        setup.Button1.PerformClick()
        Dim plot = Application.OpenForms.OfType(Of Th2DPos2)().Single()
        Dim cold = ColourAt(plot.PictureBox1.Image, 0.1F)
        Dim hot = ColourAt(plot.PictureBox1.Image, 0.9F)
        Assert.True(cold.B > cold.R And hot.R > hot.B, cold.ToString() & hot.ToString())
    End Sub

    ''' <summary>steps-t.rep: steps.dat (2 boundary steps) over 5 cycles, output every 2nd cycle,
    ''' so cycles 0, 2, 4 and the last, 5, are in the file.</summary>
    <Fact>
    Sub ContourTakesLastCycleButNotOneNotWritten()
        Post(Sub(m) m.MenuContour.PerformClick(), "steps-t.rep", "steps.dat")
        Dim setup = Application.OpenForms.OfType(Of Th2DPos1)().Single()
        setup.TextBox4.Text = "3"
        setup.TextBox5.Text = "1"
        Ui.Expect()
        setup.Button1.PerformClick()
        Assert.Equal({"入力エラー: 指定のサイクル番号は出力されていません！"}, Ui.Seen)
        setup.TextBox4.Text = "5"
        setup.Button1.PerformClick()
        Assert.Single(Application.OpenForms.OfType(Of Th2DPos2)())
        Assert.Equal(45.02F, Tu(2))
    End Sub

    ''' <summary>Opens the plot window T of the job that click opens on the result file name, drags
    ''' a frame with the left button on its picture from below right of the square to above left of
    ''' it in two moves, raising the handlers as a user's press, moves and release do, and checks
    ''' that the zoom asked for takes the element.</summary>
    Private Sub DragUpAndLeftOverSquare(Of T As Form)(click As Action(Of Th2DMenu), name As String)
        Post(click, name)
        Opened(Of Th2DPos1)().Button1.PerformClick()
        Dim form = Opened(Of T)()
        Ui.Expect(Press("Yes"))
        Mouse(form, ("MouseDown", 1.03F, -0.03F), ("MouseMove", 0.5F, 0.5F), ("MouseMove", -0.03F, 1.03F),
              ("MouseUp", -0.03F, 1.03F))
        Assert.Equal({"画像の拡大: 選択領域を拡大しますか？"}, Ui.Seen)
    End Sub

    ''' <summary>Raises the form's left-button picture handlers named in steps at model points.</summary>
    Private Sub Mouse(form As Form, ParamArray steps() As (handler As String, x As Single, y As Single))
        For Each s In steps
            Dim x = s.x, y = s.y
            XYCalc2(Kaxis, x, y)
            Dim args = New MouseEventArgs(MouseButtons.Left, 1, CInt(x), CInt(y), 0)
            form.GetType().GetMethod("PictureBox1_" & s.handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, args})
        Next
    End Sub

    <Fact>
    Sub ContourZoomsFrameDraggedUpAndLeft()
        DragUpAndLeftOverSquare(Of Th2DPos2)(Sub(m) m.MenuContour.PerformClick(), "square.rep")
    End Sub

    ''' <summary>A frame dragged round the square and not taken leaves its corner in pixels; a click
    ''' up and left of the square would, with that corner, hold the square.</summary>
    <Fact>
    Sub ContourClickAfterDragZoomsNothing()
        Post(Sub(m) m.MenuContour.PerformClick(), "square.rep")
        Opened(Of Th2DPos1)().Button1.PerformClick()
        Dim form = Opened(Of Th2DPos2)()
        Ui.Expect(Press("No"), Press("Yes"))
        Mouse(form, ("MouseDown", 1.03F, -0.03F), ("MouseMove", -0.03F, 1.03F), ("MouseUp", -0.03F, 1.03F),
              ("MouseDown", -0.02F, 1.02F), ("MouseUp", -0.02F, 1.02F))
        Assert.Equal("操作エラー: 拡大する要素がありません！", Ui.Seen.Last())
    End Sub

    <Fact>
    Sub SlideShowSavesOneJpegPerTime()
        Dim model = Post(Sub(m) m.MenuContourS.PerformClick(), "square-t.rep")
        Application.OpenForms.OfType(Of Th2DPos1)().Single().Button1.PerformClick()
        Dim show = Application.OpenForms.OfType(Of Th2DPos3)().Single()
        Dim dir = Path.GetDirectoryName(model)
        Ui.Expect(PickSave(Path.Combine(dir, "slide.jpg")))
        show.Button7.PerformClick()
        Ui.Expect()
        show.Button8.PerformClick()
        Assert.Equal({"動作終了: スライドのファイル保存が終了しました！"}, Ui.Seen)
        Dim frames = Directory.GetFiles(dir, "slide*.jpg").OrderBy(Function(f) f).ToArray()
        Assert.Equal({"slide.jpg", "slide_0001.jpg", "slide_0002.jpg", "slide_0003.jpg", "slide_0004.jpg"},
                     frames.Select(Function(f) Path.GetFileName(f)))
        Dim first = ColourAt(Drawing.Image.FromFile(frames(0)), 0.9F)
        Dim last = ColourAt(Drawing.Image.FromFile(frames(4)), 0.9F)
        Assert.True(first.B > first.R And last.R > last.B, first.ToString() & last.ToString())
    End Sub

    <Fact>
    Sub SlideShowZoomsFrameDraggedUpAndLeft()
        DragUpAndLeftOverSquare(Of Th2DPos3)(Sub(m) m.MenuContourS.PerformClick(), "square-t.rep")
    End Sub

    <Fact>
    Sub KeyValuesShownAndCopied()
        Ui.Expect(Press("Yes"))
        Post(Sub(m) m.MenuPostKD.PerformClick(), "square.rep")
        Assert.Contains("TempMax,     100,                3", Ui.Seen.Single())
        Assert.Contains("TempMax,     100,                3", Clipboard.GetText())
    End Sub

    ''' <summary>Runs the job that click opens on a copy of square.rep cut off before its min/max
    ''' section, and checks that the job says so.</summary>
    Private Sub PostWithoutMinMax(click As Action(Of Th2DMenu))
        Dim cut = Data.Copy("square.rep")
        Dim lines = File.ReadAllLines(cut)
        File.WriteAllLines(cut, lines.Take(lines.Length - 5))
        Ui.Expect()
        Post(click, cut)
        Assert.Equal({"データエラー: 最低・最高温度データがありません！"}, Ui.Seen)
    End Sub

    <Fact>
    Sub KeyValuesRefuseFileWithoutMinMax()
        PostWithoutMinMax(Sub(m) m.MenuPostKD.PerformClick())
    End Sub

    <Fact>
    Sub ContourSetupTakesFileWithoutMinMax()
        PostWithoutMinMax(Sub(m) m.MenuContour.PerformClick())
        Assert.Equal("温度範囲は 0～ 100", Opened(Of Th2DPos1)().Label3.Text)
    End Sub

    <Fact>
    Sub GraphDataWritesNodeHistory()
        Dim model = Post(Sub(m) m.MenuGraphData.PerformClick(), "square-t.rep")
        Dim graph = Application.OpenForms.OfType(Of Th2DPos4)().Single()
        graph.TextBox1.Text = "1"
        graph.Button1.PerformClick()
        Dim nodes = Application.OpenForms.OfType(Of Th2DPos5)().Single()
        nodes.DataGrid1(0, 1) = "2"
        Ui.Expect()
        nodes.Button1.PerformClick()
        Assert.Equal({"計算終了: グラフデータをファイル出力しました。"}, Ui.Seen)
        Dim lines = File.ReadAllLines(Path.ChangeExtension(model, Nothing) & "-Graph.txt")
        Assert.Equal({"時間,節点2", " 0,   0", " .25,   44.73", " .5,   49.77", " .75,   50.03", " 1,   50", "END"},
                     lines.Skip(6))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
