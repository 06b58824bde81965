''' <summary>
''' Editing data on the drawing: 構造の作画 (Th2DDraw) with データ設定モード → Th2DDraw1 → Th2DDraw2.
''' </summary>
Public Class DrawEditTests
    Implements IDisposable

    <Fact>
    Sub RightClickAddsHeatFluxSide()
        Dim draw = OpenDrawing()
        KDrawDatMod = 1 ' as an earlier rectangle leaves it
        Click(draw, MouseButtons.Right, 0.5, 0.5)
        Dim grid = Choose("熱流束境界")
        Fill(grid, {"", "1", "2", "3", "10"})
        Ui.Expect(Press("OK"))
        grid.Button1.PerformClick()
        Assert.Equal(1, Nflux)
        Assert.Equal({1, 2, 3}, {Kpflux(1, 1), Kpflux(1, 2), Kpflux(1, 3)})
    End Sub

    <Fact>
    Sub CtrlDragFixesEveryNodeInRectangle()
        Dim draw = OpenDrawing()
        Raise(draw, "KeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        Click(draw, MouseButtons.Left, -0.05, 1.05)
        Click(draw, MouseButtons.Left, 0.1, -0.05, "MouseMove", "MouseUp")
        Dim grid = Choose("温度固定境界")
        Fill(grid, {"50"})
        Ui.Expect(Press("OK"))
        grid.Button1.PerformClick()
        Assert.Equal(3, Nbound)
        For k = 1 To Nbound
            Assert.Equal(0.0F, X(Nrest(k)))
            Assert.Equal(50.0F, TempFix(k, 1))
        Next
    End Sub

    <Fact>
    Sub DragUpLeftOverTwoMovesEnlargesItsRectangle()
        ' From below right of element 2 to above left of it; element 1 is not wholly inside.
        Dim draw = OpenDrawing()
        Click(draw, MouseButtons.Left, 2.05, -0.05)
        Click(draw, MouseButtons.Left, 1.5, 0.5, "MouseMove")
        Ui.Expect(Press("Yes"))
        Click(draw, MouseButtons.Left, 0.95, 1.05, "MouseMove", "MouseUp")
        Assert.Equal({0, 1}, {KdrawElem(1), KdrawElem(2)})
    End Sub

    <Fact>
    Sub ClickAfterDragEnlargesNothing()
        ' A drag leaves its corners in model units; in millimetres, read as pixels, they fall
        ' inside the picture. This drag's lower right corner reads as the pixel of (1500, -50),
        ' so a rectangle from the click to that stale corner would hold element 1.
        Dim draw = OpenDrawing("two-mm.dat")
        Dim x As Single = 1500, y As Single = -50
        XYCalc2(Kaxis, x, y)
        Click(draw, MouseButtons.Left, -50, 1050)
        Ui.Expect(Press("No"))
        Click(draw, MouseButtons.Left, x, y, "MouseMove", "MouseUp")
        Ui.Expect(Press("Yes"))
        Click(draw, MouseButtons.Left, -50, 1050, "MouseDown", "MouseUp")
        Assert.Equal({1, 1}, {KdrawElem(1), KdrawElem(2)})
    End Sub

    <Fact>
    Sub MiddleClickAfterPanKeepsThePan()
        ' A middle drag pans by 0.2 to the right and a middle click keeps that pan, so a
        ' right-click where x = 1.1 was before the pan finds element 1.
        Dim draw = OpenDrawing()
        draw.CheckBox6.Checked = False
        Click(draw, MouseButtons.Middle, 0.5, 0.5)
        Click(draw, MouseButtons.Middle, 0.7, 0.5, "MouseMove", "MouseUp")
        Click(draw, MouseButtons.Middle, 1.5, 0.5, "MouseDown", "MouseUp")
        Click(draw, MouseButtons.Right, 1.1, 0.5)
        Assert.Equal(1, KmouseElem)
    End Sub

    <Fact>
    Sub RightClickAddsSecondRadiationGroup()
        Dim draw = OpenDrawing()
        For g = 1 To 2
            Click(draw, MouseButtons.Right, 0.5, 0.5)
            Dim grid = Choose("熱放射グループ")
            Fill(grid, {g.ToString(), "1", "1", "2", "3", "0.8"})
            Ui.Expect(Press("OK"))
            grid.Button1.PerformClick()
        Next
        Assert.Equal(2, NradG)
        Assert.Equal(2, MemRad(2, 1, 2))
    End Sub

    <Fact>
    Sub CtrlDragAddsSidesToFirstOfTwoGroups()
        ' group.dat has group 1 with one side; a right-click adds group 2.
        Dim draw = OpenDrawing("group.dat")
        Click(draw, MouseButtons.Right, 0.5, 0.5)
        Dim grid = Choose("熱放射グループ")
        Fill(grid, {"2", "1", "1", "2", "3", "0.8"})
        Ui.Expect(Press("OK"))
        grid.Button1.PerformClick()
        Raise(draw, "KeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        Click(draw, MouseButtons.Left, -0.05, 1.05)
        Click(draw, MouseButtons.Left, 2.05, -0.05, "MouseMove", "MouseUp")
        grid = Choose("熱放射グループ")
        Fill(grid, {"1", "0.5"})
        Ui.Expect(Press("OK"))
        grid.Button1.PerformClick()
        Assert.Equal(2, NradG)
        Assert.Equal({6, 2}, {NumRad(1), NumRad(2)})
    End Sub

    ''' <summary>Reads the model (two.dat unless named) and opens 構造の作画 with データ設定モード
    ''' ticked.</summary>
    Private Function OpenDrawing(Optional name As String = "two.dat") As Th2DDraw
        Dim menu As New Th2DMenu
        menu.Show()
        Ui.Expect(PickFile(Data.Copy(name)))
        menu.MenuFile0.PerformClick()
        menu.MenuFile5.PerformClick()
        Dim draw = Application.OpenForms.OfType(Of Th2DDraw)().Single()
        draw.CheckBox6.Checked = True
        Return draw
    End Function

    ''' <summary>Raises the picture's mouse events at model point (x, y).</summary>
    Private Sub Click(draw As Th2DDraw, button As MouseButtons, x As Single, y As Single,
                      ParamArray events() As String)
        XYCalc2(Kaxis, x, y)
        If events.Length = 0 Then events = {"MouseDown"}
        For Each name In events
            Raise(draw.PictureBox1, name, New MouseEventArgs(button, 1, CInt(x), CInt(y), 0))
        Next
    End Sub

    Private Sub Raise(c As Control, name As String, e As EventArgs)
        c.GetType().GetMethod("On" & name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>Presses the kind's button on Th2DDraw1 and returns the Th2DDraw2 it opens.</summary>
    Private Function Choose(kind As String) As Th2DDraw2
        Dim pick = Application.OpenForms.OfType(Of Th2DDraw1)().Single()
        pick.Controls.OfType(Of Button)().First(Function(b) b.Text = kind).PerformClick()
        Return Application.OpenForms.OfType(Of Th2DDraw2)().Single()
    End Function

    ''' <summary>Types values into the grid's last row, the one for adding (the only one in
    ''' rectangle mode); "" leaves a cell as it is.</summary>
    Private Sub Fill(grid As Th2DDraw2, values() As String)
        Dim rows = CType(grid.DataGrid1.DataSource, DataTable).Rows
        For k = 0 To values.Length - 1
            If values(k) <> "" Then rows(rows.Count - 1)(k) = values(k)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
