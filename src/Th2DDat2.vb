' Runs a step-by-step data entry form for a two-dimensional heat model, where KStage selects which
' global arrays are shown, from elements (0) through initial temperatures (10). Each stage has a
' Disp routine and a Store routine. The Disp routine builds a fresh string DataTable from the
' arrays and binds it to DataGrid1. The Store routine parses that table back with Val. The next
' button stores the current stage, skips stages with no data and shows the next one, then opens
' another form after stage 10. Paste, paste undo, bulk copy, scaling and loading from a result
' file edit the arrays directly and then redraw through the stage's Disp routine, which scrolls to
' Inum and Jnum.
Option Strict Off
Option Explicit On

Imports System.IO
Public Class Th2DDat2
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Snapshot that PasteTreat takes just before it writes a paste, indexed (column, row) with the
    ''' same column numbers as the stage's table. CancelTreat writes it back into the arrays; column
    ''' 0 stays empty.
    ''' </summary>
    Dim DataBuf(,) As String
    ''' <summary>
    ''' Inum and Jnum are the first row and column each Disp routine scrolls to. Kchange is set by
    ''' any key or mouse-up in the grid and by bulk edits, and Button1 stores the grid only when it
    ''' is nonzero. KStageP holds KStage + 1 of the last paste, so while it is still 0 no stage
    ''' matches it in CancelTreat.
    ''' </summary>
    Dim Inum, Jnum, Kchange, KStageP As Integer
    ''' <summary>
    ''' Table currently bound to the grid. Every Store routine reads it by row i - 1 for array index
    ''' i, so its row order must match the arrays.
    ''' </summary>
    Dim Dtx As New DataTable
    ''' <summary>
    ''' Builds the heat-transfer boundary table. Column 0 is the 1-based row number, columns 1–3 are
    ''' the edge nodes, and each step then gets two columns. With Nstep = 2, step 1 uses columns 4
    ''' and 5 and step 2 uses 6 and 7. The last index, 2·Nstep+3, is the jmax that PasteTreat uses.
    ''' </summary>
    Private Sub ADatDisp()
        Dim title, bx As String
        Dim i, j, jx As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "熱伝達境界の入力"
        Label2.Text = "［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺節点1 に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        ' Kind 2 shows the bulk button and the copy, paste and undo buttons, and hides the
        ' file-load button that only stage 10 uses.
        Call ButtonDisp(2)

        Dt9.MinimumCapacity = Namb
        Dt9.Columns.Add("番号", GetType(String))
        Dt9.Columns.Add("辺節点1", GetType(String))
        Dt9.Columns.Add("辺節点2", GetType(String))
        Dt9.Columns.Add("辺節点3", GetType(String))

        For j = 1 To Nstep
            ' LTrim removes the leading space that Str puts before a non-negative number, so
            ' headers read like "伝達係数1".
            bx = LTrim(Str(j))
            title = "伝達係数" & bx
            Dt9.Columns.Add(title, GetType(String))
            title = "外部温度" & bx
            Dt9.Columns.Add(title, GetType(String))
        Next

        For i = 1 To Namb
            Dim dr As DataRow = Dt9.NewRow
            For j = 0 To 3
                If j = 0 Then
                    ' Str keeps its leading space in the cell text; Val ignores that space when
                    ' the Store routine reads it back.
                    bx = Str(i)
                Else
                    bx = Str(Kpamb(i, j))
                End If
                dr(j) = bx
            Next
            For j = 1 To Nstep
                ' jx = 2j + 2 places each step's coefficient and temperature pair after the four
                ' fixed columns. ADatStore, PasteTreat and CancelTreat rely on the same layout.
                jx = 2 * j + 2
                dr(jx) = Str(Alpha(i, j))
                dr(jx + 1) = Str(TempAmb(i, j))
            Next
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        ' Restores the scroll position saved in Inum and Jnum, so a redraw after a paste or bulk
        ' edit keeps the user's place. Both must be valid indexes in the new table; Button1 resets
        ' them to 0 for each new stage.
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the grid back into Kpamb, Alpha and TempAmb, then removes every row whose first edge
    ''' node is negative and closes the gap. Text that Val cannot read becomes 0, and a 0 counts as
    ''' a kept row.
    ''' </summary>
    Private Sub ADatStore()
        Dim i, j, jk, jx As Integer
        Dim number As Integer = 0

        For i = 1 To Namb
            jk = i - 1
            For j = 1 To 3
                Kpamb(i, j) = CInt(Val(Dtx.Rows(jk).Item(j)))
            Next
            ' Only column 1 decides deletion; a negative value in node 2 or node 3 keeps the row.
            If Kpamb(i, 1) >= 0 Then number = number + 1
            For j = 1 To Nstep
                jx = 2 * j + 2
                Alpha(i, j) = Val(Dtx.Rows(jk).Item(jx))
                TempAmb(i, j) = Val(Dtx.Rows(jk).Item(jx + 1))
            Next
        Next
        ' Example: Namb = 5 with -1 in row 2 gives number = 4, and rows 1, 3, 4 and 5 become rows
        ' 1–4 in the same order. ReDim without Preserve clears the arrays, which is why all rows
        ' are first copied into kp2, alp2 and temp2.
        If number < Namb Then
            Dim kp2(Namb, 3) As Integer
            Dim alp2(Namb, Nstep) As Single
            Dim temp2(Namb, Nstep) As Single
            For i = 1 To Namb
                For j = 1 To 3
                    kp2(i, j) = Kpamb(i, j)
                Next
                For j = 1 To Nstep
                    alp2(i, j) = Alpha(i, j)
                    temp2(i, j) = TempAmb(i, j)
                Next
            Next
            ' The new upper bound equals the kept count. If every row is deleted it is 0, Namb
            ' becomes 0, and the skip loop in Button1 then passes over this stage.
            ReDim Kpamb(number, 3)
            ReDim Alpha(number, Nstep)
            ReDim TempAmb(number, Nstep)
            number = 0
            For i = 1 To Namb
                If kp2(i, 1) >= 0 Then
                    number = number + 1
                    For j = 1 To 3
                        Kpamb(number, j) = kp2(i, j)
                    Next
                    For j = 1 To Nstep
                        Alpha(number, j) = alp2(i, j)
                        TempAmb(number, j) = temp2(i, j)
                    Next
                End If
            Next
            Nambb = number
            Namb = number
        End If
    End Sub
    ''' <summary>
    ''' Builds the fixed-temperature table: column 0 is the row number, column 1 the node number,
    ''' and column j+1 the temperature of step j, so PasteTreat uses jmax = Nstep + 1.
    ''' </summary>
    Private Sub BDatDisp()
        Dim title, bx As String
        Dim i, j As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "温度固定境界の入力"
        Label2.Text = "温度を-999以下にするとオフ（断熱境界）になります。"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)
        Dt9.MinimumCapacity = Nbound

        Dt9.Columns.Add("固定番号", GetType(String))
        Dt9.Columns.Add("節点番号", GetType(String))
        For j = 1 To Nstep
            title = "温度" & LTrim(Str(j))
            Dt9.Columns.Add(title, GetType(String))
        Next

        For i = 1 To Nbound
            Dim dr As DataRow = Dt9.NewRow
            dr(0) = Str(i)
            dr(1) = Str(Nrest(i))
            For j = 1 To Nstep
                dr(j + 1) = Str(TempFix(i, j))
            Next
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Uses the same read-and-compact scheme as ADatStore, keyed on the node number in column 1. A
    ''' negative node drops its row, later rows move up, and Nbound and Nboundb take the kept count.
    ''' </summary>
    Private Sub BDatStore()
        Dim i, j, jk As Integer
        Dim number As Integer = 0

        For i = 1 To Nbound
            jk = i - 1
            Nrest(i) = CInt(Val(Dtx.Rows(jk).Item(1)))
            If Nrest(i) >= 0 Then number = number + 1
            For j = 1 To Nstep
                TempFix(i, j) = Val(Dtx.Rows(jk).Item(j + 1))
            Next
        Next
        ' Example: Nbound = 3 with nodes 7, -1 and 9 leaves Nrest = 7, 9 and Nbound = 2, and each
        ' kept node keeps its own step temperatures.
        If number < Nbound Then
            Dim nrse2(Nbound) As Integer
            Dim tempf2(Nbound, Nstep) As Single
            For i = 1 To Nbound
                nrse2(i) = Nrest(i)
                For j = 1 To Nstep
                    tempf2(i, j) = TempFix(i, j)
                Next
            Next
            ' ReDim clears both arrays, so the kept rows are rebuilt from nrse2 and tempf2.
            ReDim Nrest(number)
            ReDim TempFix(number, Nstep)
            number = 0
            For i = 1 To Nbound
                If nrse2(i) >= 0 Then
                    number = number + 1
                    Nrest(number) = nrse2(i)
                    For j = 1 To Nstep
                        TempFix(number, j) = tempf2(i, j)
                    Next
                End If
            Next
            Nbound = number
            Nboundb = number
        End If
    End Sub
    ''' <summary>
    ''' Button3 (bulk action) appears for kind 2 or 3, Button4 (file load) only for kind 3, and
    ''' Buttons 5–7 (copy, paste, undo paste) for every kind except 0. From the Disp calls: kind 0
    ''' covers stages 2 and 9, kind 1 stages 0 and 3, kind 2 stages 1 and 4–8, and kind 3 stage 10.
    ''' </summary>
    Private Sub ButtonDisp(ByVal kind As Integer)
        If kind < 2 Then
            Button3.Visible = False
            Button3.Enabled() = False
            Button4.Visible = False
            Button4.Enabled() = False
        Else
            Button3.Visible = True
            Button3.Enabled() = True
            If kind = 3 Then
                Button4.Visible = True
                Button4.Enabled() = True
            Else
                Button4.Visible = False
                Button4.Enabled() = False
            End If
        End If

        If kind = 0 Then
            Button5.Visible = False
            Button5.Enabled() = False
            Button6.Visible = False
            Button6.Enabled() = False
            Button7.Visible = False
            Button7.Enabled() = False
        Else
            Button5.Visible = True
            Button5.Enabled() = True
            Button6.Visible = True
            Button6.Enabled() = True
            Button7.Visible = True
            Button7.Enabled() = True
        End If
    End Sub

    ''' <summary>
    ''' Undoes the last paste by writing DataBuf back into the current stage's arrays and redrawing.
    ''' The snapshot must come from a paste made in this same stage. Before any paste KStageP is 0,
    ''' so the check fails and only the message is shown.
    ''' </summary>
    Private Sub CancelTreat()
        If KStage <> KStageP - 1 Then
            MsgBox("貼り付けたデータ種類が異なります！", 0 + 0, "操作エラー")
            Exit Sub
        End If

        Dim i, j, jk, jj As Integer
        ' Each case reads DataBuf with the column numbers the stage's table uses; for example,
        ' stage 6 takes step j from columns 2j+2 and 2j+3. Stages 2 and 9 have no case, so nothing
        ' is restored there. For stages 4–8 the snapshot holds the rows as they stood after the
        ' compaction that PasteTreat ran.
        Select Case KStage
            Case 0
                For i = 1 To Nelem
                    jk = i - 1
                    ' For elements, column 1 holds the material and columns 2–9 hold the eight
                    ' node numbers.
                    NumMat(i) = CInt(Val(DataBuf(1, jk)))
                    For j = 1 To 8
                        NNelem(i, j) = CInt(Val(DataBuf(j + 1, jk)))
                    Next
                Next
                Call EDatDisp()
            Case 1
                For i = 1 To Npoint
                    jk = i - 1
                    X(i) = Val(DataBuf(1, jk))
                    Y(i) = Val(DataBuf(2, jk))
                Next
                Call PDatDisp()
            Case 3
                For i = 1 To Nstep
                    jk = i - 1
                    TimeStep(i) = Val(DataBuf(1, jk))
                Next
                Call TDatDisp()
            Case 4
                For i = 1 To Nbound
                    jk = i - 1
                    Nrest(i) = CInt(Val(DataBuf(1, jk)))
                    For j = 1 To Nstep
                        TempFix(i, j) = Val(DataBuf(j + 1, jk))
                    Next
                Next
                Call BDatDisp()
            Case 5
                For i = 1 To Nflux
                    jk = i - 1
                    For j = 1 To 3
                        ' Edge nodes come from columns 1–3 and flux values from column j+3.
                        Kpflux(i, j) = CInt(Val(DataBuf(j, jk)))
                    Next
                    For j = 1 To Nstep
                        Pnorm(i, j) = Val(DataBuf(j + 3, jk))
                    Next
                Next
                Call HDatDisp()
            Case 6
                For i = 1 To Namb
                    jk = i - 1
                    For j = 1 To 3
                        Kpamb(i, j) = CInt(Val(DataBuf(j, jk)))
                    Next
                    For j = 1 To Nstep
                        jj = 2 * j + 2
                        Alpha(i, j) = Val(DataBuf(jj, jk))
                        TempAmb(i, j) = Val(DataBuf(jj + 1, jk))
                    Next
                Next
                Call ADatDisp()
            Case 7
                For i = 1 To Nrad
                    jk = i - 1
                    For j = 1 To 3
                        Kprad(i, j) = CInt(Val(DataBuf(j, jk)))
                    Next
                    For j = 1 To Nstep
                        jj = 2 * j + 2
                        RadRate(i, j) = Val(DataBuf(jj, jk))
                        TempRad(i, j) = Val(DataBuf(jj + 1, jk))
                    Next
                Next
                Call RDatDisp()
            Case 8
                For i = 1 To Nqint
                    jk = i - 1
                    Kelemq(i) = CInt(Val(DataBuf(1, jk)))
                    For j = 1 To Nstep
                        Qint(i, j) = Val(DataBuf(j + 1, jk))
                    Next
                Next
                Call QDatDisp()
            Case 10
                ' InitDisp, called next, again overwrites fixed nodes with their fixed
                ' temperature.
                For i = 1 To Npoint
                    TempInit(i) = Val(DataBuf(1, i - 1))
                Next
                Call InitDisp()
        End Select
        ' Puts the cursor back on the paste start saved in Inum and Jnum; Item takes the column
        ' first and then the row.
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub
    ''' <summary>
    ''' Builds the element table: column 0 is the element number, column 1 the material, and columns
    ''' 2–9 the eight node numbers NNelem(i, 1..8). Unlike the other Disp routines, it assigns the
    ''' new table without clearing the old table's columns first.
    ''' </summary>
    Private Sub EDatDisp()
        Dim title, bx As String
        Dim i, j, number As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable

        Label1.Text = "要素データの入力"
        Label3.Text = ""
        Call ButtonDisp(1)

        Dt9.MinimumCapacity = Nelem
        Dt9.Columns.Add("要素番号", GetType(String))
        Dt9.Columns.Add("材料番号", GetType(String))
        Label2.Text = "［要素の節点順］頂点節点が最初で、要素を左側に見る順序"
        For j = 1 To 8
            title = "節点順" & Str(j)
            Dt9.Columns.Add(title, GetType(String))
        Next

        For i = 1 To Nelem
            Dim dr As DataRow = Dt9.NewRow
            For j = 0 To 9
                Select Case j
                    Case 0
                        bx = Str(i)
                    Case 1
                        number = NumMat(i)
                        ' A material of 0 is shown as 1. The array keeps 0 until EDatStore reads
                        ' the shown value back, and from then on it holds 1.
                        If number = 0 Then number = 1
                        bx = Str(number)
                    Case Else
                        ' Column j holds node j - 1, so column 2 is node 1 and column 9 is node 8.
                        bx = Str(NNelem(i, j - 1))
                End Select
                dr(j) = bx
            Next
            Dt9.Rows.Add(dr)
        Next

        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Copies the element table back. Element rows are never deleted here, so Nelem does not change
    ''' and a negative value is kept as entered.
    ''' </summary>
    Private Sub EDatStore()
        Dim i, j, jk As Integer

        For i = 1 To Nelem
            jk = i - 1
            NumMat(i) = CInt(Val(Dtx.Rows(jk).Item(1)))
            For j = 1 To 8
                NNelem(i, j) = CInt(Val(Dtx.Rows(jk).Item(j + 1)))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds the heat-flux table: column 0 is the row number, columns 1–3 the edge nodes, and
    ''' column j+3 the flux of step j, so PasteTreat uses jmax = Nstep + 3.
    ''' </summary>
    Private Sub HDatDisp()
        Dim title, bx As String
        Dim i, j As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "熱流束境界の入力"
        title = "［熱流束］単位面積当たり垂直方向熱量（流出が正）"
        Label2.Text = title & "　　  ［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺節点1 に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)
        Dt9.MinimumCapacity = Nflux

        Dt9.Columns.Add("番号", GetType(String))
        Dt9.Columns.Add("辺節点1", GetType(String))
        Dt9.Columns.Add("辺節点2", GetType(String))
        Dt9.Columns.Add("辺節点3", GetType(String))

        For j = 1 To Nstep
            title = "熱流束" & LTrim(Str(j))
            Dt9.Columns.Add(title, GetType(String))
        Next

        For i = 1 To Nflux
            Dim dr As DataRow = Dt9.NewRow
            For j = 0 To 3
                If j = 0 Then
                    bx = Str(i)
                Else
                    bx = Str(Kpflux(i, j))
                End If
                dr(j) = bx
            Next
            For j = 1 To Nstep
                dr(j + 3) = Str(Pnorm(i, j))
            Next
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Uses the same read-and-compact scheme as ADatStore for Kpflux and Pnorm, keyed on edge node
    ''' 1; Nflux and Nfluxb take the kept count.
    ''' </summary>
    Private Sub HDatStore()
        Dim i, j, jk As Integer
        Dim number As Integer = 0

        For i = 1 To Nflux
            jk = i - 1
            For j = 1 To 3
                Kpflux(i, j) = CInt(Val(Dtx.Rows(jk).Item(j)))
            Next
            If Kpflux(i, 1) >= 0 Then number = number + 1
            For j = 1 To Nstep
                Pnorm(i, j) = Val(Dtx.Rows(jk).Item(j + 3))
            Next
        Next

        If number < Nflux Then
            Dim kp9(Nflux, 3) As Integer
            Dim pn9(Nflux, Nstep) As Single
            For i = 1 To Nflux
                For j = 1 To 3
                    kp9(i, j) = Kpflux(i, j)
                Next
                For j = 1 To Nstep
                    pn9(i, j) = Pnorm(i, j)
                Next
            Next
            ReDim Kpflux(number, 3)
            ReDim Pnorm(number, Nstep)
            number = 0
            For i = 1 To Nflux
                If kp9(i, 1) >= 0 Then
                    number = number + 1
                    For j = 1 To 3
                        Kpflux(number, j) = kp9(i, j)
                    Next
                    For j = 1 To Nstep
                        Pnorm(number, j) = pn9(i, j)
                    Next
                End If
            Next
            Nfluxb = number
            Nflux = number
        End If
    End Sub
    ''' <summary>
    ''' Shows one initial temperature per node. Fixed-temperature nodes are first overwritten with
    ''' their step-1 fixed temperature, so those rows always show the boundary value. Any other
    ''' value entered for them is replaced on each redraw.
    ''' </summary>
    Private Sub InitDisp()
        Dim i, j As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable

        Label1.Text = "初期値データの入力"
        Label2.Text = "温度固定の節点は固定温度を示します。"
        Label3.Text = ""
        Button3.Text = "一括設定"
        Call ButtonDisp(3)
        Dt9.MinimumCapacity = Npoint

        Dt9.Columns.Add("節点番号", GetType(String))
        Dt9.Columns.Add("初期温度", GetType(String))

        If Nbound > 0 Then
            For i = 1 To Nbound
                ' Nrest(i) is used directly as an index into TempInit, so every fixed node number
                ' must lie within TempInit's bounds here.
                j = Nrest(i)
                TempInit(j) = TempFix(i, 1)
            Next
        End If

        For i = 1 To Npoint
            Dim dr As DataRow = Dt9.NewRow
            dr(0) = Str(i)
            dr(1) = Str(TempInit(i))
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads column 1 back into TempInit for every node; the node count does not change.
    ''' </summary>
    Private Sub InitStore()
        Dim i As Integer

        For i = 1 To Npoint
            TempInit(i) = Val(Dtx.Rows(i - 1).Item(1))
        Next
    End Sub
    ''' <summary>
    ''' Shows one row per material with its number of property divisions, NMdiv. Kind 0 hides every
    ''' tool button here, and a Ctrl+V in this stage matches no case in PasteTreat, so it writes
    ''' nothing.
    ''' </summary>
    Private Sub MdivDisp()
        Dim i As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable

        Label1.Text = "材料の物性区分数の入力"
        Label2.Text = "定常解析では物性区分数は必ず1にしてください。"
        Label3.Text = ""
        Call ButtonDisp(0)
        Dt9.MinimumCapacity = Nmat
        Dt9.Columns.Add("材料番号", GetType(String))
        Dt9.Columns.Add("物性区分数", GetType(String))

        For i = 1 To Nmat
            Dim dr As DataRow = Dt9.NewRow
            dr(0) = Str(i)
            dr(1) = Str(NMdiv(i))
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the division counts into nmdiv2 and tracks their maximum in number. When the maximum
    ''' exceeds NMdivMax, Cspec, Rlamda and TempMat are widened to that many divisions and the
    ''' existing entries are copied back; the new slots are 0.
    ''' </summary>
    Private Sub MdivStore()
        Dim i, j, number As Integer
        Dim nmdiv2(Nmat) As Integer
        Dim store As Single
        number = 0
        For i = 1 To Nmat
            nmdiv2(i) = CInt(Val(Dtx.Rows(i - 1).Item(1)))
            If nmdiv2(i) > number Then number = nmdiv2(i)
        Next

        ' Example: NMdivMax = 2 and the grid holds 3 and 1, so number = 3. The three arrays become
        ' (Nmat, 3), and each material's first NMdiv(i) entries are kept. A maximum that does not
        ' grow leaves the arrays as they are.
        If number > NMdivMax Then
            Dim cs2(Nmat, NMdivMax) As Single
            Dim rl2(Nmat, NMdivMax) As Single
            Dim tm2(Nmat, NMdivMax) As Single
            For i = 1 To Nmat
                ' These copy loops use the old NMdiv(i), which is why NMdiv is updated only after
                ' this block.
                For j = 1 To NMdiv(i)
                    cs2(i, j) = Cspec(i, j)
                    rl2(i, j) = Rlamda(i, j)
                    tm2(i, j) = TempMat(i, j)
                Next
            Next
            ReDim Cspec(Nmat, number)
            ReDim Rlamda(Nmat, number)
            ReDim TempMat(Nmat, number)
            For i = 1 To Nmat
                For j = 1 To NMdiv(i)
                    Cspec(i, j) = cs2(i, j)
                    Rlamda(i, j) = rl2(i, j)
                    TempMat(i, j) = tm2(i, j)
                Next
            Next
        End If

        For i = 1 To Nmat
            NMdiv(i) = nmdiv2(i)
        Next

        ' NMdivMax follows the entered maximum even when it got smaller, so it can end up below
        ' the arrays' second bound.
        NMdivMax = number
    End Sub
    ''' <summary>
    ''' Pastes clipboard text into the current stage's arrays, starting at the grid's current cell.
    ''' Line feeds are removed, lines are split on carriage returns, and cells are split on tabs or
    ''' commas. Cell j of clipboard line i goes to table row (current + i) and column (current + j).
    ''' Cells on column 0 or past the last column are ignored, and lines past the last row end the
    ''' paste, so a paste never adds rows.
    ''' </summary>
    Private Sub PasteTreat()
        Dim i, j, jx, jk, jmove, jdmax, jdstart, jdend, kstart, kend, jmax, jpos As Integer
        Dim clcz(0) As Char
        Dim dltz(1) As Char
        Dim dlta(), clda() As String
        Dim pasteData As String
        clcz(0) = vbCr
        dltz(0) = vbTab 'タブ区切りの場合（Excelでコピペの場合）。
        dltz(1) = "," 'カンマ区切りの場合
        ' Anything but text ends with a message before any array is stored or snapshotted.
        If Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) = False Then
            MsgBox("クリップボードのデータ形式が違います！", 0 + 0, "データエラー")
            Exit Sub
        End If
        ' Text ending in a line break yields a final empty entry, which the next line drops. Empty
        ' text leaves jx = 0, so no line is written, although the stage is still stored and
        ' redrawn.
        dlta = (Clipboard.GetText.Replace(vbLf, "").Split(clcz))
        jx = dlta.Length
        If dlta(jx - 1) = "" Then jx = jx - 1
        jk = DataGrid1.CurrentCell.ColumnIndex
        jmove = DataGrid1.CurrentCell.RowIndex
        ' The Store routines of stages 4–8 drop the rows whose first number is negative, so each
        ' such row above the current one moves the paste start up by one row.
        If KStage >= 4 And KStage <= 8 Then
            For i = 0 To DataGrid1.CurrentCell.RowIndex - 1
                If CInt(Val(DataGrid1(1, i).Value)) < 0 Then jmove = jmove - 1
            Next
        End If
        ' The adjusted start is saved as the scroll position, so the redrawn grid and the final
        ' CurrentCell both land on the first pasted row.
        Inum = jmove : Jnum = jk
        ' Records which stage this paste and its snapshot belong to, so that CancelTreat can check
        ' it.
        KStageP = KStage + 1
        ' Stages 2 and 9 match no case here or below. jdmax and jmax stay 0, so the snapshot
        ' copies nothing and the paste writes nothing.
        Select Case KStage
            Case 0
                ' Storing first keeps grid edits that are not yet in the arrays, and the pasted
                ' cells then overwrite them. The Store routines for stages 4–8 may also drop
                ' negative rows, which changes the count used for jdmax, so those stages show the
                ' grid again before the snapshot below reads it.
                Call EDatStore()
                ' jdmax is the last 0-based row and jmax the last data column of the stage's
                ' table. For elements jmax is 9: the material plus eight nodes.
                jdmax = Nelem - 1
                jmax = 9
            Case 1
                Call PDatStore()
                jdmax = Npoint - 1
                ' For nodes, columns 1 and 2 hold the two coordinates.
                jmax = 2
            Case 3
                Call TDatStore()
                jdmax = Nstep - 1
                jmax = 1
            Case 4
                Call BDatStore()
                Call BDatDisp()
                jdmax = Nbound - 1
                ' One node number plus one temperature per step.
                jmax = Nstep + 1
            Case 5
                Call HDatStore()
                Call HDatDisp()
                jdmax = Nflux - 1
                jmax = Nstep + 3
            Case 6
                Call ADatStore()
                Call ADatDisp()
                jdmax = Namb - 1
                ' Three edge nodes, then two columns per step; with Nstep = 2 the last column is
                ' 2·2+3 = 7.
                jmax = 2 * Nstep + 3
            Case 7
                Call RDatStore()
                Call RDatDisp()
                jdmax = Nrad - 1
                jmax = 2 * Nstep + 3
            Case 8
                Call QDatStore()
                Call QDatDisp()
                jdmax = Nqint - 1
                jmax = Nstep + 1
            Case 10
                Call InitStore()
                jdmax = Npoint - 1
                jmax = 1
        End Select
        ' This snapshots the table cells (columns 1..jmax, rows 0..jdmax) after the Store call and
        ' before the pasted values are written. Column 0 holds only the row number and is not
        ' kept. CancelTreat reads the snapshot back using the same column indices. The table is
        ' read rather than the grid, whose rows Mono may not have rebuilt yet after a new table.
        ReDim DataBuf(jmax, jdmax)
        For i = 0 To jdmax
            For j = 1 To jmax
                DataBuf(j, i) = Dtx.Rows(i).Item(j)
            Next
        Next
        ' Every case follows one pattern: kstart is the 0-based target row, jdstart the matching
        ' 1-based array index, and jdend the target table column. jdend is mapped to an array slot
        ' by the same layout the stage's Disp routine uses.
        Select Case KStage
            Case 0
                For i = 0 To jx - 1
                    kstart = jmove + i
                    ' Lines beyond the last row are dropped rather than appended.
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        ' Column 0 (the row number) and columns past jmax are skipped. A copied
                        ' block that includes the number column therefore still lines up when it
                        ' is pasted with the cursor in column 0.
                        If jdend <= jmax And jdend > 0 Then
                            If jdend = 1 Then
                                ' Val turns unreadable text into 0, and CInt rounds a fractional
                                ' value to the nearest integer, with halves going to the even
                                ' integer.
                                NumMat(jdstart) = CInt(Val(clda(j)))
                            Else
                                NNelem(jdstart, jdend - 1) = CInt(Val(clda(j)))
                            End If
                        End If
                    Next
                Next
                Call EDatDisp()
            Case 1
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            If jdend = 1 Then
                                X(jdstart) = Val(clda(j))
                            Else
                                Y(jdstart) = Val(clda(j))
                            End If
                        End If
                    Next
                Next
                Call PDatDisp()
            Case 3
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            ' Only column 1 exists here, so only a cell landing on column 1 is
                            ' written.
                            TimeStep(jdstart) = Val(clda(j))
                        End If
                    Next
                Next
                Call TDatDisp()
            Case 4
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            ' Column 1 receives the node number, and any column c ≥ 2 receives the
                            ' temperature of step c - 1.
                            If jdend = 1 Then
                                Nrest(jdstart) = CInt(Val(clda(j)))
                            Else
                                TempFix(jdstart, jdend - 1) = Val(clda(j))
                            End If
                        End If
                    Next
                Next
                ' A pasted negative node is not compacted here; the next BDatStore call drops it.
                Call BDatDisp()
            Case 5
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            Select Case jdend
                                Case 1
                                    Kpflux(jdstart, 1) = CInt(Val(clda(j)))
                                Case 2
                                    Kpflux(jdstart, 2) = CInt(Val(clda(j)))
                                Case 3
                                    Kpflux(jdstart, 3) = CInt(Val(clda(j)))
                                ' Columns from 4 onward are flux values, with column 4 holding
                                ' step 1.
                                Case Else
                                    Pnorm(jdstart, jdend - 3) = Val(clda(j))
                            End Select
                        End If
                    Next
                Next
                Call HDatDisp()
            Case 6
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            Select Case jdend
                                Case 1
                                    Kpamb(jdstart, 1) = CInt(Val(clda(j)))
                                Case 2
                                    Kpamb(jdstart, 2) = CInt(Val(clda(j)))
                                Case 3
                                    Kpamb(jdstart, 3) = CInt(Val(clda(j)))
                                Case Else
                                    ' Worked mapping: column 4 gives jpos 2, step 1 and an even
                                    ' remainder, so Alpha. Column 5 gives jpos 3 and Int(1.5) = 1,
                                    ' odd, so TempAmb of step 1. Column 6 gives jpos 4, step 2, so
                                    ' Alpha. This inverts the 2j+2 / 2j+3 layout of ADatDisp.
                                    jpos = jdend - 2
                                    jdend = CInt(Int(jpos / 2))
                                    If (jpos Mod 2) = 0 Then
                                        Alpha(jdstart, jdend) = Val(clda(j))
                                    Else
                                        TempAmb(jdstart, jdend) = Val(clda(j))
                                    End If
                            End Select
                        End If
                    Next
                Next
                Call ADatDisp()
            Case 7
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            Select Case jdend
                                Case 1
                                    Kprad(jdstart, 1) = CInt(Val(clda(j)))
                                Case 2
                                    Kprad(jdstart, 2) = CInt(Val(clda(j)))
                                Case 3
                                    Kprad(jdstart, 3) = CInt(Val(clda(j)))
                                Case Else
                                    ' Same inversion as stage 6, for the radiation coefficient and
                                    ' outside temperature.
                                    jpos = jdend - 2
                                    jdend = CInt(Int(jpos / 2))
                                    If (jpos Mod 2) = 0 Then
                                        RadRate(jdstart, jdend) = Val(clda(j))
                                    Else
                                        TempRad(jdstart, jdend) = Val(clda(j))
                                    End If
                            End Select
                        End If
                    Next
                Next
                Call RDatDisp()
            Case 8
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            If jdend = 1 Then
                                Kelemq(jdstart) = CInt(Val(clda(j)))
                            Else
                                ' Any column c ≥ 2 holds the heat generation of step c - 1.
                                Qint(jdstart, jdend - 1) = Val(clda(j))
                            End If
                        End If
                    Next
                Next
                Call QDatDisp()
            Case 10
                For i = 0 To jx - 1
                    kstart = jmove + i
                    If kstart > jdmax Then Exit For
                    jdstart = kstart + 1
                    clda = dlta(i).Split(dltz)
                    For j = 0 To clda.Length - 1
                        jdend = jk + j
                        If jdend <= jmax And jdend > 0 Then
                            ' With jmax = 1, the cursor in column 0 takes the second cell of each
                            ' line and the cursor in column 1 takes the first.
                            TempInit(jdstart) = Val(clda(j))
                        End If
                    Next
                Next
                Call InitDisp()
        End Select
        ' Puts the cursor on the first pasted cell after the redraw.
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub
    ''' <summary>
    ''' Builds the node table from X and Y. When Ntype is below 4 the columns are labelled X/Y,
    ''' otherwise R/Z; the arrays are the same either way. Button3 in this stage multiplies all
    ''' coordinates by a constant.
    ''' </summary>
    Private Sub PDatDisp()
        Dim title, bx1, bx2 As String
        Dim i As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "節点データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Button3.Text = "一括定数掛算"
        Call ButtonDisp(2)

        Dt9.MinimumCapacity = Npoint
        Dt9.Columns.Add("節点番号", GetType(String))
        If Ntype < 4 Then
            bx1 = "Ｘ座標" : bx2 = "Ｙ座標"
        Else
            bx1 = "Ｒ座標" : bx2 = "Ｚ座標"
        End If
        Dt9.Columns.Add(bx1, GetType(String))
        Dt9.Columns.Add(bx2, GetType(String))
        For i = 1 To Npoint
            Dim dr As DataRow = Dt9.NewRow
            dr(0) = Str(i)
            dr(1) = Str(X(i))
            dr(2) = Str(Y(i))
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads both coordinates back; nodes are never deleted.
    ''' </summary>
    Private Sub PDatStore()
        Dim i As Integer
        For i = 1 To Npoint
            X(i) = Val(Dtx.Rows(i - 1).Item(1))
            Y(i) = Val(Dtx.Rows(i - 1).Item(2))
        Next
    End Sub
    ''' <summary>
    ''' Builds the internal heat table: column 0 is the row number, column 1 the element number, and
    ''' column j+1 the rate of step j.
    ''' </summary>
    Private Sub QDatDisp()
        Dim title, bx As String
        Dim i, j As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "内部発熱データの入力"
        Label2.Text = "発熱率は、単位体積当たりの値を入力してください。"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt9.MinimumCapacity = Nqint
        Dt9.Columns.Add("番号", GetType(String))
        Dt9.Columns.Add("要素番号", GetType(String))

        For j = 1 To Nstep
            title = "発熱率" & LTrim(Str(j))
            Dt9.Columns.Add(title, GetType(String))
        Next

        For i = 1 To Nqint
            Dim dr As DataRow = Dt9.NewRow
            dr(0) = Str(i)
            dr(1) = Str(Kelemq(i))
            For j = 1 To Nstep
                dr(j + 1) = Str(Qint(i, j))
            Next
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Uses the same compaction scheme as ADatStore, keyed on the element number in column 1; Nqint
    ''' and Nqintb take the kept count.
    ''' </summary>
    Private Sub QDatStore()
        Dim i, j, jk As Integer
        Dim number As Integer = 0

        For i = 1 To Nqint
            jk = i - 1
            Kelemq(i) = CInt(Val(Dtx.Rows(jk).Item(1)))
            If Kelemq(i) >= 0 Then number = number + 1
            For j = 1 To Nstep
                Qint(i, j) = Val(Dtx.Rows(jk).Item(j + 1))
            Next
        Next
        If number < Nqint Then
            Dim kel2(Nqint) As Integer
            Dim qint2(Nqint, Nstep) As Single
            For i = 1 To Nqint
                kel2(i) = Kelemq(i)
                For j = 1 To Nstep
                    qint2(i, j) = Qint(i, j)
                Next
            Next
            ReDim Kelemq(number)
            ReDim Qint(number, Nstep)
            number = 0
            For i = 1 To Nqint
                If kel2(i) >= 0 Then
                    number = number + 1
                    Kelemq(number) = kel2(i)
                    For j = 1 To Nstep
                        Qint(number, j) = qint2(i, j)
                    Next
                End If
            Next
            Nqintb = number
            Nqint = number
        End If
    End Sub
    ''' <summary>
    ''' Shows a single row: column 0 holds the constant SigmaG and column j the edge count of
    ''' radiation group j. Because there is only one row, the saved Inum has to be 0 for this stage.
    ''' </summary>
    Private Sub RadGDisp()
        Dim title As String
        Dim i, j As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "熱放射グループの仕様の入力"
        Label2.Text = ""
        Label3.Text = "辺の数は複数でなければなりません。"
        Call ButtonDisp(0)
        Dt9.MinimumCapacity = 1

        Dt9.Columns.Add("ステファン・ボルツマン定数", GetType(String))

        For j = 1 To NradG
            ' Under Option Strict Off, LTrim converts the integer j to text with no leading space.
            title = "グループ" & LTrim(j) & "の辺の数"
            Dt9.Columns.Add(title, GetType(String))
        Next

        Dim dr As DataRow = Dt9.NewRow
        dr(0) = Str(SigmaG)
        For j = 1 To NradG
            dr(j) = Str(NumRad(j))
        Next
        Dt9.Rows.Add(dr)

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    Private Sub RadGStore()
        Dim i, nr As Integer
        Dim mbuf(3) As Integer
        ' Radiation-group data is a single row: column 0 holds the constant and column i holds the
        ' edge count of group i. A larger count appends empty edges through RGdatAddG2, which grows
        ' MemRad, EpsRad and NumRmax.
        SigmaG = Val(Dtx.Rows(0).Item(0))
        For i = 1 To NradG
            nr = CInt(Val(Dtx.Rows(0).Item(i)))
            ' The loop ends only once NumRad(i) reaches nr, so it relies on each RGdatAddG2 call
            ' raising NumRad(i). A smaller count just lowers NumRad(i) and leaves the stored edges
            ' beyond it in place.
            Do While NumRad(i) < nr
                RGdatAddG2(i, mbuf, 0)
            Loop
            NumRad(i) = nr
        Next
    End Sub
    ''' <summary>
    ''' Builds the radiation boundary table with the same layout as ADatDisp: edge nodes in columns
    ''' 1–3, then the radiation coefficient and outside temperature of step j in columns 2j+2 and
    ''' 2j+3.
    ''' </summary>
    Private Sub RDatDisp()
        Dim title, bx As String
        Dim i, j, jx As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "熱放射境界の入力"
        title = "熱放射係数＝ｽﾃﾌｧﾝﾎﾞﾙﾂﾏﾝ定数×放射率×形状係数"

        Label2.Text = title & "　　  ［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺節点1 に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)
        Dt9.MinimumCapacity = Nrad

        Dt9.Columns.Add("番号", GetType(String))
        Dt9.Columns.Add("辺節点1", GetType(String))
        Dt9.Columns.Add("辺節点2", GetType(String))
        Dt9.Columns.Add("辺節点3", GetType(String))

        For j = 1 To Nstep
            bx = LTrim(Str(j))
            title = "放射係数" & bx
            Dt9.Columns.Add(title, GetType(String))
            title = "外の温度" & bx
            Dt9.Columns.Add(title, GetType(String))
        Next

        For i = 1 To Nrad
            Dim dr As DataRow = Dt9.NewRow
            For j = 0 To 3
                If j = 0 Then
                    bx = Str(i)
                Else
                    bx = Str(Kprad(i, j))
                End If
                dr(j) = bx
            Next
            For j = 1 To Nstep
                jx = 2 * j + 2
                dr(jx) = Str(RadRate(i, j))
                dr(jx + 1) = Str(TempRad(i, j))
            Next
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads and compacts as ADatStore does, for Kprad, RadRate and TempRad; Nrad and Nradb take
    ''' the kept count.
    ''' </summary>
    Private Sub RDatStore()
        Dim i, j, jk, jx As Integer
        Dim number As Integer = 0

        For i = 1 To Nrad
            jk = i - 1
            For j = 1 To 3
                Kprad(i, j) = CInt(Val(Dtx.Rows(jk).Item(j)))
            Next
            If Kprad(i, 1) >= 0 Then number = number + 1
            For j = 1 To Nstep
                jx = 2 * j + 2
                RadRate(i, j) = Val(Dtx.Rows(jk).Item(jx))
                TempRad(i, j) = Val(Dtx.Rows(jk).Item(jx + 1))
            Next
        Next
        If number < Nrad Then
            Dim kp2(Nrad, 3) As Integer
            Dim rt2(Nrad, Nstep) As Single
            Dim tr2(Nrad, Nstep) As Single
            For i = 1 To Nrad
                For j = 1 To 3
                    kp2(i, j) = Kprad(i, j)
                Next
                For j = 1 To Nstep
                    rt2(i, j) = RadRate(i, j)
                    tr2(i, j) = TempRad(i, j)
                Next
            Next
            ReDim Kprad(number, 3)
            ReDim RadRate(number, Nstep)
            ReDim TempRad(number, Nstep)
            number = 0
            For i = 1 To Nrad
                If kp2(i, 1) >= 0 Then
                    number = number + 1
                    For j = 1 To 3
                        Kprad(number, j) = kp2(i, j)
                    Next
                    For j = 1 To Nstep
                        RadRate(number, j) = rt2(i, j)
                        TempRad(number, j) = tr2(i, j)
                    Next
                End If
            Next
            Nradb = number
            Nrad = number
        End If
    End Sub
    ''' <summary>
    ''' Shows one row per boundary step with its time. Button1 skips this stage when Nstep ≤ 1.
    ''' </summary>
    Private Sub TDatDisp()
        Dim i As Integer
        Dim Dt9 As DataTable = Nothing
        Dt9 = New DataTable
        Label1.Text = "ステップ時間の入力"
        Label2.Text = "境界条件の各ステップ時間を入力してください。"
        Label3.Text = ""
        Call ButtonDisp(1)
        Dt9.MinimumCapacity = Nstep

        Dt9.Columns.Add("番号", GetType(String))
        Dt9.Columns.Add("ステップ時間", GetType(String))

        For i = 1 To Nstep
            Dim dr As DataRow = Dt9.NewRow
            dr(0) = Str(i)
            dr(1) = Str(TimeStep(i))
            Dt9.Rows.Add(dr)
        Next

        Dtx.Columns.Clear()
        Dtx = Dt9

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads each step time back; the number of steps does not change here.
    ''' </summary>
    Private Sub TDatStore()
        Dim i, jk As Integer
        For i = 1 To Nstep
            jk = i - 1
            TimeStep(i) = Val(Dtx.Rows(jk).Item(1))
        Next
    End Sub

    ''' <summary>
    ''' Loads TempInit from a result file. It skips three header lines, reads the mode from the
    ''' fourth, and moves to the chosen temperature block. It then reads Npoint lines, taking each
    ''' node's temperature from the second comma field. Which block is chosen depends on the mode
    ''' and on the numbers the caller obtained from the user.
    ''' </summary>
    Private Sub TfileInputU(ByVal fxx As String, ByVal ntimeb As Integer, ByVal itime As Integer, ByVal icycle As Integer, ByVal istep As Integer)
        Dim sr As System.IO.StreamReader
        Dim line As String
        Dim cls As String
        Dim clda() As String
        Dim j, k, l As Integer
        sr = New System.IO.StreamReader(fxx)
        For l = 1 To 3
            line = sr.ReadLine
        Next
        line = sr.ReadLine
        clda = line.Split(",")
        ' Field 1 of the fourth line is the same mode value that TfileSpecU returns as mstatb; 0
        ' selects the first block header.
        If CInt(clda(1)) = 0 Then
            Do
                line = sr.ReadLine
            Loop Until line = "＜節点番号、温度＞"
        Else
            ' Block headers are counted from 0, so itime = 0 stops at the first header and itime =
            ' 2 at the third.
            If ntimeb > 0 Then  '計算のタイムステップは複数
                k = 0
                Do
                    line = sr.ReadLine
                    If line = "＜節点番号、温度＞" Then
                        If k = itime Then
                            Exit Do
                        Else
                            k = k + 1
                        End If
                    End If
                Loop
            Else
                ' Cycle 0 takes the first block. Any other cycle scans for the cycle/step/time
                ' header whose fields 1 and 2 equal icycle and istep.
                If icycle = 0 Then
                    Do
                        line = sr.ReadLine
                    Loop Until line = "＜節点番号、温度＞"
                Else
                    Do
                        line = sr.ReadLine
                        clda = line.Split(",")
                        cls = clda(0)
                        If cls = "＜サイクル番号、ステップ番号、時間＞" Then
                            j = CInt(clda(1))
                            k = CInt(clda(2))
                            If j = icycle And k = istep Then Exit Do
                        End If
                    Loop
                    ' The line after the matching header is skipped before the temperatures are
                    ' read.
                    line = sr.ReadLine
                End If
            End If
        End If

        ' Lines are assigned to nodes 1..Npoint in order, without checking the node number in
        ' field 0. CSng raises an error if field 1 is not a number.
        For j = 1 To Npoint
            line = sr.ReadLine
            clda = line.Split(",")
            TempInit(j) = CSng(clda(1))
        Next
        sr.Close()
    End Sub
    Private Sub TfileSpecU(ByVal fxx As String, ByRef mstatb As Integer, ByRef ntimeb As Integer, ByRef ncycleb As Integer, ByRef idcycleb As Integer, ByRef nstepb As Integer)
        Dim sr As System.IO.StreamReader
        Dim line As String
        Dim cls As String
        Dim clda() As String
        Dim i As Integer
        sr = New System.IO.StreamReader(fxx)
        For i = 1 To 3
            line = sr.ReadLine
        Next
        line = sr.ReadLine
        clda = line.Split(",")
        mstatb = CInt(clda(1))
        ntimeb = 0
        If mstatb > 0 Then
            line = sr.ReadLine
            clda = line.Split(",")
            cls = clda(0)
            If cls = "計算打切り時間" Then
                ntimeb = CInt(clda(3))
            Else
                ncycleb = CInt(clda(1))
                idcycleb = CInt(clda(3))
                line = sr.ReadLine
                clda = line.Split(",")
                nstepb = CInt(clda(1))
            End If
        End If
        sr.Close()
    End Sub


    ''' <summary>
    ''' Moves forward one stage. The grid is stored only if it was touched, stages without data are
    ''' then skipped, and the next stage is shown; after stage 10 the next form is opened.
    ''' </summary>
    Private Sub Button1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button1.Click
        Dim i As Integer
        ' Kchange gates the store, so an untouched grid is not parsed back. The Store routines for
        ' stages 4–8 also delete rows marked negative at this point.
        If Kchange > 0 Then
            Select Case KStage
                Case 0
                    Call EDatStore()
                Case 1
                    Call PDatStore()
                Case 2
                    Call MdivStore()
                Case 3
                    Call TDatStore()
                Case 4
                    Call BDatStore()
                Case 5
                    Call HDatStore()
                Case 6
                    Call ADatStore()
                Case 7
                    Call RDatStore()
                Case 8
                    Call QDatStore()
                Case 9
                    Call RadGStore()
                Case 10
                    Call InitStore()
            End Select
        End If

        ' Stage 1 is shown only when Koption(3) is set, and stage 3 only with more than one step.
        ' Stages 4–9 need a count above 0, and stage 10 needs a nonzero InitData. Each pass either
        ' raises KStage or sets i, so the loop ends by stage 11 at the latest.
        KStage = KStage + 1
        If KStage < 11 Then
            i = 0
            Do
                Select Case KStage
                    Case 1
                        If Koption(3) = 0 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 2
                        i = 1
                    Case 3
                        If Nstep <= 1 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 4
                        If Nbound = 0 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 5
                        If Nflux = 0 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 6
                        If Namb = 0 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 7
                        If Nrad = 0 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 8
                        If Nqint = 0 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 9
                        If NradG = 0 Then
                            KStage = KStage + 1
                        Else
                            i = 1
                        End If
                    Case 10
                        If InitData = 0 Then
                            KStage = KStage + 1
                        End If
                        i = 1
                End Select
            Loop Until i <> 0
        End If

        ' A new stage starts scrolled to the top with no pending change.
        Inum = 0 : Jnum = 0 : Kchange = 0
        Select Case KStage
            Case 1
                Call PDatDisp()
            Case 2
                Call MdivDisp()
            Case 3
                Call TDatDisp()
            Case 4
                Call BDatDisp()
            Case 5
                Call HDatDisp()
            Case 6
                Call ADatDisp()
            Case 7
                Call RDatDisp()
            Case 8
                Call QDatDisp()
            Case 9
                Call RadGDisp()
            Case 10
                Call InitDisp()
            ' After the last stage, the next form depends on whether radiation groups exist; this
            ' form then closes.
            Case 11
                If NradG > 0 Then
                    Dim TF As New Th2DDat3
                    TF.Show()
                Else
                    Dim TF As New Th2DDat4
                    TF.Show()
                End If
                Me.Close()
        End Select
    End Sub
    ''' <summary>
    ''' Goes back to the previous form without storing the current grid into the arrays.
    ''' </summary>
    Private Sub Button2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button2.Click
        Dim TF1 As New Th2DDat1
        TF1.Show()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs a bulk action that depends on the stage. Stage 1 scales all coordinates, and stage 10
    ''' sets every initial temperature to one value. Stages 4–8 copy one row's per-step values to a
    ''' range of rows. ButtonDisp shows this button only in those stages.
    ''' </summary>
    Private Sub Button3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button3.Click
        Dim jok, kstart, kend, jmax, number, jscale As Integer
        Dim sheet As String = ""
        Dim input, judge As String '一括設定の場合
        Dim title1, title2, title3, result As String '一括コピーの場合
        Dim errorx As String = "データ入力が間違っています！"
        Dim cr As String = ControlChars.CrLf
        Dim cre As String
        Dim jstart, jmove, j, jx, jy As Integer
        Dim scale As Single
        Dim value As Single
        If KStage = 1 Then  '一括定数掛算の場合
            result = "座標値に一括掛算する定数値を入力してください。"
            Try
                input = InputBox(result, "一括定数掛算", , , )
                ' An empty answer or a cancel exits. Text that Val cannot read gives 0, which is
                ' treated the same way as no change.
                If input = "" Then Exit Sub
                scale = CSng(Val(input))
            Catch
                Exit Sub
            End Try
            If scale = 0 Then
                Exit Sub
            Else
                ' Grid edits are stored first, so that they are scaled and not lost.
                Call PDatStore()
                For jstart = 1 To Npoint
                    X(jstart) = scale * X(jstart)
                    Y(jstart) = scale * Y(jstart)
                Next
                jmove = 1
            End If
        Else
            Select Case KStage
                Case 10 '一括設定の場合
                    Call InitStore()
                    title1 = "一括設定の初期温度を入力してください。"
                    title2 = "初期温度入力"
                    Try
                        input = InputBox(title1, title2, , , )
                        If input = "" Then Exit Sub
                        value = CSng(Val(input))
                    Catch
                        Exit Sub
                    End Try
                    ' Every node gets the value, but InitDisp then puts the fixed temperature back
                    ' on each fixed node.
                    For jstart = 1 To Npoint
                        TempInit(jstart) = value
                    Next
                    jmove = 1
                Case Else               '一括コピーの場合
                    ' The store runs first because it may delete negative rows. The row numbers
                    ' the user enters then refer to the compacted list, and jmax is its new size.
                    Select Case KStage
                        Case 4
                            Call BDatStore()
                            sheet = "固定番号"
                            jmax = Nbound
                        Case 5
                            Call HDatStore()
                            sheet = "番号"
                            jmax = Nflux
                        Case 6
                            Call ADatStore()
                            sheet = "番号"
                            jmax = Namb
                        Case 7
                            Call RDatStore()
                            sheet = "番号"
                            jmax = Nrad
                        Case 8
                            Call QDatStore()
                            sheet = "番号"
                            jmax = Nqint
                    End Select
                    title1 = "次の３項目を入力します。"
                    title1 = title1 & cr & "  1)コピー元の" & sheet
                    title1 = title1 & cr & "  2)コピー先の開始" & sheet
                    title1 = title1 & cr & "  3)コピー先の終了" & sheet
                    title1 = title1 & cr & "先ず、コピー元の" & sheet & "を入力してください。"
                    title1 = title1 & cr & "終了させる場合は、-1を入れてください。"
                    title1 = title1 & cr
                    title2 = "データをコピーしました。"
                    title2 = title2 & cr
                    ' Once one copy has been made, jok makes each prompt start with a
                    ' confirmation.
                    jok = 0
                    Do
                        If jok = 0 Then
                            result = title1 & cr
                        Else
                            result = title2 & title1
                        End If
                        result = result & cr
                        Try
                            input = InputBox(result, "一括コピー", , , )
                            If input = "" Then Exit Do
                            jstart = CInt(Val(input))
                        Catch
                            Exit Do
                        End Try

                        ' Any negative source number ends the loop, and so does an empty answer at
                        ' any prompt. The grid is then shown again, since the Store call above may
                        ' have dropped rows.
                        If jstart < 0 Then Exit Do

                        result = "次に、コピー先の開始" & sheet & "を入力してください。"
                        Try
                            input = InputBox(result, "一括コピー", , , )
                            If input = "" Then Exit Do
                            jmove = CInt(Val(input))
                        Catch
                            Exit Do
                        End Try

                        result = "最後に、コピー先の終了" & sheet & "を入力してください。"
                        Try
                            input = InputBox(result, "一括コピー", , , )
                            If input = "" Then Exit Do
                            kend = CInt(Val(input))
                        Catch
                            Exit Do
                        End Try

                        ' All three numbers must lie in 1..jmax, and the end may not come before
                        ' the start. Any failure shows the error message and ends the loop.
                        For j = 1 To 3  'エラーのチェックと要素数のオーバーを確認する
                            Select Case j
                                Case 1
                                    jx = jstart
                                Case 2
                                    jx = jmove
                                Case 3
                                    jx = kend
                            End Select
                            If jx < 1 Or jx > jmax Then
                                MsgBox(errorx, 0 + 0, "データエラー")
                                Exit Do
                            End If
                        Next
                        If kend < jmove Then
                            MsgBox(errorx, 0 + 0, "データエラー")
                            Exit Do
                        End If

                        ' Only per-step values are copied; the destination rows keep their node or
                        ' element numbers. Example: source 2, start 5 and end 7 give rows 5, 6 and
                        ' 7 the step values of row 2. A source inside the range just copies its
                        ' own values onto itself.
                        Select Case KStage
                            Case 4
                                For jy = jmove To kend
                                    For j = 1 To Nstep
                                        TempFix(jy, j) = TempFix(jstart, j)
                                    Next
                                Next
                            Case 5
                                For jy = jmove To kend
                                    For j = 1 To Nstep
                                        Pnorm(jy, j) = Pnorm(jstart, j)
                                    Next
                                Next
                            Case 6
                                For jy = jmove To kend
                                    For j = 1 To Nstep
                                        Alpha(jy, j) = Alpha(jstart, j)
                                        TempAmb(jy, j) = TempAmb(jstart, j)
                                    Next
                                Next
                            Case 7
                                For jy = jmove To kend
                                    For j = 1 To Nstep
                                        RadRate(jy, j) = RadRate(jstart, j)
                                        TempRad(jy, j) = TempRad(jstart, j)
                                    Next
                                Next
                            Case 8
                                For jy = jmove To kend
                                    For j = 1 To Nstep
                                        Qint(jy, j) = Qint(jstart, j)
                                    Next
                                Next
                        End Select
                        jok = 1
                    Loop
                    ' With no valid destination start (-1 at the first prompt, or a value the
                    ' check refused), the grid is shown from the top.
                    If jmove < 1 Or jmove > jmax Then jmove = 1
            End Select
        End If
        ' Marks the data as changed both here and program-wide, so Button1 will store the redrawn
        ' table.
        KdataChange = 1 : Kchange = 1
        ' Inum = jmove - 1 scrolls to the first destination row, while Jnum keeps the current
        ' horizontal position.
        Inum = jmove - 1 : Jnum = DataGrid1.FirstDisplayedScrollingColumnIndex
        Select Case KStage
            Case 1
                Call PDatDisp()
            Case 4
                Call BDatDisp()
            Case 5
                Call HDatDisp()
            Case 6
                Call ADatDisp()
            Case 7
                Call RDatDisp()
            Case 8
                Call QDatDisp()
            Case 10
                Call InitDisp()
        End Select
    End Sub
    ''' <summary>
    ''' Loads initial temperatures from a result file the user picks; the default name is the
    ''' current data file's name with .rep. The dialog's FileOk handler sets KfileOK, so a cancelled
    ''' dialog leaves it at 0 and nothing happens. The chosen file is also opened once as a check.
    ''' </summary>
    Private Sub Button4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button4.Click
        Dim res, result As String
        Dim fn As String = ""
        Dim fr As String = ""
        Dim line As String
        Dim nres As Integer
        Dim jcycle, mstatb, ntimeb, ncycleb, idcycleb, nstepb As Integer
        If Fm <> "" Then
            Call FileName(Fm, fn)
            fr = fn & ".rep"
        End If
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = fr
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            fr = OpenFileDialog1.FileName
            Try
                Dim sr As New System.IO.StreamReader(fr)
                sr.Close()
            Catch
                KfileOK = 0
                MsgBox("指定されたデータファイルが開けません！", 0 + 0, "オープンエラー")
                Exit Sub
            End Try
        End If
        If KfileOK = 0 Then Exit Sub

        Dim ncyclec, idcycle, itime, istep, ntimec As Integer
        ' The fifth ByRef slot, nstepb, fills ntimec, which is the boundary step count used in the
        ' step prompt below.
        Call TfileSpecU(fr, mstatb, ntimeb, ncyclec, idcycle, ntimec)
        ' Mode 0 needs no choice, because TfileInputU takes the first temperature block.
        If mstatb = 0 Then
            itime = 0
        Else
            If ntimeb > 0 Then
                result = "Therm2D解析の時間メッシュ数は" & Str(ntimeb) & "です。"
                result = result & vbCrLf & "使用する時間メッシュ番号を指定してください。"
                itime = ntimeb
                ' Valid mesh numbers run from 0 to ntimeb and are counted from the first block, as
                ' in TfileInputU. The default is the last mesh, and an empty answer cancels the
                ' whole load.
                Do
                    nres = 0
                    Try
                        res = InputBox(result, "メッシュ指定", CStr(itime), , )
                        If res = "" Then Exit Sub
                        itime = CInt(Val(res))
                    Catch
                        Exit Do
                    End Try
                    If itime > ntimeb Or itime < 0 Then
                        result = "指定の計算メッシュ番号がオーバーです！"
                        MsgBox(result, 0 + 0, "入力エラー")
                        nres = 1
                    End If
                Loop Until nres <= 0
            Else
                result = "Therm2D解析のサイクル数、出力サイクル間隔は"
                result = result & vbCrLf
                result = result & Str(ncyclec) & "、" & Str(idcycle) & "です。"
                result = result & vbCrLf
                result = result & "使用するサイクル番号を指定してください。"
                jcycle = ncyclec
                Do
                    nres = 0
                    Try
                        res = InputBox(result, "サイクル指定", CStr(jcycle), , )
                        If res = "" Then Exit Sub
                        jcycle = CInt(Val(res))
                    Catch
                        Exit Do
                    End Try

                    ' Cycles above ncyclec or below 0 are refused. Below the last cycle, the
                    ' number must also be a multiple of the output interval. Example: ncyclec = 10
                    ' and idcycle = 3 allow 0, 3, 6, 9 and 10.
                    If jcycle > ncyclec Or jcycle < 0 Then
                        result = "指定のサイクル番号がオーバーです！"
                        MsgBox(result, 0 + 0, "入力エラー")
                        nres = 1
                    ElseIf jcycle < ncyclec Then
                        If jcycle Mod idcycle > 0 Then
                            result = "指定のサイクル番号は出力されていません！"
                            MsgBox(result, 0 + 0, "入力エラー")
                            nres = 1
                        End If
                    End If
                Loop Until nres <= 0
                result = "次に境界条件のステップ数は" & Str(ntimec) & "です。"
                result = result & vbCrLf
                result = result & "使用するステップ番号を指定してください。"
                istep = ntimec
                Do
                    nres = 0
                    Try
                        res = InputBox(result, "ステップ指定", CStr(istep), , )
                        If res = "" Then Exit Sub
                        istep = CInt(Val(res))
                    Catch
                        Exit Do
                    End Try
                    ' Steps outside 0..ntimec are refused and the prompt repeats; the default
                    ' offered is the last step.
                    If istep > ntimec Or istep < 0 Then
                        result = "指定のステップ番号がオーバーです！"
                        MsgBox(result, 0 + 0, "入力エラー")
                        nres = 1
                    End If
                Loop Until nres <= 0
            End If
        End If
        ' On the time-mesh path jcycle stays 0. TfileInputU ignores it there because it checks
        ' ntimeb first.
        Call TfileInputU(fr, ntimeb, itime, jcycle, istep)
        KdataChange = 1 : Kchange = 1
        Inum = 0 : Jnum = 0
        ' InitDisp applies the fixed temperatures over the loaded values before showing them.
        Call InitDisp()
    End Sub


    ''' <summary>
    ''' Picks the first stage: elements if Koption(2) is set, else nodes if Koption(3) is set, else
    ''' material divisions. Button1's skip rules take over from there.
    ''' </summary>
    Private Sub Th2DDat2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If Koption(2) > 0 Then
            KStage = 0
            Call EDatDisp()
        Else
            If Koption(3) > 0 Then
                KStage = 1
                Call PDatDisp()
            Else
                KStage = 2
                Call MdivDisp()
            End If
        End If
    End Sub
    Private Sub DataGrid1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        ' Ctrl+V pastes from the clipboard. Any key, navigation keys included, marks the grid as
        ' changed, so Button1 will store it.
        If ((eventArgs.Modifiers And Keys.Control) = Keys.Control) AndAlso (eventArgs.KeyCode = Keys.V) Then
            Call PasteTreat()
        End If
        KdataChange = 1 : Kchange = 1
    End Sub
    Private Sub DataGrid1_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        ' A mouse-up anywhere on the grid also counts as a change, so clicking into the grid is
        ' enough for Button1 to store it.
        KdataChange = 1 : Kchange = 1
    End Sub

    Private Sub Button5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button5.Click
        ' Copies the selected cells as DataGridView clipboard content, whose tab-separated text
        ' PasteTreat can read back.
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent)
    End Sub


    Private Sub Button6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button6.Click
        ' Runs the same paste as Ctrl+V, but unlike the key handler it does not set Kchange
        ' itself.
        Call PasteTreat()
    End Sub

    Private Sub Button7_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button7.Click
        ' Undoes the last paste made in this same stage.
        Call CancelTreat()
    End Sub


    Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        ' Sets the flag that Button4 checks to know the file dialog was confirmed.
        KfileOK = 1
    End Sub

    Private Sub DataGrid1_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles DataGrid1.DataBindingComplete
        ' Columns are fitted after each bind; AllCells in the designer throws under Mono.
        DataGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
