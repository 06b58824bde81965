''' <summary>
''' コピー印刷 in 構造の作画 (Th2DDraw), the contour plot (Th2DPos2) and the slide show (Th2DPos3).
''' The printer is the CUPS-PDF queue of stubs/pdf-printer, so each page lands as a PDF in ~/PDF.
''' </summary>
Public Class PrintTests
    Implements IDisposable
    Private ReadOnly Menu As New Th2DMenu

    Sub New()
        Menu.Show()
        Ui.Expect(PickFile(Data.Copy("square.dat")))
        Menu.MenuFile0.PerformClick()
    End Sub

    <Fact>
    Sub DrawingPrintsAPage()
        Menu.MenuFile5.PerformClick()
        AssertPrints(Opened(Of Th2DDraw)().Button1)
    End Sub

    <Fact>
    Sub ContourPrintsAPage()
        AssertPrints(Post(Of Th2DPos2)(Menu.MenuContour).Button1)
    End Sub

    <Fact>
    Sub SlideShowPrintsAPage()
        AssertPrints(Post(Of Th2DPos3)(Menu.MenuContourS).Button1)
    End Sub

    ''' <summary>Opens the result window of data/square-t.rep (transient) through the menu item
    ''' and the two 設定 buttons.</summary>
    Private Function Post(Of T As Form)(item As MenuItem) As T
        item.PerformClick()
        Dim setup = Opened(Of Th2DPost)()
        setup.TextBox2.Text = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "square-t.rep")
        setup.Button1.PerformClick()
        Opened(Of Th2DPos1)().Button1.PerformClick()
        Return Opened(Of T)()
    End Function

    ''' <summary>Presses the print button and waits for cups-pdf to write a new PDF.</summary>
    Private Sub AssertPrints(button As Button)
        Dim dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(dir)
        Dim before = Directory.GetFiles(dir).Length
        button.PerformClick()
        Assert.True(PumpUntil(Function() Directory.GetFiles(dir).Length > before))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
