''' <summary>
''' Edits the heat-analysis input data for one clicked element or for a batch selection, through a
''' grid bound to a DataTable. On load, KDrawDatMod and KmouseDset choose one of seven data kinds.
''' In single mode a setCheck method fills Ndata and KDset with the records touching KmouseElem, and
''' a DatDisp method shows them plus a blank add row. In batch mode a DatDispS method shows one row
''' of values. Button1 runs the matching store, Button3 bulk-deletes, and both write the shared
''' global arrays, so a store must follow the display that built Dtx.
''' </summary>
Public Class Th2DDraw2
    ''' <summary>
    ''' Number of existing records shown in single mode. It is also the zero-based row index of the
    ''' blank add row in Dtx, so the store methods read that row as Dtx.Rows(Ndata).
    ''' </summary>
    Dim Ndata As Integer
    ''' <summary>
    ''' KDset(n) is the global record index shown in grid row n-1, counted from 1. For radiation
    ''' groups, KDset holds the group and KDset2 holds the side slot inside that group.
    ''' </summary>
    Dim KDset() As Integer, KDset2() As Integer
    ''' <summary>
    ''' The table every store method reads. Each display method builds a local table of the same
    ''' name and assigns it here only at the end, so the store sees exactly what the grid displayed.
    ''' </summary>
    Dim Dtx As New DataTable()

    '-----------------------------------------------------
    '   画面表示（熱伝達境界）
    '----------------------- 88/07/26 --------------------
    Private Sub ADatDisp()
        ' Builds the single-element heat-transfer grid from the Ndata and KDset that AsetCheck
        ' left behind. Nstep sets how many coefficient and ambient-temperature column pairs follow
        ' the four fixed columns.
        Dim i, n, ja As Integer
        Dim jp, IKdata, ik As Integer
        Dim Shead, Sgh As String
        Dim Dtx As New DataTable()
        '
        Label1.Text = "熱伝達境界の入力"
        Label2.Text = "［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺節点1 に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True
        ' Reserves one row for each existing record plus the add row appended at the end.
        Dtx.MinimumCapacity = Ndata + 1

        '定型部
        Dtx.Columns.Add("番号", GetType(System.String))
        Dtx.Columns.Add("辺節点1", GetType(System.String))
        Dtx.Columns.Add("辺節点2", GetType(System.String))
        Dtx.Columns.Add("辺節点3", GetType(System.String))
        ' Str(1) gives " 1" with a leading space; LTrim removes it, so headers read 伝達係数1, 外部温度1,
        ' then 伝達係数2, and so on.
        For i = 1 To Nstep
            Sgh = LTrim(Str(i))
            Shead = "伝達係数" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
            Shead = "外部温度" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
        Next
        Dim r As DataRow
        'データ入力部
        If (Ndata > 0) Then
            For n = 1 To Ndata
                r = Dtx.NewRow()  ' データを挿入する行を作成する
                ' ja is the index into Kpamb, Alpha and TempAmb. Column 0 shows ja and columns 1–3
                ' show the three side nodes Kpamb(ja, 1..3).
                ja = KDset(n)
                For jp = 0 To 3
                    If (jp = 0) Then
                        Sgh = Str(ja)
                    Else
                        Sgh = Str(Kpamb(ja, jp))
                    End If
                    r(jp) = Sgh
                Next
                For i = 1 To Nstep
                    ' 2*i+2 puts step i after the four fixed columns: step 1 goes to columns 4 and
                    ' 5, step 2 to 6 and 7. ADatStore reads the same positions, so both must
                    ' change together.
                    IKdata = 2 * i + 2
                    r(IKdata) = Str(Alpha(ja, i))
                    r(IKdata + 1) = Str(TempAmb(ja, i))
                Next
                Dtx.Rows.Add(r)     '  行を挿入する
            Next
        End If

        '追加の設定用
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        ' The add row carries Namb+1, the index a new record would get, and zeros everywhere else.
        ' ADatStore appends it only when its node 1 cell is made positive.
        ja = Namb + 1
        For jp = 0 To 3
            If (jp = 0) Then
                Sgh = Str(ja)
            Else
                Sgh = Str(0)
            End If
            r(jp) = Sgh
        Next
        For i = 1 To Nstep
            IKdata = 2 * i + 2
            r(IKdata) = Str(0)
            r(IKdata + 1) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        ' Me is needed because the local table shadows the field. Assigning after the rows are
        ' built means the grid and the later store share one table.
        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub

    Private Sub ADatDispS()
        ' Batch-mode grid with no index or node columns: one row of Nstep coefficient and
        ' temperature pairs to apply to every selected side. Columns start at 0, so ADatStoreS
        ' reads step i at 2*(i-1) and 2*(i-1)+1.
        Dim i As Integer
        Dim Shead, Sgh As String
        Dim Dtx As New DataTable()
        '
        Label1.Text = "熱伝達境界の入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False
        Dtx.MinimumCapacity = 1

        '定型部
        For i = 1 To Nstep
            Sgh = LTrim(Str(i))
            Shead = "伝達係数" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
            Shead = "外部温度" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
        Next
        Dim r As DataRow
        'データ入力部
        r = Dtx.NewRow()  ' データを挿入する行を作成する

        ' Fills all 2*Nstep cells, indices 0 to 2*Nstep-1, with "0" so Val always finds a number.
        For i = 1 To 2 * Nstep
            r(i - 1) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub


    Private Sub ADatStore()
        ' Writes the displayed rows back into Kpamb, Alpha and TempAmb, then appends the add row
        ' if its node 1 is positive, then removes every record whose node 1 is negative. Grid row
        ' j-1 maps to record KDset(j). Every cell is parsed with Val, which skips Str's leading
        ' space and returns 0 for text with no leading number.
        Dim j, jp, isel, IKdata, i, k As Integer
        Dim jd As Integer
        '

        If (Ndata > 0) Then
            For j = 1 To Ndata
                jd = j - 1
                isel = KDset(j)
                For jp = 1 To 3
                    ' Val returns a Double; storing it in the Integer node array rounds it to the
                    ' nearest whole number.
                    Kpamb(isel, jp) = Val(Dtx.Rows(jd)(jp))
                Next
                For i = 1 To Nstep
                    IKdata = 2 * i + 2
                    Alpha(isel, i) = Val(Dtx.Rows(jd)(IKdata))
                    TempAmb(isel, i) = Val(Dtx.Rows(jd)(IKdata + 1))
                Next
            Next
        End If


        Dim Namb0 As Integer
        ' Only column 1, the first side node, decides whether a record is added. The number shown
        ' in column 0 is ignored, and the new record always lands at Namb+1.
        Namb0 = Val(Dtx.Rows(Ndata)(1))
        If (Namb0 > 0) Then
            ' ReDim without Preserve clears an array, so existing records are copied to
            ' temporaries, the arrays are reallocated one larger, and the records are copied back.
            ' Index 0 is allocated but never used, since every loop starts at 1.
            Dim Kpamb1(,) As Integer
            Dim Alpha1(,) As Single
            Dim TempAmb1(,) As Single
            ReDim Kpamb1(Namb, 3)
            ReDim Alpha1(Namb, Nstep), TempAmb1(Namb, Nstep)
            For j = 1 To Namb
                For k = 1 To 3
                    Kpamb1(j, k) = Kpamb(j, k)
                Next
                For i = 1 To Nstep
                    Alpha1(j, i) = Alpha(j, i)
                    TempAmb1(j, i) = TempAmb(j, i)
                Next
            Next
            Dim NN As Integer
            NN = Namb + 1
            ReDim Kpamb(NN, 3)
            ReDim Alpha(NN, Nstep), TempAmb(NN, Nstep)
            For j = 1 To Namb
                For k = 1 To 3
                    Kpamb(j, k) = Kpamb1(j, k)
                Next
                For i = 1 To Nstep
                    Alpha(j, i) = Alpha1(j, i)
                    TempAmb(j, i) = TempAmb1(j, i)
                Next
            Next
            For k = 1 To 3
                ' The new record's nodes and per-step values come from the add row at the same
                ' column offsets used for existing rows.
                Kpamb(NN, k) = Val(Dtx.Rows(Ndata)(k))
            Next
            For i = 1 To Nstep
                IKdata = 2 * i + 2
                Alpha(NN, i) = Val(Dtx.Rows(Ndata)(IKdata))
                TempAmb(NN, i) = Val(Dtx.Rows(Ndata)(IKdata + 1))
            Next
            ' Nambb is set to the same count whenever Namb changes here.
            Nambb = NN
            Namb = NN
        End If

        '空行の削除
        Dim jre As Integer
        ' Counts records still wanted. A record whose node 1 was edited to a negative value, such
        ' as the -1 the label mentions, is left out. For example, Namb = 5 with record 3 set to -1
        ' gives jre = 4.
        jre = 0
        For j = 1 To Namb
            If (Kpamb(j, 1) >= 0) Then
                jre = jre + 1
            End If
        Next
        ' Compaction runs only when something was dropped. Survivors keep their order, so in the
        ' example records 4 and 5 become 3 and 4. The arrays are reallocated to exactly jre rows.
        If (jre < Namb) Then
            Dim Kpamb1(,) As Integer
            Dim Alpha1(,) As Single
            Dim TempAmb1(,) As Single
            ReDim Kpamb1(Namb, 3)
            ReDim Alpha1(Namb, Nstep), TempAmb1(Namb, Nstep)
            For j = 1 To Namb
                For k = 1 To 3
                    Kpamb1(j, k) = Kpamb(j, k)
                Next
                For i = 1 To Nstep
                    Alpha1(j, i) = Alpha(j, i)
                    TempAmb1(j, i) = TempAmb(j, i)
                Next
            Next
            ReDim Kpamb(jre, 3)
            ReDim Alpha(jre, Nstep), TempAmb(jre, Nstep)
            jre = 0
            For j = 1 To Namb
                If (Kpamb1(j, 1) >= 0) Then
                    jre = jre + 1
                    For k = 1 To 3
                        Kpamb(jre, k) = Kpamb1(j, k)
                    Next
                    For i = 1 To Nstep
                        Alpha(jre, i) = Alpha1(j, i)
                        TempAmb(jre, i) = TempAmb1(j, i)
                    Next
                End If
            Next
            Nambb = jre
            Namb = jre
        End If
    End Sub

    Private Sub ADatStoreS(kind As Integer)
        '熱伝達データの格納
        'kind=0:格納,=1:一括削除
        Dim jt(3) As Integer
        ' kind 0 appends one record for each selected element side, using the values in the single
        ' batch row. Any other kind removes records whose nodes match a selected side. KAppSide(j,
        ' s) > 0 marks side s (1–4) of element j as selected.
        Dim j, i, isel, IKdata, n, jdn, i1, Namb1 As Integer
        Dim jd, k, Kjudge, NNamb As Integer
        Dim Alpha2(Nstep) As Single, TempAmb2(Nstep) As Single
        Dim Alpha1(,) As Single, TempAmb1(,) As Single
        Dim Kpamb1(,) As Integer
        If (kind = 0) Then
            For i = 1 To Nstep
                ' The batch grid has no fixed columns, so step i sits at columns 2*(i-1) and
                ' 2*(i-1)+1: step 1 is 0 and 1.
                IKdata = 2 * (i - 1)
                Alpha2(i) = Val(Dtx.Rows(0)(IKdata))
                TempAmb2(i) = Val(Dtx.Rows(0)(IKdata + 1))
            Next
            ' The first pass only counts selected sides, so the arrays can be reallocated once to
            ' the final size before filling.
            NNamb = Namb
            For j = 1 To Nelem
                For isel = 1 To 4
                    If (KAppSide(j, isel) > 0) Then
                        NNamb = NNamb + 1
                    End If
                Next
            Next
            ' The same copy, reallocate, copy-back sequence is used because ReDim clears the
            ' arrays.
            ReDim Kpamb1(Namb, 3)
            ReDim Alpha1(Namb, Nstep), TempAmb1(Namb, Nstep)
            For i1 = 1 To Namb
                For k = 1 To 3
                    Kpamb1(i1, k) = Kpamb(i1, k)
                Next
                For i = 1 To Nstep
                    Alpha1(i1, i) = Alpha(i1, i)
                    TempAmb1(i1, i) = TempAmb(i1, i)
                Next
            Next
            ReDim Kpamb(NNamb, 3)
            ReDim Alpha(NNamb, Nstep), TempAmb(NNamb, Nstep)
            For i1 = 1 To Namb
                For k = 1 To 3
                    Kpamb(i1, k) = Kpamb1(i1, k)
                Next
                For i = 1 To Nstep
                    Alpha(i1, i) = Alpha1(i1, i)
                    TempAmb(i1, i) = TempAmb1(i1, i)
                Next
            Next
            NNamb = Namb
            For j = 1 To Nelem
                For isel = 1 To 4
                    If (KAppSide(j, isel) > 0) Then
                        NNamb = NNamb + 1
                        ' Side s takes element node positions 2s-1, 2s and 2s+1, wrapping 9 back
                        ' to 1. Side 1 gives positions 1, 2, 3; side 4 gives 7, 8, 1. The middle
                        ' node is the even position that AsetCheck matches on.
                        IKdata = 2 * isel - 1
                        Kpamb(NNamb, 1) = NNelem(j, IKdata)
                        Kpamb(NNamb, 2) = NNelem(j, IKdata + 1)
                        IKdata = IKdata + 2
                        If (IKdata > 8) Then IKdata = 1
                        Kpamb(NNamb, 3) = NNelem(j, IKdata)

                        For i = 1 To Nstep
                            Alpha(NNamb, i) = Alpha2(i)
                            TempAmb(NNamb, i) = TempAmb2(i)
                        Next
                    End If
                Next
            Next
            ' Both counters are updated before AmbDupCheck is called. The Exit Sub keeps kind 0
            ' from falling into the deletion code below.
            Nambb = NNamb
            Namb = NNamb

            Dim KK As Integer
            Call AmbDupCheck(KK)
            Exit Sub
        End If
        '一括削除
        For j = 1 To Nelem
            For isel = 1 To 4
                If (KAppSide(j, isel) > 0) Then
                    ' Rebuilds each selected side's node triple exactly as kind 0 stores it, so
                    ' only records added in the same order match.
                    jd = 2 * isel - 1
                    jt(1) = NNelem(j, jd)
                    jd = jd + 1
                    jt(2) = NNelem(j, jd)
                    jd = jd + 1
                    If (jd > 8) Then jd = 1
                    jt(3) = NNelem(j, jd)
                    '一致する部分の消去
                    For n = 1 To Namb
                        ' A record matches only if all three nodes are equal. A match has node 2
                        ' set to 0 instead of being removed at once, which keeps indices stable
                        ' while other sides are still being compared.
                        Kjudge = 0
                        For jdn = 1 To 3
                            If (jt(jdn) <> Kpamb(n, jdn)) Then
                                Kjudge = 1
                                Exit For
                            End If
                        Next
                        If (Kjudge = 0) Then
                            Kpamb(n, 2) = 0
                        End If
                    Next
                End If
            Next
        Next
        '前詰め処理
        NNamb = 0
        ' Compacts in place, keeping records with node 2 > 0. Copying forward works because the
        ' write index never passes the read index. The arrays keep their old size; only Namb and
        ' Nambb shrink.
        For n = 1 To Namb
            If (Kpamb(n, 2) > 0) Then
                NNamb = NNamb + 1
                For jdn = 1 To 3
                    Kpamb(NNamb, jdn) = Kpamb(n, jdn)
                Next
                For i = 1 To Nstep
                    Alpha(NNamb, i) = Alpha(n, i)
                    TempAmb(NNamb, i) = TempAmb(n, i)
                Next
            End If
        Next
        Nambb = NNamb
        Namb = NNamb
    End Sub
    '--------------------------------------------------------------------
    '   設定データのチェック（熱伝達境界）
    '----------------------- 88/10/17 --------------------
    Private Sub AsetCheck()
        ' Collects the heat-transfer records lying on the clicked element KmouseElem. A record
        ' matches when its node 2 equals one of the element's nodes at positions 2, 4, 6 or 8. The
        ' first pass counts matches, then KDset is reallocated and a second pass fills it in the
        ' same order. Exit For stops one record being counted twice.
        Dim j, ind As Integer
        Dim k, jk As Integer
        '
        jk = 0
        If (Namb > 0) Then
            For j = 1 To Namb
                For k = 2 To 8 Step 2
                    If (NNelem(KmouseElem, k) = Kpamb(j, 2)) Then
                        jk = jk + 1
                        Exit For
                    End If
                Next
            Next
        End If
        ' With no match, KDset is not reallocated and ADatDisp shows only the add row.
        Ndata = jk
        If (Ndata > 0) Then
            ReDim KDset(Ndata)
            jk = 0
            For j = 1 To Namb
                For k = 2 To 8 Step 2
                    If (NNelem(KmouseElem, k) = Kpamb(j, 2)) Then
                        jk = jk + 1
                        KDset(jk) = j
                        Exit For
                    End If
                Next
            Next
        End If

    End Sub

    '-----------------------------------------------------
    '   画面表示（温度固定境界）
    '----------------------- 88/07/25 --------------------
    Private Sub BDatDisp()
        ' Fixed-temperature grid: column 0 is the record index, column 1 the node number, then one
        ' temperature per step at column i+1 (step 1 is column 2). BDatStore reads these positions
        ' back.
        Dim i, n, ia As Integer
        Dim id, IKdata As Integer
        Dim Shead, Sgh As String
        Dim Dtx As New DataTable()
        '
        Label1.Text = "温度固定境界の入力"
        Label2.Text = ""
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True
        Dtx.MinimumCapacity = Ndata + 1

        '定型部
        Dtx.Columns.Add("固定番号", GetType(System.String))
        Dtx.Columns.Add("節点番号", GetType(System.String))
        For i = 1 To Nstep
            Sgh = "温度" & LTrim(Str(i))
            Dtx.Columns.Add(Sgh, GetType(System.String))
        Next
        Dim r As DataRow
        'データ入力部
        If (Ndata > 0) Then
            For n = 1 To Ndata
                r = Dtx.NewRow()  ' データを挿入する行を作成する
                ia = KDset(n)
                Sgh = Str(ia)
                r(0) = Sgh      '固定番号
                r(1) = Str(Nrest(ia))     '節点No.
                For i = 1 To Nstep
                    IKdata = i + 1
                    r(IKdata) = Str(TempFix(ia, i))
                Next
                Dtx.Rows.Add(r)     '  行を挿入する
            Next
        End If

        '追加の設定用
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        ' The add row carries Nbound+1 and node 0, so it is stored only if a positive node number
        ' is typed.
        ia = Nbound + 1
        Sgh = Str(ia)
        r(0) = Sgh      '固定番号
        r(1) = Str(0)   '節点No.
        For i = 1 To Nstep
            IKdata = i + 1
            r(IKdata) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub

    Private Sub BDatDispS()
        ' Batch grid with one temperature per step at column i-1, which BDatStoreS reads into KK.
        Dim i As Integer
        Dim Shead, Sgh As String
        Dim Dtx As New DataTable()
        '
        Label1.Text = "温度固定境界の入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False
        Dtx.MinimumCapacity = 1

        '定型部
        For i = 1 To Nstep
            Sgh = "温度" & LTrim(Str(i))
            Dtx.Columns.Add(Sgh, GetType(System.String))
        Next

        'データ入力部
        Dim r As DataRow
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        For i = 1 To Nstep
            r(i - 1) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub


    Private Sub BDatStore()
        ' Writes the displayed node numbers and temperatures back to Nrest and TempFix through
        ' KDset, appends the add row when its node is positive, then drops every record whose node
        ' number is negative.
        Dim j, isel, i, IKdata, jd As Integer
        '
        If (Ndata > 0) Then
            For j = 1 To Ndata
                jd = j - 1
                isel = KDset(j)
                Nrest(isel) = Val(Dtx.Rows(jd)(1))      '節点No.
                For i = 1 To Nstep
                    IKdata = i + 1
                    TempFix(isel, i) = Val(Dtx.Rows(jd)(IKdata))
                Next
            Next
        End If

        Dim Nbound0 As Integer
        ' The add row's node number is both the test and the value stored as Nrest of the new
        ' record.
        Nbound0 = Val(Dtx.Rows(Ndata)(1))
        If (Nbound0 > 0) Then
            Dim Nrest1(), NN As Integer
            Dim TempFix1(,) As Single
            ' Same copy, reallocate, copy-back pattern as the other stores, since ReDim clears
            ' Nrest and TempFix.
            ReDim Nrest1(Nbound)
            ReDim TempFix1(Nbound, Nstep)
            For j = 1 To Nbound
                Nrest1(j) = Nrest(j)
                For i = 1 To Nstep
                    TempFix1(j, i) = TempFix(j, i)
                Next
            Next
            NN = Nbound + 1
            ReDim Nrest(NN)
            ReDim TempFix(NN, Nstep)
            For j = 1 To Nbound
                Nrest(j) = Nrest1(j)
                For i = 1 To Nstep
                    TempFix(j, i) = TempFix1(j, i)
                Next
            Next
            Nrest(NN) = Nbound0
            For i = 1 To Nstep
                IKdata = i + 1
                TempFix(NN, i) = Val(Dtx.Rows(Ndata)(IKdata))
            Next
            Nbound = NN
            Nboundb = NN

        End If
        '空行の削除
        Dim jre As Integer
        ' A negative node number marks a record for removal; 0 is kept here, unlike the bulk
        ' delete, which keeps only positive numbers.
        jre = 0
        For j = 1 To Nbound
            If (Nrest(j) >= 0) Then
                jre = jre + 1
            End If
        Next
        If (jre < Nbound) Then
            Dim Nrest1() As Integer
            Dim TempFix1(,) As Single
            ReDim Nrest1(Nbound)
            ReDim TempFix1(Nbound, Nstep)
            For j = 1 To Nbound
                Nrest1(j) = Nrest(j)
                For i = 1 To Nstep
                    TempFix1(j, i) = TempFix(j, i)
                Next
            Next
            ReDim Nrest(jre)
            ReDim TempFix(jre, Nstep)
            jre = 0
            For j = 1 To Nbound
                If (Nrest1(j) >= 0) Then
                    jre = jre + 1
                    Nrest(jre) = Nrest1(j)
                    For i = 1 To Nstep
                        TempFix(jre, i) = TempFix1(j, i)
                    Next
                End If
            Next
            Nbound = jre
            Nboundb = jre
        End If
    End Sub

    Private Sub BDatStoreS(kind As Integer)
        ' kind 0 appends a record for each point j with KAppPoint(j) > 0, using j as the node
        ' number and the batch row's per-step temperatures, then calls BoundDupCheck. Any other
        ' kind sets to 0 each Nrest entry equal to a selected point, then compacts.
        Dim i, j, jd, NN As Integer
        Dim NNbound As Integer
        Dim KK(Nstep) As Single

        If (kind = 0) Then
            For i = 1 To Nstep
                KK(i) = Val(Dtx.Rows(0)(i - 1))
            Next
            ' The new points are counted first so the arrays are reallocated once to Nbound plus
            ' that count.
            NNbound = Nbound
            For j = 1 To Npoint
                If (KAppPoint(j) > 0) Then
                    NNbound = NNbound + 1
                End If
            Next
            ' Declared with bounds from the current Nbound, so the temporaries hold exactly the
            ' existing records.
            Dim Nrest1(Nbound) As Integer
            Dim TempFix1(Nbound, Nstep) As Single
            For j = 1 To Nbound
                Nrest1(j) = Nrest(j)
                For i = 1 To Nstep
                    TempFix1(j, i) = TempFix(j, i)
                Next
            Next
            ReDim Nrest(NNbound), TempFix(NNbound, Nstep)
            For j = 1 To Nbound
                Nrest(j) = Nrest1(j)
                For i = 1 To Nstep
                    TempFix(j, i) = TempFix1(j, i)
                Next
            Next
            NNbound = Nbound
            For j = 1 To Npoint
                If (KAppPoint(j) > 0) Then
                    NNbound = NNbound + 1
                    Nrest(NNbound) = j
                    For i = 1 To Nstep
                        TempFix(NNbound, i) = KK(i)
                    Next
                End If
            Next
            Nbound = NNbound
            Nboundb = NNbound
            Dim KK1 As Integer
            Call BoundDupCheck(KK1)
            Exit Sub
        End If

        '一括削除
        For j = 1 To Npoint
            If (KAppPoint(j) > 0) Then
                For jd = 1 To Nbound
                    ' Every entry with that node is zeroed, including repeated entries for the
                    ' same node.
                    If (j = Nrest(jd)) Then Nrest(jd) = 0
                Next jd
            End If
        Next j

        '前詰め
        NN = 0
        ' Forward in-place compaction keeps entries with a positive node number. The arrays keep
        ' their size; only Nbound and Nboundb shrink.
        For j = 1 To Nbound
            If (Nrest(j) > 0) Then
                NN = NN + 1
                Nrest(NN) = Nrest(j)
                For i = 1 To Nstep
                    TempFix(NN, i) = TempFix(j, i)
                Next i
            End If
        Next j
        Nbound = NN
        Nboundb = NN
    End Sub
    '--------------------------------------------------------------------
    '   節点固定データのチェック（温度固定境界）
    '----------------------- 88/10/18 --------------------
    Private Sub BsetCheck()
        ' Unlike the side-based kinds, fixed temperatures are matched against all eight node
        ' positions of KmouseElem. A record counts once even if its node appears at several
        ' positions.
        Dim j, ind As Integer
        Dim k, jk As Integer
        '
        jk = 0
        If (Nbound > 0) Then
            For j = 1 To Nbound
                For k = 1 To 8
                    If (NNelem(KmouseElem, k) = Nrest(j)) Then
                        jk = jk + 1
                        Exit For
                    End If
                Next
            Next
        End If
        Ndata = jk
        If (Ndata > 0) Then
            ReDim KDset(Ndata)
            jk = 0
            For j = 1 To Nbound
                For k = 1 To 8
                    If (NNelem(KmouseElem, k) = Nrest(j)) Then
                        jk = jk + 1
                        KDset(jk) = j
                        Exit For
                    End If
                Next
            Next
        End If


    End Sub

    '-----------------------------------------------------
    '   画面表示（要素データ）
    '----------------------- 88/07/25 --------------------
    Private Sub EDatDisp()
        ' Shows one row: the clicked element and its material number.
        Dim Shead, Sgh As String
        Dim jel, j, mat As Integer
        Dim Dtx As New DataTable()
        Shead = ""

        '定型部
        Label1.Text = "要素データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False
        Dtx.MinimumCapacity = Nelem
        Dtx.Columns.Add("要素番号", GetType(System.String))
        Dtx.Columns.Add("材料番号", GetType(System.String))

        'データ入力部
        Dim r As DataRow
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        jel = KmouseElem
        For j = 0 To 1

            Select Case j
                Case 0  '要素番号
                    Shead = Str(jel)
                Case 1  '材料番号
                    ' A material of 0 is shown as 1. Pressing OK without editing therefore stores
                    ' 1 into NumMat for that element.
                    mat = NumMat(jel)   '要素の材料
                    If (mat = 0) Then mat = 1
                    Shead = Str(mat)
            End Select
            r(j) = Shead
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub

    ''' <summary>
    ''' Batch grid with a single material number, defaulting to 0. EDatStoreS rejects 0, so the user
    ''' must type a number first.
    ''' </summary>
    Private Sub EDatDispS()
        Dim Dtx As New DataTable()

        '定型部
        Label1.Text = "要素データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False
        Dtx.MinimumCapacity = 1
        Dtx.Columns.Add("材料番号", GetType(System.String))

        'データ入力部
        Dim r As DataRow
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        r(0) = Str(0)
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub


    ''' <summary>
    ''' Stores the material typed in column 1 for KmouseElem. A number above Nmat extends the
    ''' material tables from Nmat up to that number.
    ''' </summary>
    Private Sub EDatStore()
        Dim k, mat As Integer
        k = KmouseElem

        NumMat(k) = Val(Dtx.Rows(0)(1))

        ' Example: Nmat = 3 and input 5 makes MDatSet2 keep materials 1–3. Materials 4 and 5 then
        ' get one division and zeroed properties, and Nmat becomes 5.
        If (NumMat(k) > Nmat) Then

            Dim NMtemp As Integer
            NMtemp = NumMat(k)  '新しい材料番号
            Call MDatSet2(Nmat, NMtemp)
            Nmat = NMtemp
        End If

    End Sub

    Private Sub EDatStoreS(ByRef kh As Integer)
        Dim j, NMtemp As Integer

        ' Batch-mode material number comes from column 0, the only column in the EDatDispS table.
        NMtemp = Val(Dtx.Rows(0)(0))        '元の材料番号
        kh = 0
        If (NMtemp = 0) Then
            MsgBox("材料番号が間違っています！", MsgBoxStyle.OkOnly, "入力エラー")
            ' kh = -1 makes Button1_Click return before its message and Close, so the form stays
            ' open for correction.
            kh = -1
            Exit Sub
        End If
        ' Every element with KdrawElem(j) > 0 gets the new material. KdrawElem is then reset from
        ' KdrawElemOld for every element, as the cancel button does.
        For j = 1 To Nelem      '全ての要素に適用するため
            If (KdrawElem(j) > 0) Then
                NumMat(j) = NMtemp
            End If
            KdrawElem(j) = KdrawElemOld(j)
        Next
        'add 14/11/06
        If (NMtemp > Nmat) Then
            Call MDatSet2(Nmat, NMtemp)
            Nmat = NMtemp
        End If

    End Sub
    '-----------------------------------------------------
    '   画面表示（熱流束境界）
    '----------------------- 88/07/25 --------------------
    Private Sub HDatDisp()
        ' Heat-flux grid: column 0 is the record index, columns 1–3 the side nodes, and one flux
        ' value per step at column i+3 (step 1 is column 4).
        Dim Shead, Sgh As String
        Dim iel, i, n, j As Integer
        Dim jr, IKdata, Kk As Integer
        Dim Dtx As New DataTable()
        '
        Label1.Text = "熱流束境界の入力"
        Shead = "［熱流束］単位面積当たり垂直方向熱量（流出が正）"
        Label2.Text = Shead + "　　  ［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺節点1 に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True

        Dtx.MinimumCapacity = Ndata + 1

        '定型部
        Dtx.Columns.Add("番号", GetType(System.String))
        Dtx.Columns.Add("辺節点1", GetType(System.String))
        Dtx.Columns.Add("辺節点2", GetType(System.String))
        Dtx.Columns.Add("辺節点3", GetType(System.String))
        For i = 1 To Nstep
            Sgh = "熱流束" & LTrim(Str(i))
            Dtx.Columns.Add(Sgh, GetType(System.String))
        Next

        'データ入力部
        Dim r As DataRow
        If (Ndata > 0) Then
            For n = 1 To Ndata
                iel = KDset(n)
                r = Dtx.NewRow()  ' データを挿入する行を作成する
                For j = 0 To 3
                    If (j = 0) Then
                        Sgh = Str(iel)
                    Else
                        Sgh = Str(Kpflux(iel, j))
                    End If
                    r(j) = Sgh
                Next

                For i = 1 To Nstep
                    IKdata = i + 3
                    ' Same i+3 offset that HDatStore reads back.
                    r(IKdata) = Str(Pnorm(iel, i))
                Next
                Dtx.Rows.Add(r)     '  行を挿入する
            Next
        End If

        '追加の設定用
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        ' The add row carries Nflux+1 and zeros. HDatStore appends it only if side node 1 is
        ' positive.
        iel = Nflux + 1
        For j = 0 To 3
            If (j = 0) Then
                Sgh = Str(iel)
            Else
                Sgh = Str(0)
            End If
            r(j) = Sgh
        Next

        For i = 1 To Nstep
            IKdata = i + 3
            r(IKdata) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx


    End Sub

    ''' <summary>
    ''' Batch grid holding one flux per step at column i-1.
    ''' </summary>
    Private Sub HDatDispS()
        Dim Shead, Sgh As String
        Dim i As Integer
        Dim Dtx As New DataTable()
        '
        Label1.Text = "熱流束境界の入力"
        Shead = "［熱流束］単位面積当たり垂直方向熱量（流出が正）"
        Label2.Text = Shead
        Label3.Text = ""
        Label4.Visible = False

        Dtx.MinimumCapacity = 1

        '定型部
        For i = 1 To Nstep
            Sgh = "熱流束" & LTrim(Str(i))
            Dtx.Columns.Add(Sgh, GetType(System.String))
        Next

        'データ入力部
        Dim r As DataRow
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        For i = 1 To Nstep
            r(i - 1) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub


    ''' <summary>
    ''' Writes the displayed rows into Kpflux and Pnorm through KDset, appends the add row when its
    ''' node 1 is positive, then removes records whose node 1 is negative. This mirrors ADatStore
    ''' with a single value per step.
    ''' </summary>
    Private Sub HDatStore()
        Dim j, isel, n, i, IKdata, k As Integer
        Dim jd As Integer
        '

        If (Ndata > 0) Then
            For j = 1 To Ndata
                jd = j - 1
                isel = KDset(j)
                For n = 1 To 3
                    Kpflux(isel, n) = Val(Dtx.Rows(jd)(n))
                Next
                For i = 1 To Nstep
                    IKdata = i + 3
                    Pnorm(isel, i) = Val(Dtx.Rows(jd)(IKdata))
                Next
            Next
        End If

        Dim Nf0 As Integer
        ' The add row decides on its first side node in column 1; its column 0 number is ignored.
        Nf0 = Val(Dtx.Rows(Ndata)(1))

        If (Nf0 > 0) Then
            Dim Kpf1(,) As Integer
            Dim Pn1(,) As Single
            ' Copy, reallocate to Nflux+1, copy back, because ReDim clears Kpflux and Pnorm.
            ReDim Kpf1(Nflux, 3)
            ReDim Pn1(Nflux, Nstep)
            For j = 1 To Nflux
                For k = 1 To 3
                    Kpf1(j, k) = Kpflux(j, k)
                Next
                For i = 1 To Nstep
                    Pn1(j, i) = Pnorm(j, i)
                Next
            Next
            Dim NN As Integer
            NN = Nflux + 1
            ReDim Kpflux(NN, 3)
            ReDim Pnorm(NN, Nstep)
            For j = 1 To Nflux
                For k = 1 To 3
                    Kpflux(j, k) = Kpf1(j, k)
                Next
                For i = 1 To Nstep
                    Pnorm(j, i) = Pn1(j, i)
                Next
            Next
            For k = 1 To 3
                Kpflux(NN, k) = Val(Dtx.Rows(Ndata)(k))
            Next
            For i = 1 To Nstep
                IKdata = i + 3
                Pnorm(NN, i) = Val(Dtx.Rows(Ndata)(IKdata))
            Next
            Nfluxb = NN
            Nflux = NN
        End If

        '空行の削除
        Dim jre As Integer
        ' Example: Nflux = 4 with record 2 edited to -1 leaves jre = 3, and records 3 and 4 move
        ' up to 2 and 3.
        jre = 0
        For j = 1 To Nflux
            If (Kpflux(j, 1) >= 0) Then
                jre = jre + 1
            End If
        Next
        If (jre < Nflux) Then
            Dim Kpf1(,) As Integer
            Dim Pn1(,) As Single
            ReDim Kpf1(Nflux, 3)
            ReDim Pn1(Nflux, Nstep)
            For j = 1 To Nflux
                For k = 1 To 3
                    Kpf1(j, k) = Kpflux(j, k)
                Next
                For i = 1 To Nstep
                    Pn1(j, i) = Pnorm(j, i)
                Next
            Next
            ReDim Kpflux(jre, 3)
            ReDim Pnorm(jre, Nstep)
            jre = 0
            For j = 1 To Nflux
                If (Kpf1(j, 1) >= 0) Then
                    jre = jre + 1
                    For k = 1 To 3
                        Kpflux(jre, k) = Kpf1(j, k)
                    Next
                    For i = 1 To Nstep
                        Pnorm(jre, i) = Pn1(j, i)
                    Next
                End If
            Next
            Nfluxb = jre
            Nflux = jre
        End If

    End Sub

    ''' <summary>
    ''' kind 0 appends one flux record per selected element side, with the batch row's per-step
    ''' values, then calls FluxDupCheck. Any other kind removes records whose three nodes equal a
    ''' selected side.
    ''' </summary>
    Private Sub HDatStoreS(kind As Integer)
        Dim jt(3) As Integer
        Dim j, i, isel, IKdata, n, jdn As Integer
        Dim jd, k, Kjudge, NNflux As Integer
        Dim KK(Nstep) As Single

        If (kind = 0) Then
            For i = 1 To Nstep
                KK(i) = Val(Dtx.Rows(0)(i - 1))
            Next
            ' The selected sides are counted first so Kpflux and Pnorm are reallocated once.
            NNflux = Nflux
            For j = 1 To Nelem
                For isel = 1 To 4
                    If (KAppSide(j, isel) > 0) Then
                        NNflux = NNflux + 1
                    End If
                Next
            Next

            Dim Kpf1(,) As Integer
            Dim Pn1(,) As Single
            ReDim Kpf1(Nflux, 3)
            ReDim Pn1(Nflux, Nstep)
            For j = 1 To Nflux
                For k = 1 To 3
                    Kpf1(j, k) = Kpflux(j, k)
                Next
                For i = 1 To Nstep
                    Pn1(j, i) = Pnorm(j, i)
                Next
            Next
            ReDim Kpflux(NNflux, 3)
            ReDim Pnorm(NNflux, Nstep)
            For j = 1 To Nflux
                For k = 1 To 3
                    Kpflux(j, k) = Kpf1(j, k)
                Next
                For i = 1 To Nstep
                    Pnorm(j, i) = Pn1(j, i)
                Next
            Next

            NNflux = Nflux
            For j = 1 To Nelem
                For isel = 1 To 4
                    If (KAppSide(j, isel) > 0) Then
                        NNflux = NNflux + 1
                        ' Side s uses node positions 2s-1, 2s, 2s+1 with 9 wrapping to 1, the same
                        ' rule the deletion branch rebuilds.
                        IKdata = 2 * isel - 1
                        Kpflux(NNflux, 1) = NNelem(j, IKdata)
                        Kpflux(NNflux, 2) = NNelem(j, IKdata + 1)
                        IKdata = IKdata + 2
                        If (IKdata > 8) Then IKdata = 1
                        Kpflux(NNflux, 3) = NNelem(j, IKdata)

                        For i = 1 To Nstep
                            Pnorm(NNflux, i) = KK(i)
                        Next
                    End If
                Next
            Next
            Nfluxb = NNflux
            Nflux = NNflux

            Dim KK1 As Integer
            Call FluxDupCheck(KK1)
            Exit Sub

            ' add 20/02/03 start
        End If
        '一括削除
        For j = 1 To Nelem
            For isel = 1 To 4
                If (KAppSide(j, isel) > 0) Then
                    jd = 2 * isel - 1
                    jt(1) = NNelem(j, jd)
                    jd = jd + 1
                    jt(2) = NNelem(j, jd)
                    jd = jd + 1
                    If (jd > 8) Then jd = 1
                    jt(3) = NNelem(j, jd)
                    '一致する部分の消去
                    For n = 1 To Nflux
                        ' A full three-node match zeroes node 2. The compaction below then drops
                        ' it, keeping records with node 2 > 0.
                        Kjudge = 0
                        For jdn = 1 To 3
                            If (jt(jdn) <> Kpflux(n, jdn)) Then
                                Kjudge = 1
                                Exit For
                            End If
                        Next
                        If (Kjudge = 0) Then
                            Kpflux(n, 2) = 0
                        End If
                    Next
                End If
            Next
        Next
        '前詰め処理
        NNflux = 0
        ' In-place forward compaction; arrays keep their size, only Nflux and Nfluxb shrink.
        For n = 1 To Nflux
            If (Kpflux(n, 2) > 0) Then
                NNflux = NNflux + 1
                For jdn = 1 To 3
                    Kpflux(NNflux, jdn) = Kpflux(n, jdn)
                Next
                For i = 1 To Nstep
                    Pnorm(NNflux, i) = Pnorm(n, i)
                Next
            End If
        Next
        Nfluxb = NNflux
        Nflux = NNflux
        ' add 20/02/03 end    
    End Sub
    '--------------------------------------------------------------------
    '   設定データのチェック（熱流束境界）
    '----------------------- 88/10/17 --------------------
    Private Sub HsetCheck()
        ' Selects flux records whose node 2 equals one of KmouseElem's even-position nodes 2, 4,
        ' 6, 8, counting first and then filling KDset.
        Dim j, ind As Integer
        Dim k, jk As Integer
        '
        jk = 0
        If (Nflux > 0) Then
            For j = 1 To Nflux
                For k = 2 To 8 Step 2
                    If (NNelem(KmouseElem, k) = Kpflux(j, 2)) Then
                        jk = jk + 1
                        Exit For
                    End If
                Next
            Next
        End If
        Ndata = jk
        If (Ndata > 0) Then
            ReDim KDset(Ndata)
            jk = 0
            For j = 1 To Nflux
                For k = 2 To 8 Step 2
                    If (NNelem(KmouseElem, k) = Kpflux(j, 2)) Then
                        jk = jk + 1
                        KDset(jk) = j
                        Exit For
                    End If
                Next
            Next
        End If

    End Sub
    ''' <summary>
    ''' Reallocates the material tables NMdiv, Rou, Cspec, Rlamda and TempMat to nm2 materials while
    ''' keeping materials 1 to nm1. Both callers pass nm2 greater than nm1, the current Nmat.
    ''' </summary>
    Private Sub MDatSet2(ByVal nm1 As Integer, ByVal nm2 As Integer)
        ' *********************************************************************
        '      @(#)  MDatSet2           01/07/17
        ' ---------------------------------------------------------------------
        '     < PURPOSE >
        '        Set material properties after current material num. (nm1)
        '     < ARGUMENTS >
        '        (I ) nm1    : current material num.
        '        (I ) nm2    : material id to add  
        '     < INPUT FILES >
        '        none.
        '     < OUTPUT FILES >
        '       none
        '     < FUNCTIONS AND SUBROUTINES CALLED >
        '        none.
        ' *********************************************************************
        '     ArraySize
        Dim jdv(nm1) As Integer
        Dim RouV(nm1) As Single
        Dim NdivN As Integer
        Dim CspecV(,) As Single
        Dim RlamV(,) As Single
        Dim TempV(,) As Single
        Dim jval, j As Integer

        ' NdivN is the largest division count among kept materials, at least 1. For example, NMdiv
        ' = 2, 5, 3 gives 5, which becomes NMdivMax and the second dimension of every property
        ' table.
        NdivN = 1
        For j = 1 To nm1
            jdv(j) = NMdiv(j)
            If (NMdiv(j) > NdivN) Then NdivN = NMdiv(j)
        Next
        ReDim CspecV(nm1, NdivN), RlamV(nm1, NdivN), TempV(nm1, NdivN)
        For j = 1 To nm1
            RouV(j) = Rou(j)
            For jval = 1 To NMdiv(j)
                CspecV(j, jval) = Cspec(j, jval)
                RlamV(j, jval) = Rlamda(j, jval)
                TempV(j, jval) = TempMat(j, jval)
            Next jval
        Next j
        NMdivMax = NdivN
        ' ReDim clears the tables, so the saved copies are written back row by row, up to each
        ' material's own NMdiv.
        ReDim NMdiv(nm2), Rou(nm2)
        ReDim Cspec(nm2, NMdivMax), Rlamda(nm2, NMdivMax), TempMat(nm2, NMdivMax)
        For j = 1 To nm1
            NMdiv(j) = jdv(j)
            Rou(j) = RouV(j)
            For jval = 1 To NMdiv(j)
                Cspec(j, jval) = CspecV(j, jval)
                Rlamda(j, jval) = RlamV(j, jval)
                TempMat(j, jval) = TempV(j, jval)
            Next jval
        Next j
        ' Materials added beyond nm1 get one division. Their density and property values stay 0
        ' from the ReDim.
        If (nm2 > nm1) Then
            For j = nm1 + 1 To nm2
                NMdiv(j) = 1
            Next j
        End If

    End Sub
    '-----------------------------------------------------
    '   画面表示（発熱データ）
    '----------------------- 88/07/25 --------------------
    Private Sub QDatDisp()
        ' Internal heat-generation grid: column 0 is the record index, column 1 the element
        ' number, then one rate per step at column i+1.
        Dim Shead, Sgh As String
        Dim JP, IKdata, jtemp As Integer
        Dim n, i, j As Integer
        Dim Dtx As New DataTable()

        '定型部
        Label1.Text = "内部発熱データの入力"
        Label2.Text = "発熱率は、単位体積当たりの値を入力してください。"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True

        Dtx.MinimumCapacity = Ndata + 1

        '定型部
        Dtx.Columns.Add("番号", GetType(System.String))
        Dtx.Columns.Add("要素番号", GetType(System.String))
        For i = 1 To Nstep
            Sgh = "発熱率" & LTrim(Str(i))
            Dtx.Columns.Add(Sgh, GetType(System.String))
        Next

        'データ入力部
        Dim r As DataRow
        If (Ndata > 0) Then
            For n = 1 To Ndata
                j = KDset(n)
                r = Dtx.NewRow()  ' データを挿入する行を作成する

                Sgh = Str(j)
                r(0) = Sgh      '番号
                r(1) = Str(Kelemq(j))     '要素No.
                For i = 1 To Nstep
                    IKdata = i + 1
                    r(IKdata) = Str(Qint(j, i))
                Next
                Dtx.Rows.Add(r)     '  行を挿入する
            Next
        End If

        '追加の設定用
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        ' The add row carries Nqint+1 and element 0, so it is stored only when a positive element
        ' number is typed.
        j = Nqint + 1
        Sgh = Str(j)
        r(0) = Sgh      '番号
        r(1) = Str(0)   '要素No.
        For i = 1 To Nstep
            IKdata = i + 1
            r(IKdata) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub

    ''' <summary>
    ''' Batch grid with one heat-generation rate per step at column i-1.
    ''' </summary>
    Private Sub QDatDispS()
        Dim Shead, Sgh As String
        Dim JP, IKdata, jtemp As Integer
        Dim n, i, j As Integer
        Dim Dtx As New DataTable()

        '定型部
        Label1.Text = "内部発熱データの入力"
        Label2.Text = "発熱率は、単位体積当たりの値を入力してください。"
        Label3.Text = ""
        Label4.Visible = False

        Dtx.MinimumCapacity = 1

        '定型部
        For i = 1 To Nstep
            Sgh = "発熱率" & LTrim(Str(i))
            Dtx.Columns.Add(Sgh, GetType(System.String))
        Next

        'データ入力部
        Dim r As DataRow
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        For i = 1 To Nstep
            r(i - 1) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub
    Private Sub QDatStore()
        ' Writes element numbers and rates back to Kelemq and Qint through KDset, appends the add
        ' row if its element number is positive, then drops records with a negative element
        ' number.
        Dim j, isel, i, IKdata As Integer
        Dim jd As Integer

        '要素No．に負の値が入力されたら削除
        If (Ndata > 0) Then
            For j = 1 To Ndata
                jd = j - 1
                isel = KDset(j)
                Kelemq(isel) = Val(Dtx.Rows(jd)(1))      '要素No.
                For i = 1 To Nstep
                    IKdata = i + 1
                    Qint(isel, i) = Val(Dtx.Rows(jd)(IKdata))
                Next
            Next
        End If

        Dim Nqi0 As Integer
        Nqi0 = Val(Dtx.Rows(Ndata)(1))
        If (Nqi0 > 0) Then
            Dim Kelemq1(), NN As Integer
            Dim Qint1(,) As Single
            ReDim Kelemq1(Nqint)
            ReDim Qint1(Nqint, Nstep)
            For j = 1 To Nqint
                Kelemq1(j) = Kelemq(j)
                For i = 1 To Nstep
                    Qint1(j, i) = Qint(j, i)
                Next
            Next
            NN = Nqint + 1
            ReDim Kelemq(NN)
            ReDim Qint(NN, Nstep)
            For j = 1 To Nqint
                Kelemq(j) = Kelemq1(j)
                For i = 1 To Nstep
                    Qint(j, i) = Qint1(j, i)
                Next
            Next
            ' The typed element number becomes Kelemq of the new record, and its rates come from
            ' columns i+1 of the add row.
            Kelemq(NN) = Nqi0
            For i = 1 To Nstep
                IKdata = i + 1
                Qint(NN, i) = Val(Dtx.Rows(Ndata)(IKdata))
            Next
            Nqintb = NN
            Nqint = NN

        End If
        '空行の削除
        Dim jre As Integer
        ' Only negative element numbers are removed here; 0 survives this pass.
        jre = 0
        For j = 1 To Nqint
            If (Kelemq(j) >= 0) Then
                jre = jre + 1
            End If
        Next
        If (jre < Nqint) Then
            Dim Kelemq1() As Integer
            Dim Qint1(,) As Single
            ReDim Kelemq1(Nqint)
            ReDim Qint1(Nqint, Nstep)
            For j = 1 To Nqint
                Kelemq1(j) = Kelemq(j)
                For i = 1 To Nstep
                    Qint1(j, i) = Qint(j, i)
                Next
            Next
            ReDim Kelemq(jre)
            ReDim Qint(jre, Nstep)
            jre = 0
            For j = 1 To Nqint
                If (Kelemq1(j) >= 0) Then
                    jre = jre + 1
                    Kelemq(jre) = Kelemq1(j)
                    For i = 1 To Nstep
                        Qint(jre, i) = Qint1(j, i)
                    Next
                End If
            Next
            Nqintb = jre
            Nqint = jre
        End If

    End Sub

    Private Sub QDatStoreS(kind As Integer)
        ' kind 0 appends one record per element with KdrawElem(j) > 0, using the batch rates, then
        ' calls QintDupCheck. Any other kind zeroes Kelemq entries naming a selected element and
        ' compacts. Both branches reset KdrawElem from KdrawElemOld for every element.
        Dim i, j, jd, NN As Integer
        Dim NNqint As Integer
        Dim KK(Nstep) As Single
        If (kind = 0) Then
            For i = 1 To Nstep
                KK(i) = Val(Dtx.Rows(0)(i - 1))
            Next
            ' Counting selected elements first lets Kelemq and Qint be reallocated once.
            NNqint = Nqint
            For j = 1 To Nelem
                If (KdrawElem(j) > 0) Then
                    NNqint = NNqint + 1
                End If
            Next

            Dim Kelemq1() As Integer, Qint1(,) As Single
            ReDim Kelemq1(Nqint)
            ReDim Qint1(Nqint, Nstep)
            For j = 1 To Nqint
                Kelemq1(j) = Kelemq(j)
                For i = 1 To Nstep
                    Qint1(j, i) = Qint(j, i)
                Next
            Next

            ReDim Kelemq(NNqint), Qint(NNqint, Nstep)
            For j = 1 To Nqint
                Kelemq(j) = Kelemq1(j)
                For i = 1 To Nstep
                    Qint(j, i) = Qint1(j, i)
                Next
            Next
            NNqint = Nqint
            For j = 1 To Nelem
                If (KdrawElem(j) > 0) Then
                    NNqint = NNqint + 1
                    ' The element number itself is stored, so QsetCheck later finds the record by
                    ' comparing with KmouseElem.
                    Kelemq(NNqint) = j
                    For i = 1 To Nstep
                        Qint(NNqint, i) = KK(i)
                    Next
                End If
                KdrawElem(j) = KdrawElemOld(j)
            Next
            Nqintb = NNqint
            Nqint = NNqint
            Dim KK1 As Integer
            Call QintDupCheck(KK1)
            Exit Sub
        End If

        '一括削除
        For j = 1 To Nelem
            If (KdrawElem(j) > 0) Then
                For jd = 1 To Nqint
                    ' Every record for that element is zeroed, including repeats.
                    If (j = Kelemq(jd)) Then Kelemq(jd) = 0
                Next jd
            End If
            KdrawElem(j) = KdrawElemOld(j)  'add 20/06/11
        Next j

        '前詰め
        NN = 0
        ' Keeps records with a positive element number by copying forward in place; the arrays
        ' keep their size.
        For j = 1 To Nqint
            If (Kelemq(j) > 0) Then
                NN = NN + 1
                Kelemq(NN) = Kelemq(j)
                For i = 1 To Nstep
                    Qint(NN, i) = Qint(j, i)
                Next i
            End If
        Next j
        Nqintb = NN
        Nqint = NN
    End Sub

    '--------------------------------------------------------------------
    '   要素データのチェック（発熱データ）
    '----------------------- 88/10/25 --------------------
    Private Sub QsetCheck()
        ' Counts records whose element number equals KmouseElem, then reallocates KDset and
        ' records their indices. Several records for the same element each get their own row.
        Dim j, ind As Integer
        '
        Ndata = 0
        If (Nqint > 0) Then
            For j = 1 To Nqint
                If (KmouseElem = Kelemq(j)) Then
                    Ndata = Ndata + 1
                End If
            Next
        End If
        If (Ndata > 0) Then
            ReDim KDset(Ndata)
            Ndata = 0
            For j = 1 To Nqint
                If (KmouseElem = Kelemq(j)) Then
                    Ndata = Ndata + 1
                    KDset(Ndata) = j
                End If
            Next
        End If

    End Sub
    '-----------------------------------------------------
    '   画面表示（熱放射境界）
    '----------------------- 88/07/27 --------------------
    Private Sub RDatDisp()
        ' Radiation grid with the same layout as heat transfer: index, three side nodes, then for
        ' step i the coefficient at column 2i+2 and the outside temperature at 2i+3.
        Dim i, n, ja, jp As Integer
        Dim jr, IKdata, Kk As Integer
        Dim Sgh, Shead As String
        Dim Dtx As New DataTable()
        '
        Label1.Text = "熱放射境界の入力"
        Shead = "熱放射係数＝ｽﾃﾌｧﾝﾎﾞﾙﾂﾏﾝ定数×放射率×形状係数"
        Label2.Text = Shead + "　　  ［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺節点1 に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True
        Dtx.MinimumCapacity = Ndata + 1

        '定型部
        Dtx.Columns.Add("番号", GetType(System.String))
        Dtx.Columns.Add("辺節点1", GetType(System.String))
        Dtx.Columns.Add("辺節点2", GetType(System.String))
        Dtx.Columns.Add("辺節点3", GetType(System.String))
        For i = 1 To Nstep
            Sgh = LTrim(Str(i))
            Shead = "放射係数" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
            Shead = "外の温度" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
        Next

        Dim r As DataRow
        'データ入力部
        If (Ndata > 0) Then
            For n = 1 To Ndata
                r = Dtx.NewRow()  ' データを挿入する行を作成する
                ja = KDset(n)
                For jp = 0 To 3
                    If (jp = 0) Then
                        Sgh = Str(ja)
                    Else
                        Sgh = Str(Kprad(ja, jp))
                    End If
                    r(jp) = Sgh
                Next
                For i = 1 To Nstep
                    IKdata = 2 * i + 2
                    r(IKdata) = Str(RadRate(ja, i))
                    r(IKdata + 1) = Str(TempRad(ja, i))
                Next
                Dtx.Rows.Add(r)     '  行を挿入する
            Next
        End If

        '追加の設定用
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        ' The add row carries Nrad+1 and zeros; RDatStore appends it only when side node 1 is
        ' positive.
        ja = Nrad + 1
        For jp = 0 To 3
            If (jp = 0) Then
                Sgh = Str(ja)
            Else
                Sgh = Str(0)
            End If
            r(jp) = Sgh
        Next
        For i = 1 To Nstep
            IKdata = 2 * i + 2
            r(IKdata) = Str(0)
            r(IKdata + 1) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub

    Private Sub RDatDispS()
        ' Batch grid holding a coefficient and temperature pair per step, starting at column 0.
        Dim i As Integer
        Dim Sgh, Shead As String
        Dim Dtx As New DataTable()
        '
        Label1.Text = "熱放射境界の入力"
        Shead = "熱放射係数＝ｽﾃﾌｧﾝﾎﾞﾙﾂﾏﾝ定数×放射率×形状係数"
        Label2.Text = Shead
        Label3.Text = ""
        Label4.Visible = False
        Dtx.MinimumCapacity = 1

        '定型部
        For i = 1 To Nstep
            Sgh = LTrim(Str(i))
            Shead = "放射係数" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
            Shead = "外の温度" & Sgh
            Dtx.Columns.Add(Shead, GetType(System.String))
        Next
        Dim r As DataRow
        'データ入力部
        r = Dtx.NewRow()  ' データを挿入する行を作成する

        For i = 1 To 2 * Nstep
            r(i - 1) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub


    Private Sub RDatStore()
        ' Writes Kprad, RadRate and TempRad back through KDset, appends the add row when its node
        ' 1 is positive, then removes records whose node 1 is negative.
        Dim j, jp, isel, IKdata, i, k As Integer
        Dim jd As Integer
        '

        If (Ndata > 0) Then
            For j = 1 To Ndata
                jd = j - 1
                isel = KDset(j)
                For jp = 1 To 3
                    Kprad(isel, jp) = Val(Dtx.Rows(jd)(jp))
                Next
                For i = 1 To Nstep
                    IKdata = 2 * i + 2
                    RadRate(isel, i) = Val(Dtx.Rows(jd)(IKdata))
                    TempRad(isel, i) = Val(Dtx.Rows(jd)(IKdata + 1))
                Next
            Next
        End If


        Dim Nrad0 As Integer
        ' Column 1 of the add row decides; the new record always goes to Nrad+1.
        Nrad0 = Val(Dtx.Rows(Ndata)(1))
        If (Nrad0 > 0) Then
            Dim Kprad1(,) As Integer
            Dim RadRate1(,) As Single, TempRad1(,) As Single
            ' Copy, reallocate one larger, copy back, because ReDim clears the three arrays.
            ReDim Kprad1(Nrad, 3)
            ReDim RadRate1(Nrad, Nstep), TempRad1(Nrad, Nstep)
            For j = 1 To Nrad
                For k = 1 To 3
                    Kprad1(j, k) = Kprad(j, k)
                Next
                For i = 1 To Nstep
                    RadRate1(j, i) = RadRate(j, i)
                    TempRad1(j, i) = TempRad(j, i)
                Next
            Next
            Dim NN As Integer
            NN = Nrad + 1
            ReDim Kprad(NN, 3)
            ReDim RadRate(NN, Nstep), TempRad(NN, Nstep)
            For j = 1 To Nrad
                For k = 1 To 3
                    Kprad(j, k) = Kprad1(j, k)
                Next
                For i = 1 To Nstep
                    RadRate(j, i) = RadRate1(j, i)
                    TempRad(j, i) = TempRad1(j, i)
                Next
            Next
            For k = 1 To 3
                Kprad(NN, k) = Val(Dtx.Rows(Ndata)(k))
            Next
            For i = 1 To Nstep
                IKdata = 2 * i + 2
                RadRate(NN, i) = Val(Dtx.Rows(Ndata)(IKdata))
                TempRad(NN, i) = Val(Dtx.Rows(Ndata)(IKdata + 1))
            Next
            Nradb = NN
            Nrad = NN
        End If

        '空行の削除
        Dim jre As Integer
        ' Example: Nrad = 3 with record 1 set to -1 keeps records 2 and 3 as the new 1 and 2.
        jre = 0
        For j = 1 To Nrad
            If (Kprad(j, 1) >= 0) Then
                jre = jre + 1
            End If
        Next
        If (jre < Nrad) Then
            Dim Kprad1(,) As Integer
            Dim RadRate1(,) As Single, TempRad1(,) As Single
            ReDim Kprad1(Nrad, 3)
            ReDim RadRate1(Nrad, Nstep), TempRad1(Nrad, Nstep)
            For j = 1 To Nrad
                For k = 1 To 3
                    Kprad1(j, k) = Kprad(j, k)
                Next
                For i = 1 To Nstep
                    RadRate1(j, i) = RadRate(j, i)
                    TempRad1(j, i) = TempRad(j, i)
                Next
            Next
            ReDim Kprad(jre, 3)
            ReDim RadRate(jre, Nstep), TempRad(jre, Nstep)
            jre = 0
            For j = 1 To Nrad
                If (Kprad1(j, 1) >= 0) Then
                    jre = jre + 1
                    For k = 1 To 3
                        Kprad(jre, k) = Kprad1(j, k)
                    Next
                    For i = 1 To Nstep
                        RadRate(jre, i) = RadRate1(j, i)
                        TempRad(jre, i) = TempRad1(j, i)
                    Next
                End If
            Next
            Nradb = jre
            Nrad = jre
        End If
    End Sub

    Private Sub RDatStoreS(kind As Integer)
        ' kind 0 appends one radiation record per selected side, with the batch coefficients in
        ' KK1 and temperatures in KK2, then calls RadDupCheck. Any other kind removes records
        ' matching a selected side.
        Dim jt(3) As Integer
        Dim j, i, isel, IKdata, n, jdn As Integer
        Dim jd, k, Kjudge, NNrad As Integer
        '
        Dim KK1(Nstep), KK2(Nstep) As Single
        If kind = 0 Then
            For i = 1 To Nstep
                ' Step i is read from columns 2*(i-1) and 2*(i-1)+1 of the single batch row.
                IKdata = 2 * (i - 1)
                KK1(i) = Val(Dtx.Rows(0)(IKdata))
                KK2(i) = Val(Dtx.Rows(0)(IKdata + 1))
            Next
            NNrad = Nrad
            For j = 1 To Nelem
                For isel = 1 To 4
                    If (KAppSide(j, isel) > 0) Then
                        NNrad = NNrad + 1
                    End If
                Next
            Next
            Dim Kprad1(,) As Integer
            Dim RadRate1(,) As Single, TempRad1(,) As Single
            ReDim Kprad1(Nrad, 3)
            ReDim RadRate1(Nrad, Nstep), TempRad1(Nrad, Nstep)
            For j = 1 To Nrad
                For k = 1 To 3
                    Kprad1(j, k) = Kprad(j, k)
                Next
                For i = 1 To Nstep
                    RadRate1(j, i) = RadRate(j, i)
                    TempRad1(j, i) = TempRad(j, i)
                Next
            Next
            ReDim Kprad(NNrad, 3)
            ReDim RadRate(NNrad, Nstep), TempRad(NNrad, Nstep)
            For j = 1 To Nrad
                For k = 1 To 3
                    Kprad(j, k) = Kprad1(j, k)
                Next
                For i = 1 To Nstep
                    RadRate(j, i) = RadRate1(j, i)
                    TempRad(j, i) = TempRad1(j, i)
                Next
            Next

            NNrad = Nrad
            For j = 1 To Nelem
                For isel = 1 To 4
                    If (KAppSide(j, isel) > 0) Then
                        NNrad = NNrad + 1
                        ' Side nodes follow the positions 2s-1, 2s, 2s+1 with wrap to 1; side 4
                        ' gives 7, 8, 1.
                        IKdata = 2 * isel - 1
                        Kprad(NNrad, 1) = NNelem(j, IKdata)
                        Kprad(NNrad, 2) = NNelem(j, IKdata + 1)
                        IKdata = IKdata + 2
                        If (IKdata > 8) Then IKdata = 1
                        Kprad(NNrad, 3) = NNelem(j, IKdata)

                        For i = 1 To Nstep
                            RadRate(NNrad, i) = KK1(i)
                            TempRad(NNrad, i) = KK2(i)
                        Next
                    End If
                Next
            Next
            Nradb = NNrad
            Nrad = NNrad

            Dim KK3 As Integer
            Call RadDupCheck(KK3)
            Exit Sub
        End If
        '一括削除
        For j = 1 To Nelem
            For isel = 1 To 4
                If (KAppSide(j, isel) > 0) Then
                    ' The triple is rebuilt the same way so the exact node order stored by kind 0
                    ' is matched.
                    jd = 2 * isel - 1
                    jt(1) = NNelem(j, jd)
                    jd = jd + 1
                    jt(2) = NNelem(j, jd)
                    jd = jd + 1
                    If (jd > 8) Then jd = 1
                    jt(3) = NNelem(j, jd)
                    '一致する部分の消去
                    For n = 1 To Nrad
                        Kjudge = 0
                        For jdn = 1 To 3
                            If (jt(jdn) <> Kprad(n, jdn)) Then
                                Kjudge = 1
                                Exit For
                            End If
                        Next
                        If (Kjudge = 0) Then
                            Kprad(n, 2) = 0
                        End If
                    Next
                End If
            Next
        Next
        '前詰め処理
        NNrad = 0
        ' Records with node 2 still positive are copied forward; Nrad and Nradb become the kept
        ' count.
        For n = 1 To Nrad
            If (Kprad(n, 2) > 0) Then
                NNrad = NNrad + 1
                For jdn = 1 To 3
                    Kprad(NNrad, jdn) = Kprad(n, jdn)
                Next
                For i = 1 To Nstep
                    RadRate(NNrad, i) = RadRate(n, i)
                    TempRad(NNrad, i) = TempRad(n, i)
                Next
            End If
        Next
        Nradb = NNrad
        Nrad = NNrad
    End Sub

    '--------------------------------------------------------------------
    '   画面表示（熱放射グループ）
    '--------------------------------- 1992.12
    Private Sub RGDatDisp()
        ' Radiation-group grid: group number, side slot, three side nodes and emissivity. KDset
        ' and KDset2 from RGsetCheck give the group and slot for each row.
        Dim i, n, nr, jel, jp, kel As Integer
        Dim jr, IKdata, Kk As Integer
        Dim Sgh, Shead As String
        Dim Dtx As New DataTable()
        '

        Label1.Text = "熱放射グループの入力"
        Label2.Text = "［辺の節点順］要素を左側に見る順序"
        Label3.Text = "辺No. に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True
        Dtx.MinimumCapacity = Ndata + 1

        '定型部
        Dtx.Columns.Add("グループNo.", GetType(System.String))
        Dtx.Columns.Add("辺No.", GetType(System.String))
        Dtx.Columns.Add("辺節点1", GetType(System.String))
        Dtx.Columns.Add("辺節点2", GetType(System.String))
        Dtx.Columns.Add("辺節点3", GetType(System.String))
        Dtx.Columns.Add("放射率", GetType(System.String))

        'データ入力部
        Dim r As DataRow
        If (Ndata > 0) Then
            For n = 1 To Ndata
                r = Dtx.NewRow()  ' データを挿入する行を作成する
                jel = KDset(n)
                kel = KDset2(n)
                ' Case Else covers columns 2 to 4 and shows MemRad(group, slot, 1..3).
                For jp = 0 To 5
                    Select Case jp
                        Case 0
                            Sgh = Str(jel)
                        Case 1
                            Sgh = Str(kel)
                        Case 5
                            Sgh = Str(EpsRad(jel, kel))
                        Case Else
                            Sgh = Str(MemRad(jel, kel, jp - 1))
                    End Select
                    r(jp) = Sgh
                Next
                Dtx.Rows.Add(r)     '  行を挿入する
            Next
        End If
        '追加の設定用
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        ' The add row is all zeros. RGdatStore acts on it only when both group and slot are made
        ' positive.
        For jp = 0 To 5
            r(jp) = Str(0)
        Next
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub

    Private Sub RGDatDispS()
        ' Batch grid asking for a group number and one emissivity, applied to every selected side.
        Dim i As Integer
        Dim Sgh, Shead As String
        Dim Dtx As New DataTable()
        '
        Label1.Text = "熱放射グループの入力"
        Label2.Text = "グループNo.は既存か1増加"
        Label3.Text = ""
        Label4.Visible = False
        Dtx.MinimumCapacity = 1

        '定型部
        Dtx.Columns.Add("グループNo.", GetType(System.String))
        Dtx.Columns.Add("放射率", GetType(System.String))
        Dim r As DataRow
        'データ入力部
        r = Dtx.NewRow()  ' データを挿入する行を作成する
        r(0) = Str(0)
        r(1) = Str(0)
        Dtx.Rows.Add(r)     '  行を挿入する

        Me.Dtx = Dtx
        DataGrid1.DataSource = Me.Dtx

    End Sub

    ''' <summary>
    ''' kind 0 adds all selected sides to group nr with one emissivity, creating group NradG+1 when
    ''' nr is one past the last. Any other kind removes matching sides from every group. Both end by
    ''' setting NradGb and calling RadGDupCheck.
    ''' </summary>
    Private Sub RGDatStoreS(kind As Integer)
        '   define radiation gloup
        Dim i, jp, nr, mr, j, nd, jd, jr As Integer
        Dim jt(3) As Integer
        Dim n, jdn As Integer
        Dim Rmat As Single
        Dim KK1 As Integer

        If (kind = 0) Then
            ' Group 0 and any group above NradG+1 are rejected with a message and the form is
            ' closed.
            nr = Val(Dtx.Rows(0)(0))
            If (nr = 0) Then
                MsgBox("グループNo.が入力されていません！", MsgBoxStyle.OkOnly, "入力エラー")
                Me.Close()
                Exit Sub
            ElseIf (nr > NradG + 1) Then
                MsgBox("グループNo.が大き過ぎます！", MsgBoxStyle.OkOnly, "入力エラー")
                Me.Close()
                Exit Sub
            End If
            Rmat = Val(Dtx.Rows(0)(1))

            ' Snapshots every group's sides and emissivities, because the ReDim below clears
            ' MemRad, NumRad and EpsRad.
            Dim NumRadS(NradG) As Integer
            Dim MemRadS(NradG, NumRmax, 3) As Integer
            Dim EpsRadS0(NradG) As Single, EpsRadS(NradG, NumRmax) As Single

            For jp = 1 To NradG
                NumRadS(jp) = NumRad(jp)
                For jr = 1 To NumRad(jp)
                    For mr = 1 To 3
                        MemRadS(jp, jr, mr) = MemRad(jp, jr, mr)
                    Next

                    EpsRadS(jp, jr) = EpsRad(jp, jr)

                Next
            Next
            ' nd counts the selected sides across all elements; each becomes one new member.
            nd = 0
            For j = 1 To Nelem
                For n = 1 To 4
                    If (KAppSide(j, n) > 0) Then nd = nd + 1
                Next
            Next
            Dim jg, NumRn As Integer
            ' Example: NradG = 2 and nr = 3 with 4 sides selected gives jg = 3 and NumRn = 4. With
            ' nr = 1 holding 5 sides, NumRn is 9.
            If (nr <= NradG) Then
                jg = nr
                NumRn = NumRad(nr) + nd
            Else
                jg = NradG + 1
                NumRn = nd
            End If
            ' NumRmax only grows here, so the slot dimension always fits the largest group.
            If (NumRn > NumRmax) Then
                NumRmax = NumRn
            End If
            ' The first dimension keeps every group; the target group jg exceeds NradG only when a
            ' new group is being created.
            ReDim NumRad(Math.Max(jg, NradG)), MemRad(Math.Max(jg, NradG), NumRmax, 3)
            ReDim EpsRad(Math.Max(jg, NradG), NumRmax)


            ' Existing groups are restored from the snapshot before any side is appended.
            For jp = 1 To NradG
                NumRad(jp) = NumRadS(jp)
                For jr = 1 To NumRad(jp)
                    For mr = 1 To 3
                        MemRad(jp, jr, mr) = MemRadS(jp, jr, mr)
                    Next

                    EpsRad(jp, jr) = EpsRadS(jp, jr)

                Next
            Next

            ' nd restarts at the group's current count, or at 0 for a new group, so new sides go
            ' after the existing ones. For a new group, NradG is raised here and equals nr.
            If (nr <= NradG) Then
                nd = NumRad(nr)
            Else
                nd = 0
                NradG = NradG + 1
            End If

            For j = 1 To Nelem
                For n = 1 To 4
                    If (KAppSide(j, n) > 0) Then

                        nd = nd + 1
                        ' Same side-node rule as the other kinds: positions 2n-1, 2n, 2n+1,
                        ' wrapping 9 to 1.
                        jd = 2 * n - 1
                        MemRad(jg, nd, 1) = NNelem(j, jd)
                        MemRad(jg, nd, 2) = NNelem(j, jd + 1)
                        jd = jd + 2
                        If (jd > 8) Then jd = 1
                        MemRad(jg, nd, 3) = NNelem(j, jd)
                        EpsRad(jg, nd) = Rmat
                    End If
                Next
            Next
            ' For a new group nr equals jg, so NumRad of the group just filled is updated in both
            ' cases.
            NumRad(nr) = nd
        Else
            Dim jdv As Integer
            For j = 1 To Nelem
                For n = 1 To 4
                    If (KAppSide(j, n) > 0) Then
                        ' The selected side's triple is compared with every member of every group.
                        ' Each full match has node 2 set to 0, so one side can leave several
                        ' groups.
                        jd = 2 * n - 1
                        jt(1) = NNelem(j, jd)
                        jd = jd + 1
                        jt(2) = NNelem(j, jd)
                        jd = jd + 1
                        If (jd > 8) Then jd = 1
                        jt(3) = NNelem(j, jd)
                        '   !一致する部分の消去
                        For jdv = 1 To NradG
                            For nd = 1 To NumRad(jdv)
                                jdn = 0
                                For mr = 1 To 3
                                    If (jt(mr) <> MemRad(jdv, nd, mr)) Then
                                        jdn = 1
                                        Exit For
                                    End If
                                Next
                                If (jdn = 0) Then
                                    MemRad(jdv, nd, 2) = 0
                                End If
                            Next
                        Next
                    End If
                Next
            Next
            ' Per group, members whose node 2 is not 0 move forward with their emissivity, and
            ' NumRad drops to the kept count. The arrays keep their size.
            For jdv = 1 To NradG
                jdn = 0
                For nd = 1 To NumRad(jdv)
                    If (MemRad(jdv, nd, 2) <> 0) Then
                        jdn = jdn + 1
                        For mr = 1 To 3
                            MemRad(jdv, jdn, mr) = MemRad(jdv, nd, mr)
                        Next
                        EpsRad(jdv, jdn) = EpsRad(jdv, nd)
                    End If
                Next nd
                NumRad(jdv) = jdn
            Next jdv
        End If
        NradGb = NradG
        Call RadGDupCheck(KK1)

    End Sub
    '-----------------------------------------------------------------------
    '   設定データのチェック（熱放射境界）
    '----------------------------------------------------- 1992.12.
    Private Sub RsetCheck()
        ' Selects radiation records whose node 2 equals one of KmouseElem's even-position nodes,
        ' counting first, then filling KDset.
        Dim j, ind As Integer
        Dim k, jk As Integer
        '
        jk = 0
        If (Nrad > 0) Then
            For j = 1 To Nrad
                For k = 2 To 8 Step 2
                    If (NNelem(KmouseElem, k) = Kprad(j, 2)) Then
                        jk = jk + 1
                        Exit For
                    End If
                Next
            Next
        End If
        Ndata = jk
        If (Ndata > 0) Then
            ReDim KDset(Ndata)
            jk = 0
            For j = 1 To Nrad
                For k = 2 To 8 Step 2
                    If (NNelem(KmouseElem, k) = Kprad(j, 2)) Then
                        jk = jk + 1
                        KDset(jk) = j
                        Exit For
                    End If
                Next
            Next
        End If


    End Sub

    '-----------------------------------------------------------------------
    '   set radiation group data
    '----------------------------------------------------- 1992.12.
    Private Sub RGdatStore()
        ' Writes the displayed group members back, handles the add row as a new group or a new
        ' member of an existing group, then removes members marked with node 1 = -1 from every
        ' group.
        Dim i, jp, nr, mr, j, nd As Integer
        Dim jpoint(3), nqq As Integer
        Dim erad As Single
        Dim k, ja, ns As Integer
        Dim n, jb, jq, jr As Integer

        If (Ndata > 0) Then
            ns = Ndata
            For n = 1 To ns
                k = n - 1
                ja = KDset(n)
                jb = KDset2(n)
                ' A negative slot number in column 1 marks that member for removal by setting its
                ' node 1 to -1; the other cells of that row are not read.
                If (CInt(Val(Dtx.Rows(k)(1))) < 0) Then
                    MemRad(ja, jb, 1) = -1
                Else
                    For jp = 1 To 3
                        MemRad(ja, jb, jp) = Val(Dtx.Rows(k)(jp + 1))
                    Next
                    EpsRad(ja, jb) = Val(Dtx.Rows(k)(5))
                End If
            Next
        End If
        'add 23/06/06 start 
        nr = Val(Dtx.Rows(Ndata)(0))
        ' Add row: column 0 is the group, column 1 the slot, columns 2–4 the side nodes, and
        ' column 5 the emissivity.
        j = Val(Dtx.Rows(Ndata)(1))
        For jq = 1 To 3
            jpoint(jq) = Val(Dtx.Rows(Ndata)(jq + 1))
        Next
        erad = Val(Dtx.Rows(Ndata)(5))

        ' Nothing is added unless both the group and the slot number are positive.
        If (nr > 0) And (j > 0) Then
            If (nr > NradG) Then
                ' A new group may only be NradG+1, and its first slot number may only be 1 or 2.
                ' Either rule failing shows a message and skips the final compaction.
                If (nr > NradG + 1) Then
                    MsgBox("熱放射グループのNo.増加は1以下でなければなりません！", MsgBoxStyle.OkOnly, "入力エラー")
                    Exit Sub
                ElseIf (j > 2) Then
                    MsgBox("辺No.の初期設定は2以下でなければなりません！", MsgBoxStyle.OkOnly, "入力エラー")
                    Exit Sub
                End If
                ' jr is the group count before the increment, passed to RGdatAddG.
                jr = NradG
                NradG = NradG + 1
                Call RGdatAddG(jr)
                ' RGdatAddG sizes the side slots to the longest kept group, which may have only one,
                ' so empty sides are appended until the new group holds the two it is given below.
                Do While NumRad(NradG) < 2
                    Call RGdatAddG2(NradG, New Integer(3) {}, 0)
                Loop
                ' The new group is given two members and the typed side goes into slot j. The
                ' other slot keeps whatever the loop above or RGdatAddG left there.
                NumRad(NradG) = 2
                For jq = 1 To 3
                    MemRad(NradG, j, jq) = jpoint(jq)
                Next
                EpsRad(NradG, j) = erad
            Else
                ' The slot number must exceed the group's current count. The side is then placed
                ' at the next slot, nd+1, whatever larger number was typed. For example, with 3
                ' members, 3 is rejected and 7 is stored in slot 4.
                nd = NumRad(nr)
                If (j <= nd) Then
                    MsgBox("グループ" + Str(nr) + " の辺No." + Str(j) + " は既に存在しています！", MsgBoxStyle.OkOnly, "入力エラー")
                    Exit Sub
                End If
                ' When the slot dimension still has room the side is written directly; otherwise
                ' the nodes and emissivity go to RGdatAddG2.
                If (NumRmax > NumRad(nr)) Then
                    NumRad(nr) = nd + 1
                    For jq = 1 To 3
                        MemRad(nr, nd + 1, jq) = jpoint(jq)
                    Next
                    EpsRad(nr, nd + 1) = erad
                Else
                    'add 23/06/06
                    Call RGdatAddG2(nr, jpoint, erad)
                End If
            End If
        End If
        '
        For ja = 1 To NradG
            ' VB evaluates the For bound once, so setting NumRad(ja) inside the loop does not cut
            ' it short. After the last pass NumRad(ja) holds the number of members kept.
            ns = 0
            For j = 1 To NumRad(ja)
                If (MemRad(ja, j, 1) >= 0) Then
                    ns = ns + 1
                    For jp = 1 To 3
                        MemRad(ja, ns, jp) = MemRad(ja, j, jp)
                    Next
                    EpsRad(ja, ns) = EpsRad(ja, j)
                End If
                NumRad(ja) = ns
            Next
        Next
    End Sub
    '-----------------------------------------------------------------------
    '   set radiation group data
    '----------------------------------------------------- 1992.12.
    Private Sub RGsetCheck()
        ' Finds radiation-group members on KmouseElem by matching each member's node 2 with the
        ' element's even-position nodes. KDset and KDset2 record the group and slot so RGDatDisp
        ' and RGdatStore can address MemRad(group, slot).
        Dim j, jk, ind As Integer
        Dim n, k As Integer
        jk = 0
        If (NradG > 0) Then
            For j = 1 To NradG
                For k = 1 To NumRad(j)
                    For n = 2 To 8 Step 2
                        If (NNelem(KmouseElem, n) = MemRad(j, k, 2)) Then
                            jk = jk + 1
                            Exit For
                        End If
                    Next
                Next
            Next
        End If
        Ndata = jk
        If (Ndata > 0) Then
            ReDim KDset(Ndata)
            ReDim KDset2(Ndata)
            jk = 0
            For j = 1 To NradG
                For k = 1 To NumRad(j)
                    For n = 2 To 8 Step 2
                        If (NNelem(KmouseElem, n) = MemRad(j, k, 2)) Then
                            jk = jk + 1
                            KDset(jk) = j
                            KDset2(jk) = k
                            Exit For
                        End If
                    Next
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' OK button. KDrawDatMod = 0 means single-element mode and runs the full store for kind
    ''' KmouseDset. Any other value means batch mode and runs the S variant with kind 0 to append or
    ''' apply. The store must match the display chosen in Load, because it reads Dtx at that layout.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim kh As Integer, j As Integer, jela As Integer
        Dim jl As Integer
        Dim sch As String

        If (KDrawDatMod = 0) Then
            Select Case KmouseDset
                Case 1          '1 EDat(Dset) ' materials
                    Call EDatStore()
                    '
                Case 2          '2 BDat(Dset)! boundary conditions
                    Call BDatStore()
                    '
                Case 3          '3 HDat(Dset)! heat flux
                    Call HDatStore()
                    '
                Case 4          '4 ADat(Dset)! heat transfer
                    Call ADatStore()
                    '
                Case 5          '5 RDat(Dset)! heat radiation
                    Call RDatStore()
                    '
                Case 6          '6 QDat(Dset)! volume generation
                    Call QDatStore()
                    '
                Case 7          '7 RGDat(Dset) radiation group
                    Call RGdatStore()

            End Select
        Else            '88/07/13 start!
            Select Case KmouseDset
                Case 1
                    Call EDatStoreS(kh)
                    ' Only the material store reports failure. Returning here skips the finish
                    ' message and Close so the user can correct the number.
                    If kh < 0 Then
                        Exit Sub
                    End If
                Case 2
                    Call BDatStoreS(0)
                Case 3
                    Call HDatStoreS(0)
                Case 4
                    Call ADatStoreS(0)
                Case 5
                    Call RDatStoreS(0)
                Case 6
                    Call QDatStoreS(0)
                Case 7
                    Call RGDatStoreS(0)
            End Select
        End If

        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")
        ' KmouseDchange = 1 signals that the model data changed; it is set after every completed
        ' store.
        KmouseDchange = 1

        Me.Close()      '88/07/27
    End Sub

    ''' <summary>
    ''' Cancel button. Only the batch material and heat-generation kinds select through KdrawElem,
    ''' so only they need KdrawElem reset from KdrawElemOld; no data arrays are touched.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        '中止ボタン）
        Dim i As Integer
        If KDrawDatMod > 0 Then
            Select Case KmouseDset
                Case 1
                    For i = 1 To Nelem
                        KdrawElem(i) = KdrawElemOld(i)
                    Next
                Case 6
                    For i = 1 To Nelem
                        KdrawElem(i) = KdrawElemOld(i)
                    Next
            End Select
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pairs each kind with its display. In single mode the setCheck method must run first, because
    ''' the display reads the Ndata and KDset it fills. Button3, the bulk delete, is hidden in
    ''' single mode and for batch materials, which have no delete.
    ''' </summary>
    Private Sub Th2DDraw2_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If (KDrawDatMod = 0) Then
            Select Case KmouseDset
                Case 1      ''材料No　1 EDat(Dset)
                    Call EDatDisp()
                Case 2      ''境界条件　2 BDat(Dset)
                    Call BsetCheck()
                    Call BDatDisp()
                Case 3      '熱流束　3 HDat(Dset)
                    Call HsetCheck()
                    Call HDatDisp()
                Case 4      '熱伝達　4 ADat(Dset)
                    Call AsetCheck()
                    Call ADatDisp()
                Case 5      ''熱放射　5 RDat(Dset)
                    Call RsetCheck()
                    Call RDatDisp()
                Case 6      ''6 QDat(Dset)
                    Call QsetCheck()
                    Call QDatDisp()
                Case 7      ''熱放射グループ　7 RGDat(Dset)
                    Call RGsetCheck()
                    Call RGDatDisp()

            End Select
            Button3.Enabled = False
            Button3.Visible = False
        Else
            Select Case KmouseDset
                Case 1
                    Call EDatDispS()
                    Button3.Enabled = False
                    Button3.Visible = False
                Case 2
                    Call BDatDispS()
                Case 3
                    Call HDatDispS()
                Case 4      ''4 ADat(Dset)
                    Call ADatDispS()
                Case 5
                    Call RDatDispS()
                Case 6
                    Call QDatDispS()
                Case 7
                    Call RGDatDispS()
            End Select

        End If

    End Sub

    Private Sub DataGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles DataGrid1.MouseUp
        ' Any mouse release on the grid sets KdataChange to 1, whether or not a cell was actually
        ' edited.
        KdataChange = 1         '88/07/08
    End Sub

    ''' <summary>
    ''' Bulk delete: runs the batch store with kind 1 for kinds 2–7, removing records on the current
    ''' selection. Kind 1 has no case because the button is hidden for it.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Select Case KmouseDset
            Case 2
                Call BDatStoreS(1)
            Case 3
                Call HDatStoreS(1)      ' add 20/02/03
            Case 4
                Call ADatStoreS(1)
            Case 5
                Call RDatStoreS(1)
            Case 6
                Call QDatStoreS(1)
            Case 7
                Call RGDatStoreS(1)
        End Select
        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")
        KmouseDchange = 1
        Me.Close()      '88/07/27
    End Sub

    Private Sub DataGrid1_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles DataGrid1.DataBindingComplete
        ' Columns are fitted after each bind; AllCells in the designer throws under Mono.
        DataGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
