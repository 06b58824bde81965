''' <summary>
''' Edits the thermal properties of each material in turn: a density in TextBox1 and, for each
''' division of the material, specific heat, thermal conductivity and upper-limit temperature in a
''' grid bound to a DataTable built from the shared arrays. Loading shows material 1. Button1 writes
''' the grid and density back to the arrays with MDatStore and moves to the next material, or opens
''' Th2DDat1 after material Nmat. Pasting puts tab- or comma-separated clipboard text into the grid
''' from the current cell. Before it does, it saves the arrays and copies the grid into DataBuf,
''' which Button5 restores for the same material.
''' </summary>
Public Class Th2DDat4

    ''' <summary>
    ''' Grid columns 1 to 3 as they were just before the last paste, indexed (column, row); column
    ''' index 0 stays empty.
    ''' </summary>
    Dim DataBuf(,) As String
    '
    Dim Inum As Integer
    ''' <summary>
    ''' Inum and Jnum hold the row and column of the current cell when a paste began; they reselect
    ''' that cell after paste or cancel and set the scroll position in MDatDisp.
    ''' </summary>
    Dim Jnum As Integer
    Dim Kchange As Integer
    ''' <summary>
    ''' KSmat is the 1-based number of the material shown; KSmatP records it at the last paste so a
    ''' cancel cannot restore another material's values.
    ''' </summary>
    Dim KSmat As Integer
    Dim KSmatP As Integer
    '
    Dim Dtx As New DataTable
    '
    Private Sub CancelTreat() '2005/06/05
        Dim Na, Nb, Na1, Na2 As Integer
        ' KSmatP starts at 0 and KSmat at 1, so a cancel before any paste also stops here.
        If KSmat <> KSmatP Then
            MsgBox("貼り付けた材料番号が異なります！", MsgBoxStyle.OkOnly, "操作エラー")
            Exit Sub
        End If
        '
        Na1 = NMdiv(KSmat) - 1
        Na2 = 3
        For Na = 0 To Na1 'データセット本体
            For Nb = 1 To Na2
                DataGrid1.Item(Nb, Na).Value = DataBuf(Nb, Na)
            Next Nb
        Next Na
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub
    Private Sub MDatDisp(ByVal k As Integer)
        Dim i As Integer
        Dim T1 As New DataTable
        '
        Label2.Text = "材料番号" & Str(k)
        TextBox1.Text = Rou(k)
        T1.MinimumCapacity = NMdiv(k)
        T1.Columns.Add("区分番号", GetType(String))
        T1.Columns.Add("比熱", GetType(String))
        T1.Columns.Add("熱伝導率", GetType(String))
        T1.Columns.Add("上限温度", GetType(String))

        '
        For i = 1 To NMdiv(k)
            Dim Dr As DataRow = T1.NewRow()
            ' Str puts a leading space before non-negative numbers; Val in MDatStore skips it when
            ' reading back.
            Dr(0) = Str(i)
            Dr(1) = Str(Cspec(k, i))
            Dr(2) = Str(Rlamda(k, i))
            Dr(3) = Str(TempMat(k, i))
            T1.Rows.Add(Dr)
        Next
        ' Grid edits go to the bound rows of Dtx, which is where MDatStore reads them back from.
        Dtx = T1
        DataGrid1.DataSource = Dtx
        '
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    Private Sub MDatStore(ByVal k As Integer)
        Dim i, k1 As Integer
        Dim rou1 As Single
        rou1 = Rou(k)
        ' Val reads an empty box or text that is not a number as 0, as for the grid cells below;
        ' データチェック then reports the density.
        Rou(k) = Val(TextBox1.Text)
        If rou1 <> Rou(k) Then
            KdataChange = 1
        End If
        For i = 1 To NMdiv(k)
            ' Grid row i-1 holds division i, because the arrays are 1-based per division.
            k1 = i - 1
            Cspec(k, i) = Val(Dtx.Rows(k1).Item(1))
            Rlamda(k, i) = Val(Dtx.Rows(k1).Item(2))
            TempMat(k, i) = Val(Dtx.Rows(k1).Item(3))
        Next i
    End Sub
    Private Sub PasteTreat() '2005/06/04
        'クリップボードの内容のデータグリッドへの貼付
        Dim MyCbString As System.String 'クリップボードの内容
        Dim IpbNum1 As Integer
        Dim MyCbLine() As String
        Dim MyCbNum1() As String
        Dim Na, Nb, Nc, Nd As Integer
        Dim Na1, Na2, Jnum2, Inum2 As Integer
        '
        Dim sp As Char() = New [Char]() {ControlChars.Cr}
        Dim Delim As Char() = New [Char]() {ControlChars.Tab, ","c}
        '
        '
        If System.Windows.Forms.Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) = False Then
            MsgBox("クリップボードのデータ形式が違います！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        MyCbString = Clipboard.GetText()
        '
        MyCbLine = MyCbString.Replace(ControlChars.Lf, "").Split(sp) ' 1つの大きい配列に
        '
        IpbNum1 = MyCbLine.Length '行数
        If MyCbLine(IpbNum1 - 1) = "" Then IpbNum1 = IpbNum1 - 1
        Jnum2 = DataGrid1.CurrentCell.ColumnIndex
        Inum2 = DataGrid1.CurrentCell.RowIndex
        Inum = Inum2
        Jnum = Jnum2
        KSmatP = KSmat
        ' Committing the grid first leaves the arrays with the values from before the paste while
        ' the cells below are overwritten.
        MDatStore(KSmat)

        Na1 = NMdiv(KSmat) - 1
        Na2 = 3
        ReDim DataBuf(Na2, Na1)
        For Na = 0 To Na1 'データセット本体
            For Nb = 1 To Na2
                DataBuf(Nb, Na) = DataGrid1.Item(Nb, Na).Value
            Next Nb
        Next Na
        '
        For Na = 0 To IpbNum1 - 1  'クリップボ－ド 上の行
            Nd = Inum2 + Na
            ' Lines past the last division are dropped; the grid never gains rows.
            If Nd > Na1 Then Exit For
            MyCbNum1 = MyCbLine(Na).Split(Delim)
            For Nb = 0 To MyCbNum1.Length - 1
                Nc = Nb + Jnum2
                ' Column 0 is the division number and is never pasted into, and fields past column
                ' 3 are dropped. Example: with current column 2, the line "5\t6\t7" puts 5 in
                ' column 2 and 6 in column 3, and 7 is dropped.
                If Nc <= Na2 And Nc > 0 Then
                    DataGrid1.Item(Nc, Nd).Value = MyCbNum1(Nb)
                End If
            Next Nb
        Next Na
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        MDatStore(KSmat)
        ' After the last material the form hands back to Th2DDat1 instead of advancing.
        If KSmat = Nmat Then
            Dim FormDat1 As New Th2DDat1
            FormDat1.Show()
            Close()
            Exit Sub
        End If
        KSmat = KSmat + 1
        ' The next material opens scrolled to its top-left cell.
        Inum = 0 : Jnum = 0 : Kchange = 0
        MDatDisp(KSmat)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim FormDat1 As New Th2DDat1
        FormDat1.Show()
        Close()
    End Sub

    Private Sub Th2DDat4_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        KSmat = 1
        MDatDisp(1)
    End Sub

    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If (e.Modifiers And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.V Then
            PasteTreat()
        End If
        ' Every key press in the grid, not only edits, marks the data as changed.
        KdataChange = 1 : Kchange = 1
    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1 : Kchange = 1
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Copies the selected grid cells so they can be pasted elsewhere.
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        PasteTreat()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        CancelTreat()
    End Sub

    Private Sub DataGrid1_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles DataGrid1.DataBindingComplete
        ' Columns are fitted after each bind; AllCells in the designer throws under Mono.
        DataGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
