''' <summary>
''' データ入力・修正: Th2DDat1 → Th2DDat2 → (Th2DDat3) → Th2DDat4 → Th2DDat1.
''' </summary>
Public Class EntryTests
    Implements IDisposable

    <Fact>
    Sub FreshModelEnteredThroughLoopSavesAndChecks()
        ' With counts 0 and arrays Nothing, Th2DDat1 shows 0 and ArrayResize2 starts from empty
        ' arrays.
        Fresh()
        ' The name sits beside a fresh copy, so no file of that name exists yet.
        Dim fm = Path.Combine(Path.GetDirectoryName(Data.Copy("two.dat")), "new.dat")
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuFile1.PerformClick()
        Dim d1 = Opened(Of Th2DDat1)()
        Assert.Equal("0", d1.TextBox3.Text)
        ' Type 2 with 13 nodes, 2 elements, 3 fixed nodes, 1 material, 1 step and 1 ambient side;
        ' the other counts stay 0.
        d1.TextBox1.Text = "２要素" : d1.TextBox2.Text = "2" : d1.TextBox3.Text = "13" : d1.TextBox4.Text = "2"
        d1.TextBox5.Text = "3" : d1.TextBox6.Text = "1" : d1.TextBox7.Text = "1" : d1.TextBox9.Text = "1"
        d1.Button1.PerformClick()
        Dim d2 = Opened(Of Th2DDat2)()
        Dim g = d2.DataGrid1
        ' Each element's eight node numbers start at column 2.
        Enter(g, 0, 2, "1", "2", "3", "4", "5", "6", "7", "8")
        Enter(g, 1, 2, "3", "9", "10", "11", "12", "13", "5", "4")
        d2.Button1.PerformClick()
        ' Each pair is the x and y of one node, in node order.
        Dim xy = {"0", "0", ".5", "0", "1", "0", "1", ".5", "1", "1", ".5", "1", "0", "1", "0", ".5",
                  "1.5", "0", "2", "0", "2", ".5", "2", "1", "1.5", "1"}
        For i = 0 To 12
            Enter(g, i, 1, xy(2 * i), xy(2 * i + 1))
        Next
        d2.Button1.PerformClick()
        ' This page is passed as shown.
        d2.Button1.PerformClick()
        ' The fixed nodes are 1, 8 and 7, the same ones two.dat holds.
        Enter(g, 0, 1, "1") : Enter(g, 1, 1, "8") : Enter(g, 2, 1, "7")
        d2.Button1.PerformClick()
        Enter(g, 0, 1, "10", "11", "12", "10", "100")
        d2.Button1.PerformClick()
        ' The last 設定 in Th2DDat2 opens Th2DDat4, and its 設定 returns to Th2DDat1.
        Dim d4 = Opened(Of Th2DDat4)()
        d4.TextBox1.Text = "1"
        Enter(d4.DataGrid1, 0, 1, "1", "1", "1000")
        d4.Button1.PerformClick()
        Opened(Of Th2DDat1)()
        File.WriteAllLines(Path.Combine(Application.StartupPath, "Therm2D.tmp"), {fm, ""})
        Ui.Expect(PickSave(fm), Press("OK"))
        menu.MenuFile3.PerformClick()
        Assert.True(File.Exists(fm))
        Ui.Expect()
        ' Only the OK message may appear, so the entered model passes the data check.
        menu.MenuFile8.PerformClick()
        Assert.Equal({"データＯＫ: データのエラーチェックが終了しました！"}, Ui.Seen)
    End Sub

    <Fact>
    Sub RaisedCountKeepsEntriesAndAddsRow()
        ' two.dat has 3 fixed nodes, which are raised here to 4.
        Dim menu = OpenTwo()
        menu.MenuFile1.PerformClick()
        Dim d1 = Opened(Of Th2DDat1)()
        Assert.Equal("3", d1.TextBox5.Text)
        d1.TextBox5.Text = "4"
        d1.Button1.PerformClick()
        Dim d2 = Opened(Of Th2DDat2)()
        ' Three presses reach the fixed-temperature page.
        For i = 1 To 3
            d2.Button1.PerformClick()
        Next
        Assert.Equal("温度固定境界の入力", d2.Label1.Text)
        Dim t = CType(d2.DataGrid1.DataSource, DataTable)
        ' ReDim Preserve and ArrayResize2 keep nodes 1, 8 and 7, and the added row shows node 0.
        Assert.Equal({" 1", " 8", " 7", " 0"}, t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(1))))
        ' Th2DDat1 copies the old count into Nboundb before it stores the new one.
        Assert.Equal(3, Nboundb)
        ' Tables whose counts did not change keep their entries.
        Assert.Equal({10, 11, 12}, {Kpamb(1, 1), Kpamb(1, 2), Kpamb(1, 3)})
    End Sub

    <Fact>
    Sub GroupSidesAndGroupsGrowThroughTh2DDat3()
        Dim d3 = GroupOfThree()
        Assert.Equal(3, CType(d3.DataGrid1.DataSource, DataTable).Rows.Count)
        Ui.Expect(Type("0.8"))
        ' Button3 takes the typed 0.8 for the third side.
        d3.Button3.PerformClick()
        Assert.Equal(0.8F, EpsRad(1, 3))
        d3.Button1.PerformClick()
        Opened(Of Th2DDat4)().Button1.PerformClick()
        Dim d1 = Opened(Of Th2DDat1)()
        ' With groups raised from 1 to 2, RGdatAddG gets i = 1, so group 1 keeps its 3 sides and
        ' new group 2 has 0 sides, since a group was kept.
        d1.TextBox12.Text = "2"
        d1.Button1.PerformClick()
        Assert.Equal({3, 0}, {NumRad(1), NumRad(2)})
        Assert.Equal(0.8F, EpsRad(1, 3))
    End Sub

    <Fact>
    Sub CountsOutsideDataCheckLimitsAreRefused()
        Fresh()
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuFile1.PerformClick()
        Dim d1 = Opened(Of Th2DDat1)()
        ' Type 2 and counts of 1 pass, but 7 nodes is below 8 and flux count −1 is negative.
        d1.TextBox2.Text = "2" : d1.TextBox3.Text = "7" : d1.TextBox4.Text = "1" : d1.TextBox6.Text = "1"
        d1.TextBox7.Text = "1" : d1.TextBox8.Text = "-1"
        Ui.Expect(Press("OK"))
        d1.Button1.PerformClick()
        ' The messages are joined line by line and shown once.
        Assert.Equal({"データエラー: 節点数が不足です！" & vbCrLf & "境界条件のデータ数が負になっています！" & vbCrLf}, Ui.Seen)
        Assert.Empty(Application.OpenForms.OfType(Of Th2DDat2)())
        ' Th2DDat1 exits before storing any count, so Npoint stays 0.
        Assert.Equal(0, Npoint)
    End Sub

    <Fact>
    Sub BulkMultiplyScalesEditedCoordinate()
        ' One press reaches the coordinate page.
        Dim d2 = Entry("0", 1)
        ' Row 2 holds node 3, so X(3) becomes 7 and the multiply by 2 gives 14, while Y(3) stays
        ' 0.
        Enter(d2.DataGrid1, 2, 1, "7")
        Ui.Expect(Type("2"))
        d2.Button3.PerformClick()
        Assert.Equal({14.0F, 0.0F}, {X(3), Y(3)})
        Assert.Equal(" 14", CType(d2.DataGrid1.DataSource, DataTable).Rows(2)(1))
    End Sub

    <Fact>
    Sub PasteBelowDeletedRowLandsOnChosenRowAndUndoes()
        ' Three presses reach the fixed-temperature page with nodes 1, 8 and 7.
        Dim d2 = Entry("0", 3)
        Dim g = d2.DataGrid1
        ' Node −1 deletes the first row, so node 7 moves up to entry 2.
        Enter(g, 0, 1, "-1")
        ' Column 2 of the row holding node 7 is its temperature.
        g.CurrentCell = g(2, 2)
        Clipboard.SetText("55")
        d2.Button6.PerformClick()
        Assert.Equal({2, 8, 7}, {Nbound, Nrest(1), Nrest(2)})
        Assert.Equal({0.0F, 55.0F}, {TempFix(1, 1), TempFix(2, 1)})
        ' Undo takes back only the paste, and the deleted row stays deleted.
        d2.Button7.PerformClick()
        Assert.Equal({2, 8, 7}, {Nbound, Nrest(1), Nrest(2)})
        Assert.Equal({0.0F, 0.0F}, {TempFix(1, 1), TempFix(2, 1)})
    End Sub

    <Fact>
    Sub BulkCopyCancelledAfterDeletingRowKeepsOtherRows()
        Dim d2 = Entry("0", 3)
        ' Row 1 holds node 8, which this deletes.
        Enter(d2.DataGrid1, 1, 1, "-1")
        Ui.Expect(Press("Cancel"))
        d2.Button3.PerformClick()
        ' Cancelling the bulk copy keeps the deletion, so 設定 stores nodes 1 and 7.
        d2.Button1.PerformClick()
        Assert.Equal(2, Nbound)
        Assert.Equal({1, 7}, {Nrest(1), Nrest(2)})
    End Sub

    <Fact>
    Sub GroupPasteBelowDeletedRowsLandsOnChosenRowAndUndoes()
        Dim d3 = GroupOfThree()
        Dim g = d3.DataGrid1
        ' The first two sides are deleted and the third becomes nodes 10, 11, 12, so it ends as
        ' the group's only side.
        Enter(g, 0, 1, "-1") : Enter(g, 1, 1, "-1") : Enter(g, 2, 1, "10", "11", "12")
        ' Column 4 of row 2 is the emissivity of that side.
        g.CurrentCell = g(4, 2)
        Clipboard.SetText("0.5")
        d3.Button6.PerformClick()
        Assert.Equal({1, 10, 12}, {NumRad(1), MemRad(1, 1, 1), MemRad(1, 1, 3)})
        Assert.Equal(0.5F, EpsRad(1, 1))
        d3.Button7.PerformClick()
        Assert.Equal({1, 10, 12}, {NumRad(1), MemRad(1, 1, 1), MemRad(1, 1, 3)})
        Assert.Equal(0.0F, EpsRad(1, 1))
    End Sub

    ''' <summary>
    ''' With no radiation groups, five presses lead straight to Th2DDat4.
    ''' </summary>
    <Fact>
    Sub EmptyDensityIsStoredAsZeroWithGrid()
        Entry("0", 5)
        Dim d4 = Opened(Of Th2DDat4)()
        Enter(d4.DataGrid1, 0, 2, "5")
        ' An empty TextBox1 is stored as Rou 0, while the grid's 5 still reaches Rlamda(1, 1).
        d4.TextBox1.Text = ""
        d4.Button1.PerformClick()
        Assert.Equal({0.0F, 5.0F}, {Rou(1), Rlamda(1, 1)})
        Opened(Of Th2DDat1)()
    End Sub

    ''' <summary>Shows the menu and reads two.dat through データファイル読み込み.</summary>
    Private Function OpenTwo() As Th2DMenu
        Dim menu As New Th2DMenu
        menu.Show()
        ' PickFile answers the open dialog with the copied path.
        Ui.Expect(PickFile(Data.Copy("two.dat")))
        menu.MenuFile0.PerformClick()
        Return menu
    End Function

    ''' <summary>Reads two.dat, opens データ入力・修正 with this count of radiation groups and
    ''' presses 設定 in Th2DDat2 this many times.</summary>
    Private Function Entry(groups As String, presses As Integer) As Th2DDat2
        OpenTwo().MenuFile1.PerformClick()
        Dim d1 = Opened(Of Th2DDat1)()
        d1.TextBox12.Text = groups
        d1.Button1.PerformClick()
        Dim d2 = Opened(Of Th2DDat2)()
        For i = 1 To presses
            d2.Button1.PerformClick()
        Next
        Return d2
    End Function

    ''' <summary>Gives two.dat one radiation group of three sides and opens it in Th2DDat3.</summary>
    Private Function GroupOfThree() As Th2DDat3
        ' With one group, five presses reach the page where 3 sets the sides of group 1, and the
        ' next 設定 opens Th2DDat3.
        Dim d2 = Entry("1", 5)
        Enter(d2.DataGrid1, 0, 1, "3")
        d2.Button1.PerformClick()
        Return Opened(Of Th2DDat3)()
    End Function

    ''' <summary>Types values into the cells from (col, row) rightwards and lifts the mouse, as a
    ''' user does; the mouse marks the grid changed.</summary>
    Private Sub Enter(g As DataGridView, row As Integer, col As Integer, ParamArray values() As String)
        For Each v In values
            g.CurrentCell = g(col, row)
            g.BeginEdit(True)
            g.EditingControl.Text = v
            g.EndEdit()
            col += 1
        Next
        ' OnMouseUp is protected, so it is invoked through reflection.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
    End Sub

    ''' <summary>The shared model of a program just started: counts 0, arrays Nothing.</summary>
    Private Sub Fresh()
        Title = Nothing : Ntype = 0 : Npoint = 0 : Nelem = 0 : Nbound = 0 : Nmat = 0 : Nstep = 0 : Nflux = 0
        Namb = 0 : Nrad = 0 : Nqint = 0 : NradG = 0 : InitData = 0 : Ngaus = 0 : NMdivMax = 0 : NumRmax = 0
        ' A Nothing NumRad makes Th2DDat1 pass 0 to RGdatAddG.
        X = Nothing : Y = Nothing : TempInit = Nothing : NumMat = Nothing : NNelem = Nothing : Nrest = Nothing
        TempFix = Nothing : TimeStep = Nothing : NMdiv = Nothing : Rou = Nothing : Cspec = Nothing
        Rlamda = Nothing : TempMat = Nothing : Kpflux = Nothing : Pnorm = Nothing : Kpamb = Nothing
        Alpha = Nothing : TempAmb = Nothing : Kprad = Nothing : RadRate = Nothing : TempRad = Nothing
        Kelemq = Nothing : Qint = Nothing : NumRad = Nothing : MemRad = Nothing : EpsRad = Nothing
    End Sub

    ''' <summary>
    ''' CloseAll runs after every test, so each test opens its own windows.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
