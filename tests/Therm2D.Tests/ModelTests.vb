''' <summary>
''' The model jobs of the 解析データ and 計算 menus that work on the model in memory or on its file:
''' オプション, 構造の作画, 構造モデルの移動, 構造の合成, 材料別の初期温度設定, データチェック,
''' FEM2Dファイルから入力, 体積計算 and 終了.
''' </summary>
Public Class ModelTests
    Implements IDisposable

    ''' <summary>Copies data/name to a fresh folder and reads it as the current model.</summary>
    Private Sub Open(name As String)
        ' Setting Fm makes this copy the current model file, whose name later jobs and warnings
        ' use.
        Fm = Data.Copy(name)
        DfileInputU(Fm)
    End Sub

    <Fact>
    Sub OptionsAreKeptForNextStart()
        Dim menu As New Th2DMenu
        menu.Show()
        ' Options 1 and 3 are clicked and option 2 is not; the expected 0, 1, 0 shows the clicked
        ' ones end up off and option 2 on.
        menu.MenuOpt1.PerformClick()
        menu.MenuOpt3.PerformClick()
        ' Closing the first menu lets the second read the options back from the program folder, as
        ' a new start would.
        menu.Close()
        Dim again As New Th2DMenu
        again.Show()
        Assert.Equal({0, 1, 0}, {Koption(1), Koption(2), Koption(3)})
        Assert.Equal({False, True, False}, {again.MenuOpt1.Checked, again.MenuOpt2.Checked, again.MenuOpt3.Checked})
    End Sub

    <Fact>
    Sub DrawShowsModel()
        Open("two.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuFile5.PerformClick()
        Dim draw = Application.OpenForms.OfType(Of Th2DDraw)().Single()
        Assert.Equal("２要素", draw.Label1.Text)
        Dim picture = CType(draw.PictureBox1.Image, Drawing.Bitmap)
        ' two.dat spans x from 0 to 2 with its two elements meeting at x = 1, so x1 lies on a
        ' drawn edge and x0 inside an element.
        Dim x0 = 0.5F, x1 = 1.0F, y = 0.5F
        ' XYCalc2 turns model coordinates into picture pixels in place.
        XYCalc2(Kaxis, x0, y)
        ' y was already turned into pixels by the call above; a literal is passed here so it is
        ' not converted twice.
        XYCalc2(Kaxis, x1, 0.5F)
        Assert.Equal(Drawing.Color.Black.ToArgb(), picture.GetPixel(CInt(x1), CInt(y)).ToArgb())
        Assert.Equal(Drawing.Color.White.ToArgb(), picture.GetPixel(CInt(x0), CInt(y)).ToArgb())
    End Sub

    <Fact>
    Sub MoveTurnsAndShiftsModel()
        Open("square.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuFile6.PerformClick()
        Dim move = Application.OpenForms.OfType(Of AnalDat8)().Single()
        move.TextBox1.Text = "1"
        move.TextBox3.Text = "90"
        ' The dialog raised by the move is answered No; the model in memory is still moved and
        ' flagged as changed.
        Ui.Expect(Press("No"))
        move.Button1.PerformClick()
        Assert.Equal(1.0F, X(3), 4)
        Assert.Equal(1.0F, Y(3), 4)
        Assert.Equal(1, KdataChange)
    End Sub

    <Fact>
    Sub JoinAddsSquareAtNode()
        Dim square = Data.Copy("square.dat")
        Join(square, square, "3", "1")
        ' Two 8-node squares make 16 nodes; sharing the edge nodes 3, 4 and 5 leaves 13, and the
        ' new element reuses those three and adds nodes 9 to 13.
        Assert.Equal({2, 13, 6}, {Nelem, Npoint, Nbound})
        Assert.Equal({3, 9, 10, 11, 12, 13, 5, 4}, Enumerable.Range(1, 8).Select(Function(j) NNelem(2, j)))
        ' X(10) = 2 shows the added square shifted one unit right, onto the base square's right
        ' edge.
        Assert.Equal(2.0F, X(10))
    End Sub

    <Fact>
    Sub JoinAtTwoPointsInLineKeepsCoordinates()
        Dim square = Data.Copy("square.dat")
        Dim added = Path.Combine(Path.GetDirectoryName(square), "short.dat")
        ' Nodes 5, 6 and 7 of the added copy move from y = 1 to y = 0.999, so its top edge no
        ' longer matches the base square's.
        File.WriteAllText(added, File.ReadAllText(square).Replace(" 5, 1, 1", " 5, 1, 0.999") _
            .Replace(" 6, 0.5, 1", " 6, 0.5, 0.999").Replace(" 7, 0, 1", " 7, 0, 0.999"))
        ' With two pairs, 3 to 1 and 5 to 7, the count stays 13 and Y(12) keeps 0.999 instead of
        ' being snapped to 1.
        Join(square, added, "3", "1", "5", "7")
        Assert.Equal(13, Npoint)
        Assert.Equal(2.0F, X(10), 4)
        Assert.Equal(0.999F, Y(12), 4)
    End Sub

    ''' <summary>Joins the added file to the base one in 構造の合成 at one or two pairs of nodes
    ''' (base node, added node) and answers No to saving the result.</summary>
    Private Sub Join(base As String, added As String, ParamArray nodes() As String)
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuFile7.PerformClick()
        Dim join = Application.OpenForms.OfType(Of Th2DDat9)().Single()
        join.TextBox1.Text = base
        join.TextBox2.Text = added
        ' Two strings mean one node pair (RadioButton2); any other count selects two pairs
        ' (RadioButton3).
        If nodes.Length = 2 Then join.RadioButton2.PerformClick() Else join.RadioButton3.PerformClick()
        join.TextBox3.Text = nodes(0) : join.TextBox4.Text = nodes(1)
        ' In a single-line If both statements after Then are conditional, so TextBox5 and TextBox6
        ' are filled only when four nodes are given.
        If nodes.Length = 4 Then join.TextBox5.Text = nodes(2) : join.TextBox6.Text = nodes(3)
        Ui.Expect(Press("No"))
        join.Button1.PerformClick()
    End Sub

    <Fact>
    Sub MaterialTempSetsOnlyItsNodes()
        Open("twomat.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        ' The replies are used in order: the first input box gets the material number 2, the
        ' second the temperature 20.
        Ui.Expect(Type("2"), Type("20"))
        menu.MenuMatTemp.PerformClick()
        Assert.Contains("設定完了: 指定材料の初期温度を一括設定しました！", Ui.Seen)
        Assert.Equal(1, InitData)
        ' Nodes 3 and 10 belong to material 2 and get 20; nodes 1 and 6 keep 0, showing that other
        ' materials' nodes are left alone.
        Assert.Equal({0.0F, 20.0F, 20.0F, 0.0F}, {TempInit(1), TempInit(3), TempInit(10), TempInit(6)})
    End Sub

    <Fact>
    Sub DataCheckReportsNodesAtSamePlace()
        Open("square.dat")
        ' Setting X(2) to 0 gives nodes 1 and 2 the same coordinates, as the expected message
        ' shows.
        X(2) = 0
        Dim menu As New Th2DMenu
        menu.Show()
        ' No replies are queued, so the report box is closed with its first button, and Seen is
        ' cleared to hold just this report.
        Ui.Expect()
        menu.MenuFile8.PerformClick()
        Assert.Equal({"データエラー: Error1  節点番号 1、 2が 同じ座標位置になっています！" & vbCrLf}, Ui.Seen)
    End Sub

    <Fact>
    Sub Fem2dFileIsConverted()
        Dim fem = Data.Copy("fem2d.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(fem))
        menu.MenuFile9.PerformClick()
        Assert.Equal({2, 8, 1, 1}, {Ntype, Npoint, Nelem, Nmat})
        Assert.Equal(0.5F, X(2))
        ' The converted model is named after the FEM2D file with T added, e.g. /x/fem2d.dat
        ' becomes /x/fem2dT.dat, and is flagged unsaved.
        Assert.Equal(Path.ChangeExtension(fem, Nothing) & "T.dat", Fm)
        Assert.Equal(1, KdataChange)
        Assert.Equal({"ファイル変換終了: FEM2DファイルをTherm2Dファイルに変換しました。" & vbCrLf & "保存が必要です!"}, Ui.Seen)
    End Sub

    <Fact>
    Sub Fem2dFileWithoutMaterialHeadingIsRefused()
        Dim fem = Data.Copy("fem2d.dat")
        ' Appending a value to the material heading line means the reader no longer finds the
        ' plain heading and must refuse the file.
        File.WriteAllText(fem, File.ReadAllText(fem).Replace("材料データの成分数", "材料データの成分数, 3"))
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(fem))
        menu.MenuFile9.PerformClick()
        Assert.Equal({"ファイルエラー: 入力データファイルを読み込めません！"}, Ui.Seen)
    End Sub

    <Fact>
    Sub Fem2dImportDropsRadiationGroupsOfModelBefore()
        ' group.dat has radiation groups, and the import must clear them rather than carry them
        ' into the converted model.
        Open("group.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(Data.Copy("fem2d.dat")))
        menu.MenuFile9.PerformClick()
        Assert.Equal(0, NradG)
        Ui.Expect()
        ' The data check is run again to confirm that no radiation-group report survives the
        ' import.
        menu.MenuFile8.PerformClick()
        Assert.DoesNotContain("熱放射グループ", Ui.Seen.Single())
    End Sub

    <Fact>
    Sub VolumeWritesReport()
        Fm = Data.Copy("twomat.dat")
        ' The report name is the model path without its extension plus -Vol.rep.
        Dim report = Path.ChangeExtension(Fm, Nothing) & "-Vol.rep"
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuVolume.PerformClick()
        Dim vol = Application.OpenForms.OfType(Of Th2DVol)().Single()
        Ui.Expect()
        vol.Button1.PerformClick()
        Assert.StartsWith("計算確認: 計算が終了しました。", Ui.Seen.Single())
        Dim lines = File.ReadAllLines(report)
        ' After five heading lines come one row per material and a total row.
        Assert.Equal({" 1,   1,   1", " 2,   1,   2", "合計,   2,   3"}, lines.Skip(5).Take(3))
        Dim centre = lines(9).Split(","c).Select(Function(v) Val(v)).ToArray()
        ' Val reads each comma-separated field of the tenth line as a number; the x of the centre
        ' is 3.5 / 3, about 1.16667.
        Assert.Equal(3.5 / 3, centre(0), 5)
        Assert.Equal(0.5, centre(1), 5)
    End Sub

    <Fact>
    Sub VolumeRefusesEmptyReportName()
        Fm = Data.Copy("twomat.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuVolume.PerformClick()
        Dim vol = Application.OpenForms.OfType(Of Th2DVol)().Single()
        ' With an empty report name the open fails, and the form must stay open so the name can be
        ' corrected.
        vol.TextBox2.Text = ""
        Ui.Expect()
        vol.Button1.PerformClick()
        Assert.Equal({"オープンエラー: 計算結果ファイルが開けません！"}, Ui.Seen)
        Assert.False(vol.IsDisposed)
    End Sub

    <Fact>
    Sub EndWarnsAboutUnsavedData()
        Dim menu As New Th2DMenu
        menu.Show()
        ' Fm is only a name here, never read; pressing No to the warning must keep the menu open.
        Fm = "/data/a.dat"
        KdataChange = 1
        Ui.Expect(Press("No"))
        menu.MenuEnd.PerformClick()
        Assert.Equal({"データ変更の警告: /data/a.datファイルが変更されていますが、保存なしでよいですか？"}, Ui.Seen)
        Assert.False(menu.IsDisposed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
