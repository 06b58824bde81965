' A form for editing thermal radiation groups one at a time. Each edge has three node numbers in
' MemRad and an emissivity in EpsRad, indexed by group KStage, with the edge count in NumRad.
' RadGDisp builds a string table from these arrays and binds it to the grid. RadGStore reads the
' table back and removes edges whose first node is negative. PasteTreat stores the grid, snapshots
' it into DataBuf and writes clipboard text into the arrays; CancelTreat puts that snapshot back,
' but only for the group it came from. Inum and Jnum carry the cursor across each rebind.
Option Explicit On 

Public Class Th2DDat3
    ''' <summary>
    ''' Snapshot indexed (column 1 to 4, zero-based row) taken before a paste; column 0 is never
    ''' filled, because the edge-number column is not saved.
    ''' </summary>
    Dim DataBuf(,) As String
    ''' <summary>
    ''' Row and column of the grid cursor, restored after each rebind.
    ''' </summary>
    Dim Inum As Integer
    Dim Jnum As Integer
    ''' <summary>
    ''' Set by any key or mouse-up on the grid; Button1 stores the grid before advancing only when
    ''' this is set.
    ''' </summary>
    Dim Kchange As Integer
    ''' <summary>
    ''' Group of the last paste plus one, so the default 0 matches no group and Cancel is refused
    ''' until a paste happens.
    ''' </summary>
    Dim KStageP As Integer
    Dim Dtx As New DataTable

    ''' <summary>
    ''' With kind 0 all buttons are hidden, with 1 copy, paste and cancel are shown, and with 2 or
    ''' more Button3 is shown as well; RadGDisp always passes 2.
    ''' </summary>
    Private Sub ButtonDisp(ByVal kind As Integer)
        If kind >= 2 Then
            Button3.Visible = True
            Button3.Enabled = True
        Else
            Button3.Visible = False
            Button3.Enabled = False
        End If

        If kind = 0 Then
            Button5.Visible = False
            Button5.Enabled = False
            Button6.Visible = False
            Button6.Enabled = False
            Button7.Visible = False
            Button7.Enabled = False
        Else
            Button5.Visible = True
            Button5.Enabled = True
            Button6.Visible = True
            Button6.Enabled = True
            Button7.Visible = True
            Button7.Enabled = True
        End If
    End Sub

    Private Sub CancelTreat()
        Dim ir, ir2, ic As Integer

        ' For example, a paste in group 2 sets KStageP to 3, so Cancel works only while group 2 is
        ' on screen.
        If KStage <> KStageP - 1 Then
            MsgBox("貼り付けたデータ種類が異なります！", , "操作エラー")
            Exit Sub
        End If
        ' DataBuf rows are zero-based while the arrays are one-based, hence the offset by one.
        For ir = 1 To NumRad(KStage)
            ir2 = ir - 1
            For ic = 1 To 3
                MemRad(KStage, ir, ic) = Val(DataBuf(ic, ir2))
            Next ic
            EpsRad(KStage, ir) = Val(DataBuf(4, ir2))
        Next ir
        Call RadGDisp(KStage)
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)
    End Sub

    Private Sub RadGDisp(ByVal kb As Integer)
        Dim xx As String
        Dim dt1 As New DataTable
        Dim ir, ic As Integer

        Label1.Text = "熱放射グループ" & Str(kb) & " の入力"
        Label2.Text = "［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺節点1に-1を入力すると、その行を削除・前詰めします。"
        Call ButtonDisp(2)

        ' Column 0 is the one-based edge number and is only for display, columns 1 to 3 are the
        ' nodes and column 4 is the emissivity; Str gives a leading space to non-negative numbers.
        dt1.MinimumCapacity = NumRad(kb)
        dt1.Columns.Add("辺No.", GetType(String))
        dt1.Columns.Add("辺節点1", GetType(String))
        dt1.Columns.Add("辺節点2", GetType(String))
        dt1.Columns.Add("辺節点3", GetType(String))
        dt1.Columns.Add("放射率", GetType(String))
        For ir = 1 To NumRad(kb)
            Dim r1 As DataRow = dt1.NewRow()
            For ic = 0 To 3
                If ic = 0 Then
                    xx = Str(ir)
                Else
                    xx = Str(MemRad(kb, ir, ic))
                End If
                r1(ic) = xx
            Next ic
            r1(4) = Str(EpsRad(kb, ir))
            dt1.Rows.Add(r1)
        Next ir

        ' Each call replaces Dtx with a new table, so anything typed into the grid must be stored
        ' before the next display.
        Dtx.Columns.Clear()
        Dtx = dt1
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    Private Sub RadGStore(ByVal kb As Integer)
        Dim ir, ir2, ic, jr As Integer

        ' The first pass saves every row and counts those kept; the second pass runs only when
        ' some first node is negative. For example, with 4 rows and row 2 set to -1, jr is 3, rows
        ' 3 and 4 move to 2 and 3, and NumRad becomes 3.
        jr = 0
        For ir = 1 To NumRad(kb)
            ir2 = ir - 1
            For ic = 1 To 3
                ' Val reads the leading number of the cell text, so a blank cell gives 0.
                MemRad(kb, ir, ic) = Val(Dtx.Rows(ir2).Item(ic))
            Next ic
            If MemRad(kb, ir, 1) >= 0 Then
                jr = jr + 1
            End If
            EpsRad(kb, ir) = Val(Dtx.Rows(ir2).Item(4))
        Next ir
        If jr < NumRad(kb) Then
            jr = 0
            For ir = 1 To NumRad(kb)
                If MemRad(kb, ir, 1) >= 0 Then
                    jr = jr + 1
                    For ic = 1 To 3
                        MemRad(kb, jr, ic) = MemRad(kb, ir, ic)
                    Next ic
                    EpsRad(kb, jr) = EpsRad(kb, ir)
                End If
            Next ir
            NumRad(kb) = jr
        End If
    End Sub

    Private Sub PasteTreat()
        Dim StrArray As Char() = {vbCr}
        Dim StrRows() As String
        Dim StrColumns() As String
        Dim StrDt As Char() = {Chr(Keys.Tab), ","}
        Dim str1 As String
        Dim Rowmax As Integer
        Dim RowLast As Integer
        Dim il, ic As Integer
        Dim RowStart, ColStart As Integer
        Dim jc, ColLast, Iedge, Col As Integer

        If Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) = False Then
            MsgBox("クリップボードのデータ形式が違います！", , "データエラー")
            Exit Sub
        End If
        str1 = Clipboard.GetText
        ' Line feeds are removed and the text is split on carriage returns. A trailing newline
        ' leaves an empty last entry, which is dropped, so empty clipboard text gives Rowmax 0 and
        ' pastes nothing.
        str1 = str1.Replace(vbLf, "")
        StrRows = str1.Split(StrArray)
        Rowmax = StrRows.Length
        If StrRows(Rowmax - 1) = "" Then
            Rowmax = Rowmax - 1
        End If

        ColStart = DataGrid1.CurrentCell.ColumnIndex
        RowStart = DataGrid1.CurrentCell.RowIndex
        ' RadGStore below drops the rows whose first node is negative, so each such row above the
        ' current one moves the paste start up by one row.
        For ic = 0 To DataGrid1.CurrentCell.RowIndex - 1
            If CInt(Val(DataGrid1.Item(1, ic).Value)) < 0 Then RowStart = RowStart - 1
        Next ic
        Inum = RowStart
        Jnum = ColStart
        KStageP = KStage + 1

        ' Grid edits are stored first, so the snapshot and the pasted values start from the
        ' current data. The grid is shown again, as the store may have dropped rows, and the
        ' snapshot is read from its new table.
        Call RadGStore(KStage)
        Call RadGDisp(KStage)
        ' The count is read after the store, so any dropped rows are already excluded.
        RowLast = NumRad(KStage) - 1
        ColLast = 4
        ReDim DataBuf(ColLast, RowLast)
        For ic = 0 To RowLast
            For jc = 1 To ColLast
                ' Cells are read from the freshly bound table, so the snapshot holds their display
                ' strings.
                DataBuf(jc, ic) = Dtx.Rows(ic).Item(jc)
            Next jc
        Next ic


        For il = 0 To Rowmax - 1
            ic = RowStart + il
            ' A paste never adds edges; pasted rows past the last edge are ignored.
            If ic > RowLast Then
                Exit For
            End If
            Iedge = ic + 1

            ' Cells are split on tab or comma, and cells that land outside columns 1 to 4 are
            ' skipped. For example, "5,6,0.8" pasted at column 3 sets node 3 to 5 and the
            ' emissivity to 6, and drops 0.8.
            StrColumns = StrRows(il).Split(StrDt)
            For jc = 0 To StrColumns.Length - 1
                Col = ColStart + jc
                If Col > 4 Or Col <= 0 Then
                    Continue For
                End If
                If Col <= 3 Then
                    MemRad(KStage, Iedge, Col) = Val(StrColumns(jc))
                Else
                    EpsRad(KStage, Iedge) = Val(StrColumns(jc))
                End If
            Next jc
        Next il
        ' The paste wrote to the arrays directly, so the grid is rebuilt from them.
        Call RadGDisp(KStage)
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Kchange > 0 Then
            Call RadGStore(KStage)
        End If
        KStage = KStage + 1
        ' The cursor is reset for the next group too, which may have fewer edges than the row of
        ' the last paste. After the last group, the change flag is reset and the next screen opens.
        Inum = 0
        Jnum = 0
        If KStage > NradG Then
            Kchange = 0
            Dim Form2 As New Th2DDat4
            Form2.Show()
            Me.Close()
        Else
            Call RadGDisp(KStage)
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The grid is not stored before going back, so unsaved edits in the current group are not
        ' written to the arrays.
        Dim Form1 As New Th2DDat1
        Form1.Show()
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim EpsG As Single
        Dim Reply As String
        Dim prompt As String
        Dim title As String
        Dim ir As Integer

        prompt = "一括設定の放射率を入力してください。"
        title = "放射率の入力"
        Try
            Reply = InputBox(prompt, title)
            ' An empty reply or a value of zero leaves the data untouched; non-numeric text reads
            ' as 0 through Val, so it is ignored too.
            If Reply = "" Then
                Exit Sub
            End If
            EpsG = Val(Reply)
        Catch
            Exit Sub
        End Try
        If EpsG = 0 Then
            Exit Sub
        End If
        ' Grid edits are stored first, so that they are kept. The store may drop rows, so the
        ' grid is shown again from the top.
        Call RadGStore(KStage)
        Inum = 0
        For ir = 1 To NumRad(KStage)
            EpsRad(KStage, ir) = EpsG
        Next ir
        Call RadGDisp(KStage)
    End Sub

    Private Sub Th2DDat3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Editing starts at group 1, with the cursor at its default top-left position.
        KStage = 1
        Call RadGDisp(KStage)
    End Sub

    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        ' Ctrl+V is routed to the custom paste. Every key press, navigation included, marks the
        ' data as changed.
        If (e.Modifiers And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.V Then
            Call PasteTreat()
        End If
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' The selected cells go out as the grid's clipboard content, whose text form PasteTreat
        ' reads back because it splits on tabs.
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent)
    End Sub

    Private Sub Button6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button6.Click
        PasteTreat()
    End Sub

    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Click
        CancelTreat()
    End Sub

    Private Sub DataGrid1_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles DataGrid1.DataBindingComplete
        ' Columns are fitted after each bind; AllCells in the designer throws under Mono.
        DataGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
