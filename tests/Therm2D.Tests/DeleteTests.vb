''' <summary>
''' 要素の削除 (Th2DDel1).
''' </summary>
Public Class DeleteTests
    Implements IDisposable

    ''' <summary>
    ''' The model is read before the menu opens, so Th2DDel1 starts from two.dat's counts.
    ''' </summary>
    Private Function OpenDel1(fm As String) As Th2DDel1
        DfileInputU(fm)
        Dim menu As New Th2DMenu
        menu.Show()
        menu.MenuFile11.PerformClick()
        Return Application.OpenForms.OfType(Of Th2DDel1)().Single()
    End Function

    <Fact>
    Sub DeletingElementRenumbersTheRest()
        Dim fm = Data.Copy("two.dat")
        Dim del1 = OpenDel1(fm)
        del1.TextBox1.Text = "1"
        Ui.Expect(Press("Yes"))
        ' Nbound dropping to 0 means fixed nodes 1, 8 and 7 went with element 1, and Kpamb 10, 11,
        ' 12 becoming 5, 6, 7 shows the kept nodes renumbered in ascending order.
        del1.Button1.PerformClick()
        ' Writing and reading back checks that the packed arrays and counts survive the file.
        DfileOutU(fm)
        DfileInputU(fm)
        Assert.Equal({1, 8, 0, 1}, {Nelem, Npoint, Nbound, Namb})
        Assert.Equal({1, 4, 5, 6, 7, 8, 3, 2}, Enumerable.Range(1, 8).Select(Function(j) NNelem(1, j)))
        Assert.Equal({5, 6, 7}, {Kpamb(1, 1), Kpamb(1, 2), Kpamb(1, 3)})
        Dim num As Integer
        DataCheck(0, num)
        Assert.Equal(0, num)
    End Sub

    <Fact>
    Sub NoElementOrEveryElementIsRefused()
        ' An empty TextBox1 splits into one blank entry, which Val turns into 0 and which is
        ' skipped, so Ndel is 0.
        Dim del1 = OpenDel1(Data.Copy("two.dat"))
        Ui.Expect()
        del1.Button1.PerformClick()
        ' Naming both elements gives Ndel = Nelem, which is refused before any confirmation, so
        ' Nelem stays 2.
        del1.TextBox1.Text = "2,1"
        del1.Button1.PerformClick()
        Assert.Equal({"データエラー: 削除する要素が指定されていません！", "データエラー: 全ての要素を削除することはできません！"}, Ui.Seen)
        Assert.Equal(2, Nelem)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
