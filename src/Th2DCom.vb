' Keeps the whole model of a 2D heat-conduction finite element program in module-wide arrays, and
' provides the routines that load, save, validate, tidy, renumber and draw it. DfileInputU reads
' every count from the comma-separated data file first, sizes the arrays from those counts, and
' then fills them; DfileOutU writes the same layout back. DataCheck validates the loaded model,
' and the DupCheck routines compact duplicated boundary entries. Drawing shares one mapping state:
' DrawScale sets XYscale and Cfix, XYCalc2 maps model points to pixels, and MouseCalc/MouseCalc2
' invert that mapping for rubber-band selection. Small text files under DirOpen hold the options,
' the last file names and a recent-file list.
Imports System.IO
Imports System.Drawing.Drawing2D

Module Th2DCom
    ''' <summary>
    ''' Koption(1..3), Kscreen and KcomSide are the settings OptFileOut writes and OptFileIn reads
    ''' back, in that order; Koption(0) is not saved.
    ''' </summary>
    Public Kscreen, Koption(3), KindPref, KindPost As Integer
    ''' <summary>
    ''' NNelem(e, 1..8) lists the nodes of element e going round it. Odd positions are corners and
    ''' even positions are mid-side nodes, so side k runs through positions 2k-1, 2k and 2k+1, with
    ''' position 9 wrapping to 1.
    ''' </summary>
    Public NNelem(,) As Integer, KcomSide As Integer
    ''' <summary>
    ''' NumMat(e) is the material number of element e, which DataCheck requires to lie in 1..Nmat.
    ''' </summary>
    Public NumMat() As Integer
    ''' <summary>
    ''' Node coordinates, indexed 1..Npoint; index 0 is unused.
    ''' </summary>
    Public X() As Single, Y() As Single
    ''' <summary>
    ''' Entity counts that size every array. DataCheck accepts only Ntype 2 or 4; Ntype 4 pins the
    ''' drawn x range at 0 and labels the coordinates R and Z in the saved file.
    ''' </summary>
    Public Ntype, Npoint, Nelem, Nbound, Nmat, Nstep As Integer
    ''' <summary>
    ''' The two corners of the rubber-band rectangle, indices 1 and 2. They hold pixels while being
    ''' dragged (DrawFocusRect) and model coordinates after MouseCalc2 converts them for the search
    ''' routines.
    ''' </summary>
    Public Xmouse() As Single, Ymouse() As Single
    ''' <summary>
    ''' Nrest(b) is the node held at a fixed temperature, and TempFix(b, s) is its temperature in
    ''' step s.
    ''' </summary>
    Public Nrest() As Integer, TempFix(,) As Single
    Public TempInit() As Single
    Public Ngaus, InitData As Integer
    Public InitCond As Integer
    Public KindBatch As Integer
    Public Cr As String
    Public KStage As Integer
    Public DtempMax As Single
    ''' <summary>
    ''' Step end times, read and saved only when Nstep is above 1; DataCheck requires each to be
    ''' positive.
    ''' </summary>
    Public TimeStep() As Single
    Public EpsRad(,) As Single 'Ver.3.34
    Public TimeNew, Dtime, DtimeInit As Single 'Ver.3.35
    ''' <summary>
    ''' Each boundary side is three nodes in element order (corner, mid-side node, next corner), as
    ''' SideSearch matches them. Row i of Kpflux, Kpamb and Kprad pairs with row i of Pnorm,
    ''' Alpha/TempAmb and RadRate/TempRad, which hold one column per step.
    ''' </summary>
    Public Kpflux(,) As Integer, Kpamb(,) As Integer, Kprad(,) As Integer
    Public Pnorm(,) As Single, Alpha(,) As Single, TempAmb(,) As Single
    Public RadRate(,) As Single, TempRad(,) As Single
    ''' <summary>
    ''' NMdiv(m) is the number of property segments of material m; NMdivMax is the largest, and it
    ''' sizes the second index of Cspec, Rlamda and TempMat.
    ''' </summary>
    Public NMdiv() As Integer : Public NMdivMax As Integer
    Public Rou() As Single
    ''' <summary>
    ''' Per material and segment: specific heat, conductivity and the segment's upper temperature,
    ''' which DataCheck requires to rise from one segment to the next.
    ''' </summary>
    Public Cspec(,) As Single, Rlamda(,) As Single, TempMat(,) As Single
    ''' <summary>
    ''' Kelemq(q) is the element receiving internal heat Qint(q, s) in step s.
    ''' </summary>
    Public Kelemq() As Integer, Nflux, Namb, Nrad, Nqint As Integer
    Public Qint(,) As Single
    Public InOut As Integer, Ncycle, Idcycle As Integer
    Public TimeMax, VdispMax, VdispMin, Tu() As Single, Fy As String
    Public Fm As String, DirOpen As String
    Public Mstat, Ntime, Ndel, Mprop, Nvar As Integer
    Public NradG As Integer, SigmaG As Single 'Ver.3.34
    ''' <summary>
    ''' Radiation groups: group g holds NumRad(g) sides, and side j has nodes MemRad(g, j, 1..3) and
    ''' emissivity EpsRad(g, j). NumRmax, the largest NumRad, sizes the middle index.
    ''' </summary>
    Public NumRad() As Integer, MemRad(,,) As Integer, NumRmax As Integer
    ''' <summary>
    ''' Copies of the boundary counts, which the DupCheck routines set together with the live counts
    ''' after compaction.
    ''' </summary>
    Public Nambb, Nboundb, Nfluxb, NradGb, Nradb, Nqintb As Integer
    Public NPgraph, KPgraph(20) As Integer
    Public CalcRes, Fadd, Fgraph, Title As String
    Public KE1, KE2, KnumSize As Integer
    ''' <summary>
    ''' Kaxis = 1 turns the view so that model x runs down the screen and model y runs across it.
    ''' </summary>
    Public Kaxis, Kcycle As Integer
    Public XaxisMin, XaxisMax, YaxisMin, YaxisMax As Single
    Public Xlower, Ylower As Single, Xupper, Yupper As Single
    ''' <summary>
    ''' XYscale is pixels per model unit and Cfix is the vertical-to-horizontal dpi ratio; DrawScale
    ''' sets both, and XYCalc2 and the mouse conversions use them.
    ''' </summary>
    Public XYscale, Cfix As Single
    ''' <summary>
    ''' KdrawElem(e) &gt; 0 marks an element as drawn or selected; KEInside(e, k) = 1 marks side k
    ''' of e as shared with another drawn element.
    ''' </summary>
    Public KdrawElem() As Integer, KEInside(,) As Integer
    ''' <summary>
    ''' Selection results: KAppPoint(p) = 1 for a node inside the rubber band, and KAppSide(e, k) =
    ''' 1 for an outer side wholly inside it.
    ''' </summary>
    Public KAppPoint() As Integer, KAppSide(,) As Integer
    ''' <summary>
    ''' New node numbers from PnumImproveNew, indexed by old node number.
    ''' </summary>
    Public Kcomp() As Integer
    ''' <summary>
    ''' Vertex buffer for PaintExe, positions 1..8, in pixels.
    ''' </summary>
    Public Xdraw(8), Ydraw(8) As Single
    Public KdataChange, KfileOK As Integer
    Public Const Pai As Single = 3.141593, Dpai As Single = 6.283185
    ''' <summary>
    ''' Start time, set by TimCal(0) and measured from by TimCal(1).
    ''' </summary>
    Public Timst As DateTime
    Public Nall, Ndim As Integer
    Public PosGaus(3), WeightG(3), XE(8), YE(8) As Single
    Public Kdel() As Integer, KnewUFileB As Integer
    ''' <summary>
    ''' Recent-file list: slot 0 takes a new name, and slots 1..6 hold the list in most-recent-first
    ''' order.
    ''' </summary>
    Public UFileB(6) As String
    Public RateDumy, Rlenmax As Single
    Public KmouseDchange, KmouseDset, KdumyStart, Kstep As Integer
    Public Kindex, Kfile, KmatDumy As Integer
    Public Kfinish, Ktime As Integer
    Public Kcolorfill As Integer
    Public KcontourPoint, KDrawDatMod, KmouseElem, KmousePoint, KnumSb As Integer
    Public NDisp, Nline As Integer
    Public KdrawElemOld(), NPrefer() As Integer

#Region "関数一覧"
    ''' <summary>
    ''' Joins messages abuf(1..num), each ending in a line break, into one message box. A positive
    ''' kind appends the note that checking stopped early, so DataCheck passes 1 when it quits at
    ''' ten errors or on a bad node number, and 0 at the normal end.
    ''' </summary>
    Private Sub ErrorDisp(ByVal kind As Integer, ByVal num As Integer, ByRef abuf() As String)
        Dim aa As String, msg As String
        msg = vbCrLf
        aa = ""
        For i = 1 To num
            aa = aa & abuf(i) & msg
        Next
        If kind > 0 Then aa = aa & "データチェックを打切りました！！"
        MsgBox(aa, MsgBoxStyle.OkOnly, "データエラー")
    End Sub

    ''' <summary>
    ''' Checks the loaded model and collects error texts in abuf(1..10), returning their count in
    ''' num. From the element pass on, reaching ten shows the batch and returns, which keeps abuf
    ''' within its eleven slots; the six count checks before that cannot reach ten. Counts are
    ''' checked first, then element references, then everything that indexes by node number. With
    ''' kdisp = 1, a clean model also gets a confirmation box.
    ''' </summary>
    Sub DataCheck(ByVal kdisp As Integer, ByRef num As Integer)
        Dim aa, msg As String, abuf(10) As String
        Dim i, j, k, im, ip, [is], b1, b3, b8, a1, a3, a8, c3 As Integer
        Dim ic, ia, jb, nx, nc, ke, jst, kover As Integer
        Dim kcbuf() As Integer, kside(,) As Integer, db, dx, dy As Single
        ' msg is the shared sentence ending for the messages that quote a bad value.
        msg = "になっています！" : num = 0
        If Ntype <> 2 And Ntype <> 4 Then
            num = num + 1
            aa = "Error" & LTrim(Str(num))
            abuf(num) = aa & "  問題のタイプの番号が間違っています！"
        End If
        ' Eight nodes is the least that one 8-node element can use.
        If Npoint < 8 Then
            num = num + 1
            aa = "Error" & LTrim(Str(num))
            abuf(num) = aa & "  節点数が不足です！"
        End If
        If Nelem < 1 Then
            num = num + 1
            aa = "Error" & LTrim(Str(num))
            abuf(num) = aa & "  要素数が" & Str(Nelem) & msg
        End If
        If Nmat < 1 Then
            num = num + 1
            aa = "Error" & LTrim(Str(num))
            abuf(num) = aa & "  材料データ数が" & Str(Nmat) & msg
        End If
        If Nstep < 1 Then
            num = num + 1
            aa = "Error" & LTrim(Str(num))
            abuf(num) = aa & "  時間ステップ数が" & Str(Nstep) & msg
        End If
        ' At least one kind of boundary condition must be present; any one suffices.
        If Nbound < 1 And Nflux < 1 And Namb < 1 And Nrad < 1 And Nqint < 1 Then
            num = num + 1
            aa = "Error" & LTrim(Str(num))
            abuf(num) = aa & "  境界条件が設定されていません！"
        End If
        ' Material and node references are range-checked here. A node number out of range stops the
        ' check below, before the later passes use node numbers as indices.
        For i = 1 To Nelem '##### Ver.3.4Add ######
            im = NumMat(i)
            If im < 1 Or im > Nmat Then
                num = num + 1
                aa = "Error" & LTrim(Str(num))
                aa = aa & "  要素番号" & Str(i) & "で"
                abuf(num) = aa & " 材料番号が" & Str(im) & msg
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
            For j = 1 To 8
                ip = NNelem(i, j)
                If ip < 1 Or ip > Npoint Then
                    num = num + 1 : kover = 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  要素番号" & Str(i) & "の"
                    aa = aa & " 節点番号" & Str(ip)
                    abuf(num) = aa & "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
                ' Each later position is compared with position j, so each repeated pair is
                ' reported once; a node appearing three times gives three messages (pairs 1-2, 1-3
                ' and 2-3).
                If j < 8 Then
                    For [is] = j + 1 To 8
                        ic = NNelem(i, [is])
                        If ip = ic Then
                            num = num + 1
                            aa = "Error" & LTrim(Str(num))
                            aa = aa & "  要素番号" & Str(i) & "で"
                            abuf(num) = aa & " ２つの節点番号が" & Str(ip) & msg
                            If num = 10 Then
                                ErrorDisp(1, num, abuf)
                                Exit Sub
                            End If
                        End If
                    Next
                End If
            Next
        Next
        ' Reached only when no batch of ten was shown; the messages so far go out with the
        ' early-stop note.
        If kover > 0 Then
            ErrorDisp(1, num, abuf)
            Exit Sub
        End If
        ' Compares every pair of nodes, so the cost grows with the square of Npoint. Single values
        ' must match exactly, so nodes that differ by any rounding amount are not reported.
        For i = 1 To Npoint - 1 'Ver.2.08
            For j = i + 1 To Npoint
                dx = X(i) - X(j) : dy = Y(i) - Y(j)
                If dx = 0 And dy = 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  節点番号" & Str(i) & "、" & Str(j) & "が"
                    abuf(num) = aa & " 同じ座標位置" & msg
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        Next
        ' kcbuf(p) becomes 1 for every node that some element uses; nodes left at 0 are reported
        ' as unused.
        ReDim kcbuf(Npoint)
        For i = 1 To Nelem
            For j = 1 To 8
                kcbuf(NNelem(i, j)) = 1
            Next
        Next
        For [is] = 1 To Npoint
            If kcbuf([is]) = 0 Then
                num = num + 1
                aa = "Error" & LTrim(Str(num))
                abuf(num) = aa & "  節点番号" & Str([is]) & "が使われていません！"
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
        Next
        ' ReDim clears the marks. Corner positions 1, 3, 5 and 7 are marked first; then any
        ' mid-side position 2, 4, 6 or 8 holding a marked node is reported, once per such
        ' occurrence.
        ReDim kcbuf(Npoint)
        For i = 1 To Nelem
            For j = 1 To 7 Step 2
                nx = NNelem(i, j)
                If kcbuf(nx) = 0 Then
                    kcbuf(nx) = 1
                End If
            Next
        Next
        For i = 1 To Nelem
            For j = 2 To 8 Step 2
                nx = NNelem(i, j)
                If kcbuf(nx) > 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    abuf(num) = aa & "  節点番号" & Str(nx) & "が頂点と中間節点に使われています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        Next
        If Nbound > 0 Then
            For [is] = 1 To Nbound
                ip = Nrest([is])
                If ip < 1 Or ip > Npoint Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  温度固定節点の固定番号" & Str([is]) & "の"
                    abuf(num) = aa & " 節点番号" & Str(ip) & "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Per material: a segment count of at least 1 and a positive density, and for each segment
        ' a positive specific heat and conductivity, with an upper temperature above the previous
        ' segment's. For example, upper temperatures 100, 200, 200 report segment 3. A count below
        ' 1 skips the segment loop.
        For im = 1 To Nmat
            j = NMdiv(im)
            If j < 1 Then
                num = num + 1
                aa = "Error" & LTrim(Str(num))
                aa = aa & "  材料番号" & Str(im) & "で"
                abuf(num) = aa & " 物性区分数が" & Str(j) & msg
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
            If Rou(im) <= 0 Then
                num = num + 1
                aa = "Error" & LTrim(Str(num))
                aa = aa & "  材料番号" & Str(im) & "で"
                abuf(num) = aa & " 密度が" & Str(Rou(im)) & msg
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
            For ic = 1 To j
                db = Cspec(im, ic)
                If db <= 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  材料番号" & Str(im) & "の区分" & Str(ic) & "で"
                    abuf(num) = aa & " 比熱が" & Str(db) & msg
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
                db = Rlamda(im, ic)
                If db <= 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  材料番号" & Str(im) & "の区分" & Str(ic) & "で"
                    abuf(num) = aa & " 熱伝導率が" & Str(db) & msg
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
                If ic > 1 Then
                    db = TempMat(im, ic) - TempMat(im, ic - 1)
                    If db <= 0 Then
                        num = num + 1
                        aa = "Error" & LTrim(Str(num))
                        aa = aa & "  材料番号" & Str(im) & "の区分" & Str(ic) & "で"
                        abuf(num) = aa & " 上限温度が上がっていません！"
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If
                End If
            Next
        Next
        ' Step times exist only when there is more than one step, matching the file layout.
        If Nstep > 1 Then
            For [is] = 1 To Nstep 'Ver.3.35
                If TimeStep([is]) <= 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  ステップ番号" & Str([is]) & "の"
                    abuf(num) = aa & " 時間が" & Str(TimeStep([is])) & msg
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' kside(e, j) = 1 marks the edge segment ending at position j of element e as shared with
        ' another element. For each element pair, the loop walks consecutive node pairs round both
        ' elements, starting with (position 8, position 1), and NumCheck matches a pair in either
        ' order. If element A has nodes 10 and 11 at positions 1 and 2, and element B has 11 and
        ' 10 at positions 5 and 6, then kside(A, 2) and kside(B, 6) are set. The cost grows with
        ' the square of Nelem.
        ReDim kside(Nelem, 8)
        For ia = 1 To Nelem
            a8 = NNelem(ia, 8)
            For j = 1 To 8
                a1 = NNelem(ia, j)
                For jb = ia + 1 To Nelem
                    b8 = NNelem(jb, 8)
                    For k = 1 To 8
                        b1 = NNelem(jb, k)
                        NumCheck(ic, a8, a1, b8, b1)
                        If ic = 1 Then
                            kside(ia, j) = 1 : kside(jb, k) = 1
                        End If
                        ' b8 and a8 carry the previous node, so the next pass forms the next
                        ' segment.
                        b8 = b1
                    Next
                Next
                a8 = a1
            Next
        Next
        ' A flux side must have three distinct in-range nodes, must match an element side in the
        ' order corner, mid-side, next corner, and must not be shared. SideSearch returns the
        ' mid-side position, whose kside entry marks the corner-to-mid segment.
        If Nflux > 0 Then
            For i = 1 To Nflux
                For j = 1 To 3
                    ip = Kpflux(i, j)
                    If ip < 1 Or ip > Npoint Then
                        num = num + 1
                        aa = "Error" & LTrim(Str(num))
                        aa = aa & "  熱流束境界の番号" & Str(i) & "の"
                        abuf(num) = aa & " 節点番号" & Str(ip) & "は定義されていません！"
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If
                    If j < 3 Then
                        For [is] = j + 1 To 3
                            ic = Kpflux(i, [is])
                            If ip = ic Then
                                num = num + 1
                                aa = "Error" & LTrim(Str(num))
                                aa = aa & "  熱流束境界の番号" & Str(i) & "で"
                                abuf(num) = aa & " 節点番号" & Str(ip) & "が重複しています！"
                                If num = 10 Then
                                    ErrorDisp(1, num, abuf)
                                    Exit Sub
                                End If
                            End If
                        Next
                    End If
                Next
                a3 = Kpflux(i, 1) : b3 = Kpflux(i, 2) : c3 = Kpflux(i, 3)
                SideSearch(ke, jst, a3, b3, c3)
                If ke = 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  熱流束境界の番号" & Str(i) & "で"
                    abuf(num) = aa & " 辺の指定が間違っています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                ElseIf kside(ke, jst) = 1 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  熱流束境界の番号" & Str(i) & "で"
                    abuf(num) = aa & " 内部辺が指定されています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Convection sides get the same three checks as flux sides.
        If Namb > 0 Then
            For i = 1 To Namb
                For j = 1 To 3
                    ip = Kpamb(i, j)
                    If ip < 1 Or ip > Npoint Then
                        num = num + 1
                        aa = "Error" & LTrim(Str(num))
                        aa = aa & "  熱伝達データの番号" & Str(i) & "の"
                        abuf(num) = aa & " 節点番号" & Str(ip) & "は定義されていません！"
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If
                    If j < 3 Then
                        For [is] = j + 1 To 3
                            ic = Kpamb(i, [is])
                            If ip = ic Then
                                num = num + 1
                                aa = "Error" & LTrim(Str(num))
                                aa = aa & "  熱伝達データの番号" & Str(i) & "で"
                                abuf(num) = aa & " 節点番号" & Str(ip) & "が重複しています！"
                                If num = 10 Then
                                    ErrorDisp(1, num, abuf)
                                    Exit Sub
                                End If
                            End If
                        Next
                    End If
                Next
                a3 = Kpamb(i, 1) : b3 = Kpamb(i, 2) : c3 = Kpamb(i, 3)
                SideSearch(ke, jst, a3, b3, c3)
                If ke = 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  熱伝達データの番号" & Str(i) & "で"
                    abuf(num) = aa & " 辺の指定が間違っています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                ElseIf kside(ke, jst) = 1 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  熱伝達データの番号" & Str(i) & "で"
                    abuf(num) = aa & " 内部辺が指定されています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Radiation sides get the same three checks as flux sides.
        If Nrad > 0 Then
            For i = 1 To Nrad
                For j = 1 To 3
                    ip = Kprad(i, j)
                    If ip < 1 Or ip > Npoint Then
                        num = num + 1
                        aa = "Error" & LTrim(Str(num))
                        aa = aa & "  熱放射データの番号" & Str(i) & "の"
                        abuf(num) = aa & " 節点番号" & Str(ip) & "は定義されていません！"
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If
                    If j < 3 Then
                        For [is] = j + 1 To 3
                            ic = Kprad(i, [is])
                            If ip = ic Then
                                num = num + 1
                                aa = "Error" & LTrim(Str(num))
                                aa = aa & "  熱放射データの番号" & Str(i) & "で"
                                abuf(num) = aa & " 節点番号" & Str(ip) & "が重複しています！"
                                If num = 10 Then
                                    ErrorDisp(1, num, abuf)
                                    Exit Sub
                                End If
                            End If
                        Next
                    End If
                Next
                a3 = Kprad(i, 1) : b3 = Kprad(i, 2) : c3 = Kprad(i, 3)
                SideSearch(ke, jst, a3, b3, c3)
                If ke = 0 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  熱放射データの番号" & Str(i) & "で"
                    abuf(num) = aa & " 辺の指定が間違っています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                ElseIf kside(ke, jst) = 1 Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  熱放射データの番号" & Str(i) & "で"
                    abuf(num) = aa & " 内部辺が指定されています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Only the element number is range-checked for internal heat entries.
        If Nqint > 0 Then
            For i = 1 To Nqint
                im = Kelemq(i)
                If im < 1 Or im > Nelem Then
                    num = num + 1
                    aa = "Error" & LTrim(Str(num))
                    aa = aa & "  内部発熱の番号" & Str(i) & "で"
                    abuf(num) = aa & " 要素番号が" & Str(im) & msg
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Radiation-group sides must match an outer element side; duplicates within a group are
        ' found by comparing their mid-side nodes only.
        If NradG > 0 Then 'Ver.3.34 
            For i = 1 To NradG
                nc = NumRad(i)
                For j = 1 To nc
                    a3 = MemRad(i, j, 1) : b3 = MemRad(i, j, 2) : c3 = MemRad(i, j, 3)
                    SideSearch(ke, jst, a3, b3, c3)
                    If ke = 0 Then
                        num = num + 1
                        aa = "Error" & LTrim(Str(num))
                        aa = aa & "  熱放射グループ" & Str(i) & "の辺No." & Str(j) & "で"
                        abuf(num) = aa & " 節点が間違っています！"
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    ElseIf kside(ke, jst) = 1 Then
                        num = num + 1
                        aa = "Error" & LTrim(Str(num))
                        aa = aa & "  熱放射グループ" & Str(i) & "の辺No." & Str(j) & "で"
                        abuf(num) = aa & " 内部辺が指定されています！"
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If
                Next
                For j = 1 To NumRad(i) - 1
                    b3 = MemRad(i, j, 2)
                    For k = j + 1 To NumRad(i)
                        If b3 = MemRad(i, k, 2) Then
                            num = num + 1
                            aa = "Error" & LTrim(Str(num))
                            aa = aa & "  熱放射グループ" & Str(i) & "の辺No." & Str(j) & "と"
                            abuf(num) = aa & " 辺No." & Str(k) & "が重複しています！"
                            If num = 10 Then
                                ErrorDisp(1, num, abuf)
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' num = 0 means nothing was found; otherwise the collected messages are shown without the
        ' early-stop note.
        If num = 0 Then
            If kdisp = 1 Then
                aa = "データのエラーチェックが終了しました！"
                MsgBox(aa, MsgBoxStyle.OkOnly, "データＯＫ")
            End If
        Else
            ErrorDisp(0, num, abuf)
        End If

    End Sub

    ''' <summary>
    ''' Narrows KdrawElem to the drawn elements whose eight nodes all lie inside the rubber band (in
    ''' model coordinates), and returns the lowest and highest selected element in k1 and k2. x must
    ''' lie between Xmouse(1) and Xmouse(2). With Kaxis = 0, y must lie between Ymouse(2) and
    ''' Ymouse(1); with Kaxis = 1, between Ymouse(1) and Ymouse(2). When nothing is selected, k1 = 0
    ''' and the flags saved in leb1 are restored, so an empty drag leaves the view unchanged.
    ''' </summary>
    Sub ElemSearch2(ByRef k1 As Integer, ByRef k2 As Integer)
        Dim i, j, n3, kmin, kmax As Integer
        Dim nx, ny, nx2, ny2 As Single
        Dim leb1(), ip As Integer
        ReDim leb1(Nelem)
        ip = 0
        For i = 1 To Nelem
            leb1(i) = KdrawElem(i)
            If KdrawElem(i) > 0 Then
                For j = 1 To 8
                    n3 = NNelem(i, j)
                    nx = X(n3) - Xmouse(1) : nx2 = X(n3) - Xmouse(2)
                    If nx >= 0 And nx2 <= 0 Then
                        If Kaxis = 0 Then
                            ny = Y(n3) - Ymouse(2) : ny2 = Y(n3) - Ymouse(1)
                        Else
                            ny = Y(n3) - Ymouse(1) : ny2 = Y(n3) - Ymouse(2)
                        End If
                        If ny >= 0 And ny2 <= 0 Then
                            ' Position 8 is reached only when the first seven nodes passed, since
                            ' a failing node exits the loop.
                            If j = 8 Then
                                KdrawElem(i) = 1
                                If ip = 0 Then
                                    ip = 1 : kmin = i : kmax = i
                                Else
                                    If i < kmin Then
                                        kmin = i
                                    ElseIf i > kmax Then
                                        kmax = i
                                    End If
                                End If
                            End If
                        Else
                            KdrawElem(i) = 0 : Exit For
                        End If
                    Else
                        KdrawElem(i) = 0 : Exit For
                    End If
                Next
            End If
        Next
        k1 = kmin : k2 = kmax
        If k1 = 0 Then
            For i = 1 To Nelem
                KdrawElem(i) = leb1(i)
            Next
        End If
    End Sub
    'Ver.2.05 Ver.3.35
    Sub ElemSearch3(ByVal k1 As Integer, ByVal k2 As Integer, ByRef nb As Integer)
        Dim i, j, k, n3, n1, n2 As Integer
        Dim nx, ny, nx2, ny2 As Single
        Dim leb(3) As Integer
        nb = 0
        ' Every element's flags are cleared, not only those in k1..k2, so sides outside the range
        ' end up unflagged.
        For i = 1 To Nelem
            For k = 1 To 4
                KAppSide(i, k) = 0
            Next
        Next
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For k = 1 To 4
                    If KEInside(i, k) = 0 Then
                        ' Side k uses positions 2k-1, 2k and 2k+1; for k = 4 that is 7, 8 and,
                        ' after wrapping, 1.
                        n1 = 2 * k - 1 'Ver.4.18
                        leb(1) = NNelem(i, n1) : leb(2) = NNelem(i, n1 + 1)
                        n2 = n1 + 2 : If n2 > 8 Then n2 = 1
                        leb(3) = NNelem(i, n2) 'Ver.4.18
                        For j = 1 To 3 'Ver.4.18
                            n3 = leb(j)
                            nx = X(n3) - Xmouse(1) : nx2 = X(n3) - Xmouse(2)
                            If nx >= 0 And nx2 <= 0 Then
                                If Kaxis = 0 Then
                                    ny = Y(n3) - Ymouse(2) : ny2 = Y(n3) - Ymouse(1)
                                Else
                                    ny = Y(n3) - Ymouse(1) : ny2 = Y(n3) - Ymouse(2)
                                End If
                                If ny >= 0 And ny2 <= 0 Then
                                    If j = 3 Then
                                        KAppSide(i, k) = 1 : nb = nb + 1
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds KEInside by comparing the mid-side nodes (positions 2, 4, 6 and 8) of every pair of
    ''' drawn elements. A shared mid-side node means a shared side, so both elements' sides are
    ''' marked. Elements that are not drawn are left out, so a side bordering only hidden elements
    ''' counts as outer and is drawn as outline.
    ''' </summary>
    Sub OutSideCheck()
        Dim i, j, k, kk, n1, n2 As Integer
        ReDim KEInside(Nelem, 4)
        For i = 1 To Nelem - 1
            If KdrawElem(i) > 0 Then
                For j = 1 To 4
                    n1 = NNelem(i, 2 * j)
                    For k = i + 1 To Nelem 'Ver.2.09
                        If KdrawElem(k) > 0 Then
                            For kk = 1 To 4
                                n2 = NNelem(k, 2 * kk)
                                If n1 = n2 Then
                                    KEInside(i, j) = 1 : KEInside(k, kk) = 1
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Flags every node inside the rubber band in KAppPoint and counts them in nb, whether or not a
    ''' drawn element uses it; KAppPoint must hold at least Npoint + 1 entries.
    ''' </summary>
    Sub PointSearch(ByRef nb As Integer)
        Dim i, n3 As Integer
        Dim nx, ny, nx2, ny2 As Single
        nb = 0
        For i = 1 To Npoint
            KAppPoint(i) = 0
            n3 = i
            nx = X(n3) - Xmouse(1) : nx2 = X(n3) - Xmouse(2)
            If nx >= 0 And nx2 <= 0 Then
                If Kaxis = 0 Then
                    ny = Y(n3) - Ymouse(2) : ny2 = Y(n3) - Ymouse(1)
                Else
                    ny = Y(n3) - Ymouse(1) : ny2 = Y(n3) - Ymouse(2)
                End If
                If ny >= 0 And ny2 <= 0 Then
                    KAppPoint(i) = 1 : nb = nb + 1 '##### Ver.2.04 2023/03/03#####
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Running minimum and maximum: ic = 0 seeds both with b1 and sets ic to 1, and later calls
    ''' widen the range, so values 5, 3, 8 give 3 and 8. Sharing ic across calls is what lets
    ''' CondTempCheck merge several arrays into one range.
    ''' </summary>
    Sub TempComp(ByRef ic As Integer, ByVal b1 As Single, ByRef tempcmax As Single, ByRef tempcmin As Single)
        If ic = 0 Then
            tempcmax = b1
            tempcmin = b1
            ic = 1
        Else
            If b1 < tempcmin Then
                tempcmin = b1
            ElseIf b1 > tempcmax Then
                tempcmax = b1
            End If
        End If
    End Sub

    ''' <summary>
    ''' ktim &lt;= 0 records the start time; ktim &gt; 0 formats the whole seconds elapsed since
    ''' then. For 3725 s: h = 1, leaving 125; m = 2; s = 5. The result is " 1h 2min 5s", since Str
    ''' puts a space before each non-negative number.
    ''' </summary>
    Sub TimCal(ByVal ktim As Integer, ByRef timn As String)
        Dim nowtime As DateTime
        Dim h, m, s As Single
        nowtime = Now
        If ktim > 0 Then
            s = DateDiff(DateInterval.Second, Timst, nowtime)
            h = Int(s / 3600) : s = s - h * 3600
            m = Int(s / 60) : s = Int(s - m * 60)
            timn = Str(h) & "h" & Str(m) & "min" & Str(s) & "s"
        Else
            Timst = nowtime
        End If
    End Sub
    ' Aug. 2017 add 
    Sub Elem2DPrep()
        Dim i As Integer
        Dim xmax, ymax, temp As Single
        ReDim KdrawElem(Nelem)
        KE1 = 1 : KE2 = Nelem : KnumSize = 8 'Ver.2.07
        For i = KE1 To KE2
            KdrawElem(i) = 1
        Next
        temp = 1.2
        ' Kaxis enters AxisCheck as 0, so for Ntype 4 the x extent starts at 0.
        Kaxis = 0 'Ver.2.07
        AxisCheck(Kaxis, 1, Nelem, temp, XaxisMin, xmax, YaxisMin, ymax) 'Ver.2.08
        Call OutSideCheck()
    End Sub
    ''' <summary>
    ''' Converts both rubber-band corners from pixels to model coordinates in place, inverting
    ''' XYCalc2 for the current Kaxis and Cfix. Run it once, before the search routines and after
    ''' DrawFocusRect, which still needs pixels.
    ''' </summary>
    Sub MouseCalc2() 'Ver.3.36
        Dim xa, ya, xb, yb As Single
        For i = 1 To 2
            xa = Xmouse(i) : ya = Ymouse(i)
            If Cfix < 1 Then
                If Kaxis = 0 Then
                    xb = (xa - Xlower) / XYscale + XaxisMin
                    yb = (Yupper - ya) / XYscale / Cfix + YaxisMin
                Else
                    xb = (ya - Ylower) / XYscale / Cfix + XaxisMin
                    yb = (xa - Xlower) / XYscale + YaxisMin
                End If
            Else
                If Kaxis = 0 Then
                    xb = Cfix * (xa - Xlower) / XYscale + XaxisMin
                    yb = (Yupper - ya) / XYscale + YaxisMin
                Else
                    xb = (ya - Ylower) / XYscale + XaxisMin
                    yb = Cfix * (xa - Xlower) / XYscale + YaxisMin
                End If
            End If
            Xmouse(i) = xb : Ymouse(i) = yb
        Next
    End Sub

    ''' <summary>
    ''' Finds the node nearest to model point (xb, yb) among the nodes of drawn elements k1..k2,
    ''' comparing squared distances; leb stops a node shared by several elements from being measured
    ''' twice. kp stays 0 if no element qualifies, and the first node measured seeds dmin.
    ''' </summary>
    Sub MousePointSearch(ByVal k1 As Integer, ByVal k2 As Integer, ByRef kp As Integer, ByVal xb As Single, ByVal yb As Single)
        Dim i, n3, j As Integer
        Dim dmin, dx, dy, dist2 As Single
        Dim leb() As Integer
        ReDim leb(Npoint)
        kp = 0
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For j = 1 To 8
                    n3 = NNelem(i, j)
                    If leb(n3) = 0 Then
                        leb(n3) = 1
                        dx = X(n3) - xb : dy = Y(n3) - yb
                        dist2 = dx * dx + dy * dy
                        If kp = 0 Or dist2 < dmin Then
                            kp = n3 : dmin = dist2
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives every node a new number from its rank along x (kind 1) or y (kind 2), with ties broken
    ''' by the other coordinate, so kcbuf(old) = new. For nodes 1, 2, 3 at x 5, 2, 2 and y 0, 4, 1,
    ''' the tie at x = 2 is settled by y, giving the order 3, 2, 1; so kcbuf(3) = 1, kcbuf(2) = 2
    ''' and kcbuf(1) = 3. A kind other than 1 or 2 leaves the work arrays empty.
    ''' </summary>
    Sub ShellSort2(ByVal kind As Integer, ByRef kcbuf() As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single)
        Dim ncbuf() As Integer, i, wbuf() As Single
        ReDim ncbuf(Npoint), wbuf(Npoint)
        Select Case kind
            Case 1
                For i = 1 To Npoint
                    ncbuf(i) = i : wbuf(i) = xbuf(i)
                Next
            Case 2
                For i = 1 To Npoint
                    ncbuf(i) = i : wbuf(i) = ybuf(i)
                Next
        End Select
        Call ShellSortStd(Npoint, ncbuf, wbuf)
        Call MiniSort2(kind, ncbuf, wbuf, xbuf, ybuf)
        For i = 1 To Npoint
            kcbuf(ncbuf(i)) = i
        Next
    End Sub

    ''' <summary>
    ''' Within nsort, already sorted by work, finds each run of equal keys and reorders that run's
    ''' node numbers by the other coordinate (y for kind 1, x otherwise). nsort0 first holds local
    ''' positions 1..na; after sorting, local position k maps back to nsort(kf + k - 1). For a run
    ''' at positions 4..6 whose sorted locals are 2, 3, 1, the nodes from positions 5, 6 and 4 end
    ''' up in that order.
    ''' </summary>
    Sub MiniSort2(ByVal kind As Integer, ByRef nsort() As Integer, ByVal work() As Single, ByVal xbuf() As Single, ByVal ybuf() As Single)
        Dim i, j, ja, na, kf, kx, k As Integer
        Dim work0 As Single
        Dim nsort0(10) As Integer, work9(10) As Single
        i = 1
        Do
            If work(i) = work(i + 1) Then
                work0 = work(i) : kf = i
                For j = i + 1 To Npoint
                    If work0 <> work(j) Then
                        Exit For
                    Else
                        kx = j
                    End If
                Next
                na = kx - kf + 1
                ReDim nsort0(na)
                ReDim work9(na)
                k = 0
                For j = kf To kx
                    k = k + 1 : nsort0(k) = k
                    ja = nsort(j)
                    If kind = 1 Then
                        work9(k) = ybuf(ja)
                    Else
                        work9(k) = xbuf(ja)
                    End If
                Next
                Call ShellSortStd(na, nsort0, work9)
                For j = 1 To na
                    k = kf + nsort0(j) - 1 : nsort0(j) = nsort(k)
                Next
                For j = 1 To na : k = kf + j - 1
                    nsort(k) = nsort0(j)
                Next
                ' Continues after the run, so each run is handled once.
                i = kx + 1
            Else
                i = i + 1
            End If
        Loop While i < Npoint
    End Sub

    ''' <summary>
    ''' Shell sort of work(1..nx) into ascending order, moving nsort in step; the gap halves each
    ''' pass, so nx = 10 gives gaps 5, 2, 1. Because shifting continues while work(j) &gt;= wp,
    ''' equal keys do not keep their input order, and MiniSort2 then orders ties explicitly.
    ''' </summary>
    Sub ShellSortStd(ByVal nx As Integer, ByRef nsort() As Integer, ByRef work() As Single)
        Dim i, j, k, ip As Integer
        Dim wp As Single
        k = nx
        While k > 1
            k = k \ 2
            For i = k + 1 To nx
                wp = work(i) : ip = nsort(i) : j = i - k
                While work(j) >= wp
                    work(j + k) = work(j) : nsort(j + k) = nsort(j)
                    j = j - k
                    ' Stops at the front of the array, since index 0 is not part of the data.
                    If j <= 0 Then Exit While
                End While
                work(j + k) = wp : nsort(j + k) = ip
            Next
        End While
    End Sub

    ''' <summary>
    ''' Returns in mb the half-bandwidth implied by the numbering in kcbuf: the largest difference
    ''' between the new numbers of any two nodes in one element, plus one, times Ndim. Nodes
    ''' numbered 3 and 10 in one element with Ndim 1 give at least 8.
    ''' </summary>
    Sub BandWidth2(ByRef mb As Integer, ByVal kcbuf() As Integer)
        Dim i, j, k, ia, ja, m, nc As Integer
        nc = 0
        For i = 1 To Nelem
            For j = 1 To 7
                ia = NNelem(i, j)
                For k = j + 1 To 8
                    ja = NNelem(i, k)
                    m = Math.Abs(kcbuf(ia) - kcbuf(ja))
                    If m > nc Then nc = m
                Next
            Next
        Next
        mb = Ndim * (nc + 1)
    End Sub

    ''' <summary>
    ''' Rounds temp to kfnum decimals, up for kind &gt; 0 and down otherwise. A whole number comes
    ''' back unchanged, which the test against atemp2 = Int(temp) detects. With temp = 1.234 and
    ''' kfnum = 2, atemp = 123.4, giving 1.24 for kind 1 and 1.23 for kind 0.
    ''' </summary>
    Sub Rounding(ByVal kind As Integer, ByVal kfnum As Integer, ByRef temp As Single)
        Dim atemp1, atemp2, atemp As Single
        atemp1 = 10.0 ^ kfnum
        atemp = temp * atemp1
        atemp2 = Int(atemp / atemp1)
        If atemp - atemp1 * atemp2 = 0 Then
            temp = CInt(atemp) / atemp1
        Else
            If kind > 0 Then
                temp = Int(atemp + 1) / atemp1 ' Ver.2.52 Apr. 2022
            Else
                temp = Int(atemp) / atemp1 ' Ver.2.52 Apr. 2022
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cuts fxx before the last '.' of its file name, so "my.data/run.v2.dat" gives
    ''' "my.data/run.v2"; a name without a dot comes back whole.
    ''' </summary>
    Sub FileName(ByVal fxx As String, ByRef fxb As String)
        Dim ncount As Integer
        ncount = InStrRev(fxx, ".")
        If ncount > InStrRev(fxx, "\") And ncount > InStrRev(fxx, "/") Then
            fxb = Left(fxx, ncount - 1)
        Else
            fxb = fxx
        End If
    End Sub

    ''' <summary>
    ''' Merges convection entries that start at the same node: entry j's step values overwrite those
    ''' of earlier entry i, j is marked -1, and nd counts the removals. For first nodes 7, 9, 7,
    ''' entry 1 takes entry 3's values and Namb becomes 2. The kept entry's side nodes stay as they
    ''' were.
    ''' </summary>
    Sub AmbDupCheck(ByRef nd As Integer)
        Dim i, j, k, n As Integer
        Dim kdup() As Integer
        ReDim kdup(Namb)
        nd = 0
        For i = 1 To Namb - 1
            If kdup(i) = 0 Then
                For j = i + 1 To Namb
                    If Kpamb(i, 1) = Kpamb(j, 1) Then
                        nd = nd + 1
                        kdup(j) = -1
                        For k = 1 To Nstep
                            Alpha(i, k) = Alpha(j, k)
                            TempAmb(i, k) = TempAmb(j, k)
                        Next
                    End If
                Next
            End If
        Next
        ' ReDim discards contents, so the rows are saved first and the kept ones copied back in
        ' their original order; Namb and Nambb both take the new count.
        If nd > 0 Then
            Dim kpbuf(Namb, 3) As Integer
            Dim abuf(Namb, Nstep), tbuf(Namb, Nstep) As Single
            For i = 1 To Namb
                For k = 1 To 3
                    kpbuf(i, k) = Kpamb(i, k)
                Next
                For k = 1 To Nstep
                    abuf(i, k) = Alpha(i, k)
                    tbuf(i, k) = TempAmb(i, k)
                Next
            Next
            n = Namb - nd
            ReDim Kpamb(n, 3)
            ReDim Alpha(n, Nstep)
            ReDim TempAmb(n, Nstep)
            n = 0
            For i = 1 To Namb
                If kdup(i) = 0 Then
                    n = n + 1
                    For k = 1 To 3
                        Kpamb(n, k) = kpbuf(i, k)
                    Next
                    For k = 1 To Nstep
                        Alpha(n, k) = abuf(i, k)
                        TempAmb(n, k) = tbuf(i, k)
                    Next
                End If
            Next
            Nambb = n : Namb = n
        End If
    End Sub

    ''' <summary>
    ''' Computes the extents of the nodes of drawn elements k1..k2, then sets icheck to 1 when
    ''' height over width exceeds ratio, and to 0 otherwise, including zero width. With x from 0 to
    ''' 10, y from 0 to 15 and ratio 1.2, the ratio 1.5 gives 1. If no element qualifies, the
    ''' extents keep their incoming values.
    ''' </summary>
    Sub AxisCheck(ByRef icheck As Integer, ByRef k1 As Integer, ByRef k2 As Integer, ByRef ratio As Single, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single)
        Dim i, j, n3, ic As Integer
        Dim dx, dy As Single
        ic = 0
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For j = 1 To 8
                    n3 = NNelem(i, j)
                    If ic = 0 Then
                        ic = 1
                        xmin = X(n3) : xmax = xmin
                        ymin = Y(n3) : ymax = ymin
                    Else
                        If X(n3) < xmin Then
                            xmin = X(n3)
                        ElseIf X(n3) > xmax Then
                            xmax = X(n3)
                        End If
                        If Y(n3) < ymin Then
                            ymin = Y(n3)
                        ElseIf Y(n3) > ymax Then
                            ymax = Y(n3)
                        End If
                    End If
                Next
            End If
        Next
        ' A negative icheck on entry keeps the true minimum, even for Ntype 4.
        If Ntype = 4 And icheck >= 0 Then xmin = 0
        dx = xmax - xmin
        dy = ymax - ymin
        If dx = 0 Then
            icheck = 0
        ElseIf dy / dx > ratio Then
            icheck = 1
        Else
            icheck = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills xbuf/ybuf with copies of the coordinates snapped to a grid of about 0.00002 of the
    ''' larger model span, resetting the view to all elements on the way. A span of 50 gives 0.001,
    ''' which RoundPrep turns into kind 1 with nb = 3, so 12.34567 becomes 12.346. Zero coordinates
    ''' are left alone.
    ''' </summary>
    Sub AxisValueTreat(ByRef xbuf() As Single, ByRef ybuf() As Single)
        ReDim KdrawElem(Nelem)
        Dim i, j, kind, nb As Integer
        Dim dx, dy, xmax, ymax, ratio As Single
        For j = 1 To Nelem
            KdrawElem(j) = 1
        Next
        ratio = 1.2
        Kaxis = 0
        AxisCheck(Kaxis, 1, Nelem, ratio, XaxisMin, xmax, YaxisMin, ymax)
        dx = xmax - XaxisMin
        dy = ymax - YaxisMin
        If dy > dx Then dx = dy
        dy = dx * 0.00002
        RoundPrep(kind, nb, dy)
        For i = 1 To Npoint
            xbuf(i) = X(i) : ybuf(i) = Y(i)
        Next
        For i = 1 To Npoint
            If xbuf(i) <> 0 Then RoundTreat(kind, nb, xbuf(i))
            If ybuf(i) <> 0 Then RoundTreat(kind, nb, ybuf(i))
        Next
    End Sub

    ''' <summary>
    ''' Same merge as AmbDupCheck, keyed on node number: a later entry's fixed temperatures replace
    ''' the earlier one's. Nrest and TempFix are then compacted, and Nbound and Nboundb updated.
    ''' </summary>
    Sub BoundDupCheck(ByRef nd As Integer)
        Dim i, j, k, n As Integer
        Dim kdup() As Integer
        ReDim kdup(Nbound)
        nd = 0
        For i = 1 To Nbound - 1
            If kdup(i) = 0 Then
                For j = i + 1 To Nbound
                    If Nrest(i) = Nrest(j) Then
                        nd = nd + 1
                        kdup(j) = -1
                        For k = 1 To Nstep
                            TempFix(i, k) = TempFix(j, k)
                        Next
                    End If
                Next
            End If
        Next
        If nd > 0 Then
            Dim nrbuf(Nbound) As Integer
            Dim tbuf(Nbound, Nstep) As Single
            For i = 1 To Nbound
                nrbuf(i) = Nrest(i)
                For k = 1 To Nstep
                    tbuf(i, k) = TempFix(i, k)
                Next
            Next
            n = Nbound - nd
            ReDim Nrest(n)
            ReDim TempFix(n, Nstep)
            n = 0
            For i = 1 To Nbound
                If kdup(i) = 0 Then
                    n = n + 1
                    Nrest(n) = nrbuf(i)
                    For k = 1 To Nstep
                        TempFix(n, k) = tbuf(i, k)
                    Next
                End If
            Next
            Nbound = n : Nboundb = n
        End If
    End Sub

    ''' <summary>
    ''' Draws a dash-dot line along model x = XaxisMin: vertical at Xlower for icheck 0, and
    ''' horizontal at Ylower for icheck 1, which is where XYCalc2 puts that line when the axes are
    ''' swapped.
    ''' </summary>
    Sub CenterLine(ByVal gr As Graphics, ByVal icheck As Integer)
        Dim pen1 As New Pen(Color.Black)
        pen1.DashStyle = DashStyle.DashDot
        Select Case icheck
            Case 0
                gr.DrawLine(pen1, Xlower, Ylower, Xlower, Yupper)
            Case 1
                gr.DrawLine(pen1, Xlower, Ylower, Xupper, Ylower)
        End Select
        pen1.Dispose()
    End Sub

    ''' <summary>
    ''' Returns ik = 1 when fixed, convection or radiation temperatures exist, together with their
    ''' overall range over every entry and step. One ic spans all three loops, so the first value
    ''' seeds the range. With ik = 0 the outputs are untouched.
    ''' </summary>
    Sub CondTempCheck(ByRef ik As Integer, ByRef tempcmax As Single, ByRef tempcmin As Single)
        Dim i, ic, k As Integer
        Dim b1 As Single
        ik = 0
        ic = 0
        If Nbound > 0 Then
            ik = 1
            For i = 1 To Nbound
                For k = 1 To Nstep
                    b1 = TempFix(i, k)
                    TempComp(ic, b1, tempcmax, tempcmin)
                Next
            Next
        End If
        If Namb > 0 Then
            ik = 1
            For i = 1 To Namb
                For k = 1 To Nstep
                    b1 = TempAmb(i, k)
                    TempComp(ic, b1, tempcmax, tempcmin)
                Next
            Next
        End If
        If Nrad > 0 Then
            ik = 1
            For i = 1 To Nrad
                For k = 1 To Nstep
                    b1 = TempRad(i, k)
                    TempComp(ic, b1, tempcmax, tempcmin)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' When there are unsaved changes, asks whether to go on without saving and returns the
    ''' MsgBoxResult in ix, clearing KdataChange on Yes; with no changes, ix is 0. A caller can
    ''' proceed when ix is 0 or Yes.
    ''' </summary>
    Sub DataStoreCheck(ByRef ix As Integer)
        Dim aa As String
        ix = 0
        If KdataChange > 0 Then
            aa = Fm & "ファイルが変更されていますが、保存なしでよいですか？"
            ix = MsgBox(aa, MsgBoxStyle.YesNo, "データ変更の警告")
            If ix = MsgBoxResult.Yes Then KdataChange = 0
        End If
    End Sub

    ''' <summary>
    ''' Loads a model from the comma-separated file DfileOutU writes; in each line, field 1 holds
    ''' the value and field 0 its label. The two header fields are checked first, and a mismatch
    ''' shows a message and returns before any global changes. All counts are read next and every
    ''' array is ReDimmed from them, so the section reads that follow depend on those counts.
    ''' Section heading lines are skipped with bare ReadLine calls.
    ''' </summary>
    Sub DfileInputU(ByVal fxx As String)
        Dim i, j, k, m As Integer
        Dim cbuf() As String
        Dim sr As New StreamReader(fxx)
        cbuf = sr.ReadLine().Split(","c)
        If cbuf(0) <> "プログラム名" Then
            MsgBox("本ソフトのUTF-8データファイルとは違います！", MsgBoxStyle.OkOnly, "データエラー")
            sr.Close()
            Exit Sub
        End If
        If cbuf(1) <> "Therm2D" Then
            MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
            sr.Close()
            Exit Sub
        End If
        Title = sr.ReadLine()
        cbuf = sr.ReadLine().Split(","c)
        Ntype = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Npoint = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Nelem = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Nbound = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Nmat = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Nstep = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Nflux = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Namb = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Nrad = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Nqint = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        ' The radiation-group count line is optional and is recognised by its label; without it,
        ' the line just read already holds the Gauss point count used below.
        If cbuf(0) = "熱放射グループの数" Then
            NradG = CInt(cbuf(1))
            cbuf = sr.ReadLine().Split(","c)
        Else
            NradG = 0
        End If
        Ngaus = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Ndim = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        Mprop = CInt(cbuf(1))
        cbuf = sr.ReadLine().Split(","c)
        InitData = CInt(cbuf(1))
        ReDim NNelem(Nelem, 8)
        ReDim NumMat(Nelem)
        ReDim X(Npoint)
        ReDim Y(Npoint)
        ReDim Nrest(Nbound)
        ReDim TempFix(Nbound, Nstep)
        ReDim NMdiv(Nmat)
        ReDim Rou(Nmat)
        ReDim TimeStep(Nstep)
        ReDim Kpflux(Nflux, 3)
        ReDim Pnorm(Nflux, Nstep)
        ReDim Kpamb(Namb, 3)
        ReDim Alpha(Namb, Nstep)
        ReDim TempAmb(Namb, Nstep)
        ReDim Kprad(Nrad, 3)
        ReDim RadRate(Nrad, Nstep)
        ReDim TempRad(Nrad, Nstep)
        ReDim Kelemq(Nqint)
        ReDim Qint(Nqint, Nstep)
        ReDim NumRad(NradG)
        ReDim TempInit(Npoint)
        sr.ReadLine()
        For i = 1 To Nelem
            cbuf = sr.ReadLine().Split(","c)
            NumMat(i) = CInt(cbuf(1))
            For j = 1 To 8
                NNelem(i, j) = CInt(cbuf(j + 1))
            Next
        Next
        sr.ReadLine()
        For i = 1 To Npoint
            cbuf = sr.ReadLine().Split(","c)
            X(i) = CSng(cbuf(1))
            Y(i) = CSng(cbuf(2))
        Next
        If Nbound > 0 Then
            sr.ReadLine()
            For i = 1 To Nbound
                cbuf = sr.ReadLine().Split(","c)
                Nrest(i) = CInt(cbuf(1))
                For j = 1 To Nstep
                    TempFix(i, j) = CSng(cbuf(j + 1))
                Next
            Next
        End If
        sr.ReadLine()
        NMdivMax = 0
        For i = 1 To Nmat
            cbuf = sr.ReadLine().Split(","c)
            NMdiv(i) = CInt(cbuf(1))
            If NMdiv(i) > NMdivMax Then NMdivMax = NMdiv(i)
        Next
        ' The segment arrays are sized by the largest segment count, only after all counts are
        ' known.
        ReDim Cspec(Nmat, NMdivMax)
        ReDim Rlamda(Nmat, NMdivMax)
        ReDim TempMat(Nmat, NMdivMax)
        sr.ReadLine()
        ' Each material block is a label line, a density line and a heading, then NMdiv rows of
        ' specific heat, conductivity and upper temperature.
        For i = 1 To Nmat
            sr.ReadLine()
            cbuf = sr.ReadLine().Split(","c)
            Rou(i) = CSng(cbuf(1))
            sr.ReadLine()
            For j = 1 To NMdiv(i)
                cbuf = sr.ReadLine().Split(","c)
                Cspec(i, j) = CSng(cbuf(1))
                Rlamda(i, j) = CSng(cbuf(2))
                TempMat(i, j) = CSng(cbuf(3))
            Next
        Next
        If Nstep > 1 Then
            sr.ReadLine()
            For i = 1 To Nstep
                cbuf = sr.ReadLine().Split(","c)
                TimeStep(i) = CSng(cbuf(1))
            Next
        End If
        If Nflux > 0 Then
            sr.ReadLine()
            For i = 1 To Nflux
                cbuf = sr.ReadLine().Split(","c)
                Kpflux(i, 1) = CInt(cbuf(1))
                Kpflux(i, 2) = CInt(cbuf(2))
                Kpflux(i, 3) = CInt(cbuf(3))
                ' Columns 1-3 are the side's nodes, so step s's flux is in column s + 3.
                For j = 1 To Nstep
                    Pnorm(i, j) = CSng(cbuf(j + 3))
                Next
            Next
        End If
        If Namb > 0 Then
            sr.ReadLine()
            For i = 1 To Namb
                cbuf = sr.ReadLine().Split(","c)
                Kpamb(i, 1) = CInt(cbuf(1))
                Kpamb(i, 2) = CInt(cbuf(2))
                Kpamb(i, 3) = CInt(cbuf(3))
                For j = 1 To Nstep
                    ' Two values per step follow the three nodes: k = 2s + 1 puts step 1 in
                    ' columns 4 and 5, and step 2 in columns 6 and 7.
                    k = 2 * j + 1
                    Alpha(i, j) = CSng(cbuf(k + 1))
                    TempAmb(i, j) = CSng(cbuf(k + 2))
                Next
            Next
        End If
        If Nrad > 0 Then
            sr.ReadLine()
            For i = 1 To Nrad
                cbuf = sr.ReadLine().Split(","c)
                Kprad(i, 1) = CInt(cbuf(1))
                Kprad(i, 2) = CInt(cbuf(2))
                Kprad(i, 3) = CInt(cbuf(3))
                For j = 1 To Nstep
                    k = 2 * j + 1
                    RadRate(i, j) = CSng(cbuf(k + 1))
                    TempRad(i, j) = CSng(cbuf(k + 2))
                Next
            Next
        End If
        If Nqint > 0 Then
            sr.ReadLine()
            For i = 1 To Nqint
                cbuf = sr.ReadLine().Split(","c)
                Kelemq(i) = CInt(cbuf(1))
                For j = 1 To Nstep
                    Qint(i, j) = CSng(cbuf(j + 1))
                Next
            Next
        End If
        If NradG > 0 Then
            cbuf = sr.ReadLine().Split(","c)
            SigmaG = CSng(cbuf(1))
            sr.ReadLine()
            For i = 1 To NradG
                cbuf = sr.ReadLine().Split(","c)
                NumRad(i) = CInt(cbuf(1))
            Next
            ' NumRmax, the largest group size, must be known before MemRad and EpsRad are sized.
            NumRmax = NumRad(1)
            If NradG > 1 Then
                For i = 2 To NradG
                    If NumRad(i) > NumRmax Then NumRmax = NumRad(i)
                Next
            End If
            ReDim MemRad(NradG, NumRmax, 3)
            ReDim EpsRad(NradG, NumRmax)
            ' Each group block starts with two heading lines; each side row has three nodes, then
            ' the emissivity in column 4.
            For i = 1 To NradG
                sr.ReadLine()
                sr.ReadLine()
                For m = 1 To NumRad(i)
                    cbuf = sr.ReadLine().Split(","c)
                    For j = 1 To 3
                        MemRad(i, m, j) = CInt(cbuf(j))
                    Next
                    EpsRad(i, m) = CSng(cbuf(4))
                Next
            Next
        End If
        If InitData > 0 Then
            sr.ReadLine()
            For i = 1 To Npoint
                cbuf = sr.ReadLine().Split(","c)
                TempInit(i) = CSng(cbuf(1))
            Next
        End If
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes the model in the layout DfileInputU reads: header, title, one label,value line per
    ''' count, then the sections for elements, nodes, fixed temperatures, materials, step times,
    ''' flux, convection, radiation, internal heat, radiation groups and initial temperatures. Each
    ''' section is present only when its count calls for it. Str gives non-negative numbers a
    ''' leading space, which CInt and CSng accept on reading.
    ''' </summary>
    Sub DfileOutU(ByVal fxx As String)
        Dim aa As String
        Dim i, j, k As Integer
        Dim sw As New StreamWriter(fxx)
        aa = "プログラム名,Therm2D"
        sw.WriteLine(aa)
        sw.WriteLine(Title)
        aa = "問題のタイプ," & Str(Ntype)
        sw.WriteLine(aa)
        aa = "節点数," & Str(Npoint)
        sw.WriteLine(aa)
        aa = "要素数," & Str(Nelem)
        sw.WriteLine(aa)
        aa = "温度固定節点数," & Str(Nbound)
        sw.WriteLine(aa)
        aa = "材料データ数," & Str(Nmat)
        sw.WriteLine(aa)
        aa = "境界条件のステップ数," & Str(Nstep)
        sw.WriteLine(aa)
        aa = "熱流束境界の辺の数," & Str(Nflux)
        sw.WriteLine(aa)
        aa = "熱伝達境界の辺の数," & Str(Namb)
        sw.WriteLine(aa)
        aa = "熱放射境界の辺の数," & Str(Nrad)
        sw.WriteLine(aa)
        aa = "内部発熱の要素の数," & Str(Nqint)
        sw.WriteLine(aa)
        ' The radiation-group count line is written even when the count is zero.
        aa = "熱放射グループの数," & Str(NradG)
        sw.WriteLine(aa)
        aa = "ガウス積分点数," & Str(Ngaus)
        sw.WriteLine(aa)
        ' Ndim and Mprop are fixed at 1 and 3 before being saved, which also changes the globals.
        Ndim = 1 : Mprop = 3
        aa = "１節点当り変数の数," & Str(Ndim)
        sw.WriteLine(aa)
        aa = "材料データの成分数," & Str(Mprop)
        sw.WriteLine(aa)
        aa = "初期値データの有無," & Str(InitData)
        sw.WriteLine(aa)
        aa = "要素データ (要素番号、材料番号、8節点番号)"
        sw.WriteLine(aa)
        For i = 1 To Nelem
            aa = Str(i) & ",   " & Str(NumMat(i))
            For j = 1 To 8
                aa = aa & ",   " & Str(NNelem(i, j))
            Next
            sw.WriteLine(aa)
        Next
        If Ntype = 2 Then
            aa = "節点データ（節点番号、Ｘ座標、Ｙ座標）"
        Else
            aa = "節点データ（節点番号、Ｒ座標、Ｚ座標）"
        End If
        sw.WriteLine(aa)
        For i = 1 To Npoint
            aa = Str(i) & ",   " & Str(X(i)) & ",   " & Str(Y(i))
            sw.WriteLine(aa)
        Next
        If Nbound > 0 Then
            aa = "温度固定境界 (固定番号、節点番号、各ｽﾃｯﾌﾟの温度)"
            sw.WriteLine(aa)
            For i = 1 To Nbound
                aa = Str(i) & ",   " & Str(Nrest(i))
                For j = 1 To Nstep
                    aa = aa & ",   " & Str(TempFix(i, j))
                Next
                sw.WriteLine(aa)
            Next
        End If
        aa = "各材料の物性区分数（材料番号、区分数)"
        sw.WriteLine(aa)
        For i = 1 To Nmat
            aa = "  " & Str(i) & ",  " & Str(NMdiv(i))
            sw.WriteLine(aa)
        Next
        sw.WriteLine("各材料の物性データ")
        For i = 1 To Nmat
            aa = "材料番号," & Str(i)
            sw.WriteLine(aa)
            aa = "  密度," & Str(Rou(i))
            sw.WriteLine(aa)
            sw.WriteLine("  区分番号、比熱、熱伝導率、上限温度")
            For j = 1 To NMdiv(i)
                aa = "    " & Str(j) & ",  " & Str(Cspec(i, j))
                aa = aa & ",  " & Str(Rlamda(i, j)) & ",  " & Str(TempMat(i, j))
                sw.WriteLine(aa)
            Next
        Next
        If Nstep > 1 Then
            aa = "境界条件のステップ時間（ステップ番号、時間）"
            sw.WriteLine(aa)
            For i = 1 To Nstep
                aa = Str(i) & ",  " & Str(TimeStep(i))
                sw.WriteLine(aa)
            Next
        End If
        If Nflux > 0 Then
            aa = "熱流束データ（熱流束番号、辺の３節点番号、"
            aa = aa & "各ｽﾃｯﾌﾟの熱流束（単位面積当り））"
            sw.WriteLine(aa)
            For i = 1 To Nflux
                aa = Str(i)
                For j = 1 To 3
                    aa = aa & ",   " & Str(Kpflux(i, j))
                Next
                For j = 1 To Nstep
                    aa = aa & ",   " & Str(Pnorm(i, j))
                Next
                sw.WriteLine(aa)
            Next
        End If
        If Namb > 0 Then
            aa = "熱伝達データ（熱伝達番号、辺の３節点番号、"
            aa = aa & "各ｽﾃｯﾌﾟの熱伝達係数・外部温度）"
            sw.WriteLine(aa)
            For i = 1 To Namb
                aa = Str(i)
                For j = 1 To 3
                    aa = aa & ",   " & Str(Kpamb(i, j))
                Next
                For j = 1 To Nstep
                    aa = aa & ",   " & Str(Alpha(i, j))
                    aa = aa & ",   " & Str(TempAmb(i, j))
                Next
                sw.WriteLine(aa)
            Next
        End If
        If Nrad > 0 Then
            aa = "熱放射データ（熱放射番号、辺の３節点番号、"
            aa = aa & "各ｽﾃｯﾌﾟの放射係数・外部温度）"
            sw.WriteLine(aa)
            For i = 1 To Nrad
                aa = Str(i)
                For j = 1 To 3
                    aa = aa & ",   " & Str(Kprad(i, j))
                Next
                For j = 1 To Nstep
                    aa = aa & ",   " & Str(RadRate(i, j))
                    aa = aa & ",   " & Str(TempRad(i, j))
                Next
                sw.WriteLine(aa)
            Next
        End If
        If Nqint > 0 Then
            aa = "内部発熱データ（内部発熱番号、要素番号、"
            aa = aa & "各ｽﾃｯﾌﾟの内部発熱率）"
            sw.WriteLine(aa)
            For i = 1 To Nqint
                aa = Str(i) & ",   " & Str(Kelemq(i))
                For j = 1 To Nstep
                    aa = aa & ",   " & Str(Qint(i, j))
                Next
                sw.WriteLine(aa)
            Next
        End If
        If NradG > 0 Then
            aa = "熱放射グループ共通のステファン・ボルツマン定数,  " & Str(SigmaG)
            sw.WriteLine(aa)
            aa = "熱放射グループ（グループ番号、辺の個数）"
            sw.WriteLine(aa)
            For i = 1 To NradG
                aa = Str(i) & ",  " & Str(NumRad(i))
                sw.WriteLine(aa)
            Next
            For i = 1 To NradG
                aa = "＜グループ＞" & Str(i)
                sw.WriteLine(aa)
                aa = "  辺No.、辺の３節点番号、放射率"
                sw.WriteLine(aa)
                For k = 1 To NumRad(i)
                    aa = "  " & Str(k)
                    For j = 1 To 3
                        aa = aa & ",  " & Str(MemRad(i, k, j))
                    Next
                    aa = aa & ",  " & Str(EpsRad(i, k))
                    sw.WriteLine(aa)
                Next
            Next
        End If
        If InitData > 0 Then
            aa = "初期値データ（節点番号、初期温度）"
            sw.WriteLine(aa)
            For i = 1 To Npoint
                aa = Str(i) & ",  " & Str(TempInit(i))
                sw.WriteLine(aa)
            Next
        End If
        sw.Close()
        aa = "データをファイルへ保存しました。"
        MsgBox(aa, MsgBoxStyle.OkOnly, "ファイル保存完了")
    End Sub

    ''' <summary>
    ''' Draws the rubber band from the two pixel corners, ordered so that width and height are not
    ''' negative; it must run before MouseCalc2 converts the corners.
    ''' </summary>
    Sub DrawFocusRect(ByRef gr As Graphics)
        Dim rect As Rectangle
        Dim p1, p2 As Point
        If Xmouse(1) <= Xmouse(2) Then
            p1.X = CInt(Xmouse(1)) : p2.X = CInt(Xmouse(2))
        Else
            p1.X = CInt(Xmouse(2)) : p2.X = CInt(Xmouse(1))
        End If
        If Ymouse(1) <= Ymouse(2) Then
            p1.Y = CInt(Ymouse(1)) : p2.Y = CInt(Ymouse(2))
        Else
            p1.Y = CInt(Ymouse(2)) : p2.Y = CInt(Ymouse(1))
        End If
        rect.X = p1.X : rect.Y = p1.Y
        rect.Width = p2.X - p1.X
        rect.Height = p2.Y - p1.Y
        gr.DrawRectangle(Pens.DarkGray, rect)
    End Sub

    ''' <summary>
    ''' Draws label aa at (xb, yb) with a one-pixel white halo: the text is drawn in white shifted
    ''' left, right, up and down, then in purple (kind 0) or gray on top, which keeps it readable
    ''' over filled colours.
    ''' </summary>
    Sub DrawNodeVar(ByRef gr As Graphics, ByVal kind As Integer, ByVal aa As String, ByVal xb As Single, ByVal yb As Single)
        Dim x1, y1 As Single
        Dim font1 As New Font("ＭＳ ゴシック", 10, FontStyle.Bold)
        x1 = xb - 1 : y1 = yb
        gr.DrawString(aa, font1, Brushes.White, x1, y1)
        x1 = xb + 1
        gr.DrawString(aa, font1, Brushes.White, x1, y1)
        x1 = xb : y1 = yb - 1
        gr.DrawString(aa, font1, Brushes.White, x1, y1)
        y1 = yb + 1
        gr.DrawString(aa, font1, Brushes.White, x1, y1)
        If kind = 0 Then
            gr.DrawString(aa, font1, Brushes.Purple, xb, yb)
        Else
            gr.DrawString(aa, font1, Brushes.Gray, xb, yb)
        End If
        font1.Dispose()
    End Sub

    ''' <summary>
    ''' Sets Cfix to the dpi ratio, and XYscale to the largest scale at which the model extents fit
    ''' in xlen by ylen pixels. That is the smaller of the two axis scales, or the only one when an
    ''' extent is zero. icheck 1 fits model y across the width and model x down the height. With
    ''' Cfix 1, a 600 by 400 area and extents of 10 by 5, sx = 60 and sy = 80, so XYscale = 60.
    ''' </summary>
    Sub DrawScale(ByRef icheck As Integer, ByVal dpixb As Single, ByVal dpiyb As Single, ByVal xlen As Single, ByVal ylen As Single, ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single)
        Dim dx, dy, sx, sy As Single
        Cfix = dpiyb / dpixb
        dx = xmax - xmin
        dy = ymax - ymin
        Select Case icheck
            Case 0
                If Cfix < 1 Then
                    If dx <> 0 Then sx = xlen / dx
                    If dy <> 0 Then sy = ylen / dy / Cfix
                Else
                    If dx <> 0 Then sx = Cfix * xlen / dx
                    If dy <> 0 Then sy = ylen / dy
                End If
                If dx = 0 Then
                    XYscale = sy
                ElseIf dy = 0 Then
                    XYscale = sx
                ElseIf sy < sx Then
                    XYscale = sy
                Else
                    XYscale = sx
                End If
            Case 1
                If Cfix < 1 Then
                    If dy <> 0 Then sx = xlen / dy
                    If dx <> 0 Then sy = ylen / dx / Cfix
                Else
                    If dy <> 0 Then sx = Cfix * xlen / dy
                    If dx <> 0 Then sy = ylen / dx
                End If
                If dy = 0 Then
                    XYscale = sy
                ElseIf dx = 0 Then
                    XYscale = sx
                ElseIf sy < sx Then
                    XYscale = sy
                Else
                    XYscale = sx
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Same merge as AmbDupCheck for flux sides, keyed on the first node: the later entry's fluxes
    ''' win, then Nflux and Nfluxb take the new count.
    ''' </summary>
    Sub FluxDupCheck(ByRef nd As Integer)
        Dim i, j, k, n As Integer
        Dim kdup() As Integer
        ReDim kdup(Nflux)
        nd = 0
        For i = 1 To Nflux - 1
            If kdup(i) = 0 Then
                For j = i + 1 To Nflux
                    If Kpflux(i, 1) = Kpflux(j, 1) Then
                        nd = nd + 1
                        kdup(j) = -1
                        For k = 1 To Nstep
                            Pnorm(i, k) = Pnorm(j, k)
                        Next
                    End If
                Next
            End If
        Next
        If nd > 0 Then
            Dim kpbuf(Nflux, 3) As Integer
            Dim pbuf(Nflux, Nstep) As Single
            For i = 1 To Nflux
                For k = 1 To 3
                    kpbuf(i, k) = Kpflux(i, k)
                Next
                For k = 1 To Nstep
                    pbuf(i, k) = Pnorm(i, k)
                Next
            Next
            n = Nflux - nd
            ReDim Kpflux(n, 3)
            ReDim Pnorm(n, Nstep)
            n = 0
            For i = 1 To Nflux
                If kdup(i) = 0 Then
                    n = n + 1
                    For k = 1 To 3
                        Kpflux(n, k) = kpbuf(i, k)
                    Next
                    For k = 1 To Nstep
                        Pnorm(n, k) = pbuf(i, k)
                    Next
                End If
            Next
            Nfluxb = n : Nflux = n
        End If
    End Sub

    ''' <summary>
    ''' Converts one pixel point (xa, ya) to model coordinates, using the same formulas as
    ''' MouseCalc2.
    ''' </summary>
    Sub MouseCalc(ByVal xa As Single, ByRef xb As Single, ByVal ya As Single, ByRef yb As Single)
        If Cfix < 1 Then
            If Kaxis = 0 Then
                xb = (xa - Xlower) / XYscale + XaxisMin
                yb = (Yupper - ya) / XYscale / Cfix + YaxisMin
            Else
                xb = (ya - Ylower) / XYscale / Cfix + XaxisMin
                yb = (xa - Xlower) / XYscale + YaxisMin
            End If
        Else
            If Kaxis = 0 Then
                xb = Cfix * (xa - Xlower) / XYscale + XaxisMin
                yb = (Yupper - ya) / XYscale + YaxisMin
            Else
                xb = (ya - Ylower) / XYscale + XaxisMin
                yb = Cfix * (xa - Xlower) / XYscale + YaxisMin
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets ic to 1 when the pair (i1, i2) equals (j1, j2) in either order, so segments 4-7 and 7-4
    ''' match; otherwise ic is 0.
    ''' </summary>
    Sub NumCheck(ByRef ic As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef j1 As Integer, ByRef j2 As Integer)
        ic = 0
        If i1 = j1 Then
            If i2 = j2 Then ic = 1
        ElseIf i1 = j2 AndAlso i2 = j1 Then
            ic = 1
        End If
    End Sub

    ''' <summary>
    ''' Restores the menu settings in the order OptFileOut writes them. Any exception, such as a
    ''' missing file, is ignored, leaving values not yet read as they were.
    ''' </summary>
    Sub OptFileIn()
        Dim fxx As String = DirOpen & "\Th2DMenu.tmp"
        Try
            Dim i As Integer
            Dim sr As New StreamReader(fxx)
            For i = 1 To 3
                Koption(i) = CInt(Val(sr.ReadLine()))
            Next
            Kscreen = CInt(Val(sr.ReadLine()))
            KcomSide = CInt(Val(sr.ReadLine()))
            sr.Close()
        Catch ex As Exception
        End Try
    End Sub

    Sub OptFileOut()
        Dim fxx As String = DirOpen & "\Th2DMenu.tmp"
        Dim i As Integer
        Dim sw As New StreamWriter(fxx)
        For i = 1 To 3
            sw.WriteLine(Koption(i))
        Next
        sw.WriteLine(Kscreen)
        sw.WriteLine(KcomSide)
        sw.Close()
    End Sub

    ''' <summary>
    ''' Draws the outline of drawn elements k1..k2. KEInside is rebuilt first; then each outer side
    ''' is drawn as two straight segments, corner to mid-side node and mid-side node to next corner,
    ''' after XYCalc2 maps both ends to pixels. For side 4 that is positions 7 to 8 and 8 to 1.
    ''' </summary>
    Sub OutlineDraw(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer)
        Call OutSideCheck()
        Dim i, j, k, n1, n2, n3 As Integer
        Dim x1, x2, y1, y2 As Single
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For j = 1 To 4
                    If KEInside(i, j) = 0 Then
                        For k = 1 To 2
                            If k = 1 Then
                                n1 = 2 * j - 1 : n2 = n1 + 1
                            Else
                                n1 = n2 : n2 = n1 + 1
                                If n2 > 8 Then n2 = 1
                            End If
                            n3 = NNelem(i, n1)
                            x1 = X(n3) : y1 = Y(n3)
                            XYCalc2(Kaxis, x1, y1)
                            n3 = NNelem(i, n2)
                            x2 = X(n3) : y2 = Y(n3)
                            XYCalc2(Kaxis, x2, y2)
                            gr.DrawLine(Pens.Black, x1, y1, x2, y2)
                        Next
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the polygon Xdraw/Ydraw(1..ncount) with colorx, and outlines it in black when kind
    ''' &gt; 0. Adding 0.001 makes an exact half such as 2.5 round to 3, where CInt alone would
    ''' round to the even 2.
    ''' </summary>
    Sub PaintExe(ByRef gr As Graphics, ByVal ncount As Integer, ByVal colorx As Color, ByVal kind As Integer)
        Dim i As Integer
        Dim pts(ncount - 1) As Point
        Dim brush1 As New SolidBrush(colorx)
        For i = 1 To ncount
            pts(i - 1).X = CInt(Xdraw(i) + 0.001)
            pts(i - 1).Y = CInt(Ydraw(i) + 0.001)
        Next
        gr.FillPolygon(brush1, pts)
        brush1.Dispose()
        If kind > 0 Then gr.DrawPolygon(Pens.Black, pts)
    End Sub

    ''' <summary>
    ''' Tries numbering the nodes by x and by y, and keeps the order with the smaller bandwidth (x
    ''' on a tie). Only if that beats the current bandwidth mbx is it rerun and stored in Kcomp;
    ''' otherwise Kcomp is left alone and mb returns mbx. With mbx 40 and bandwidths of 30 for x and
    ''' 22 for y, Kcomp gets the y order and mb is 22. All elements are flagged as drawn, and
    ''' AxisCheck here only refreshes XaxisMin/YaxisMin.
    ''' </summary>
    Sub PnumImproveNew(ByRef mb As Integer, ByVal mbx As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single)
        Dim i, j, kind, kmin, mbmin As Integer
        Dim xmax, ymax, ratio As Single
        Dim kcbuf(Npoint) As Integer
        For j = 1 To Nelem
            KdrawElem(j) = 1
        Next
        ratio = 1.2
        i = 0
        AxisCheck(i, 1, Nelem, ratio, XaxisMin, xmax, YaxisMin, ymax)
        For kind = 1 To 2
            ShellSort2(kind, kcbuf, xbuf, ybuf)
            BandWidth2(mb, kcbuf)
            If kind = 1 Then
                kmin = 1 : mbmin = mb
            ElseIf mb < mbmin Then
                kmin = kind : mbmin = mb
            End If
        Next
        If mbmin < mbx Then
            ShellSort2(kmin, kcbuf, xbuf, ybuf)
            BandWidth2(mb, kcbuf)
            For i = 1 To Npoint
                Kcomp(i) = kcbuf(i)
            Next
        Else
            mb = mbx
        End If
    End Sub

    ''' <summary>
    ''' Same merge as AmbDupCheck for internal heat entries, keyed on element number: later heat
    ''' rates win, and Nqint and Nqintb take the new count.
    ''' </summary>
    Sub QintDupCheck(ByRef nd As Integer)
        Dim i, j, k, n As Integer
        Dim kdup() As Integer
        ReDim kdup(Nqint)
        nd = 0
        For i = 1 To Nqint - 1
            If kdup(i) = 0 Then
                For j = i + 1 To Nqint
                    If Kelemq(i) = Kelemq(j) Then
                        nd = nd + 1
                        kdup(j) = -1
                        For k = 1 To Nstep
                            Qint(i, k) = Qint(j, k)
                        Next
                    End If
                Next
            End If
        Next
        If nd > 0 Then
            Dim kebuf(Nqint) As Integer
            Dim qbuf(Nqint, Nstep) As Single
            For i = 1 To Nqint
                kebuf(i) = Kelemq(i)
                For k = 1 To Nstep
                    qbuf(i, k) = Qint(i, k)
                Next
            Next
            n = Nqint - nd
            ReDim Kelemq(n)
            ReDim Qint(n, Nstep)
            n = 0
            For i = 1 To Nqint
                If kdup(i) = 0 Then
                    n = n + 1
                    Kelemq(n) = kebuf(i)
                    For k = 1 To Nstep
                        Qint(n, k) = qbuf(i, k)
                    Next
                End If
            Next
            Nqintb = n : Nqint = n
        End If
    End Sub

    ''' <summary>
    ''' Same merge as AmbDupCheck for radiation sides, keyed on the first node: later rates and
    ''' temperatures win, and Nrad and Nradb take the new count.
    ''' </summary>
    Sub RadDupCheck(ByRef nd As Integer)
        Dim i, j, k, n As Integer
        Dim kdup() As Integer
        ReDim kdup(Nrad)
        nd = 0
        For i = 1 To Nrad - 1
            If kdup(i) = 0 Then
                For j = i + 1 To Nrad
                    If Kprad(i, 1) = Kprad(j, 1) Then
                        nd = nd + 1
                        kdup(j) = -1
                        For k = 1 To Nstep
                            RadRate(i, k) = RadRate(j, k)
                            TempRad(i, k) = TempRad(j, k)
                        Next
                    End If
                Next
            End If
        Next
        If nd > 0 Then
            Dim kpbuf(Nrad, 3) As Integer
            Dim rbuf(Nrad, Nstep), tbuf(Nrad, Nstep) As Single
            For i = 1 To Nrad
                For k = 1 To 3
                    kpbuf(i, k) = Kprad(i, k)
                Next
                For k = 1 To Nstep
                    rbuf(i, k) = RadRate(i, k)
                    tbuf(i, k) = TempRad(i, k)
                Next
            Next
            n = Nrad - nd
            ReDim Kprad(n, 3)
            ReDim RadRate(n, Nstep)
            ReDim TempRad(n, Nstep)
            n = 0
            For i = 1 To Nrad
                If kdup(i) = 0 Then
                    n = n + 1
                    For k = 1 To 3
                        Kprad(n, k) = kpbuf(i, k)
                    Next
                    For k = 1 To Nstep
                        RadRate(n, k) = rbuf(i, k)
                        TempRad(n, k) = tbuf(i, k)
                    Next
                End If
            Next
            Nradb = n : Nrad = n
        End If
    End Sub

    ''' <summary>
    ''' Within each radiation group, sides that share a mid-side node are duplicates. The first is
    ''' kept and later ones are dropped, with the rest moving up in place without resizing; for
    ''' mid-side nodes 12, 15, 12, the third side goes and NumRad becomes 2. Groups left empty are
    ''' then removed by moving later groups down and lowering NradG.
    ''' </summary>
    Sub RadGDupCheck(ByRef nd As Integer)
        Dim i, j, k, m, kz, n1, n2, ng As Integer
        Dim kdup(,) As Integer
        ReDim kdup(NradG, NumRmax)
        nd = 0
        For i = 1 To NradG
            For j = 1 To NumRad(i) - 1
                If kdup(i, j) = 0 Then
                    n1 = MemRad(i, j, 2)
                    For k = j + 1 To NumRad(i)
                        If kdup(i, k) = 0 Then
                            n2 = MemRad(i, k, 2)
                            If n1 = n2 Then
                                kdup(i, k) = -1
                                nd = nd + 1
                            End If
                        End If
                    Next
                End If
            Next
        Next
        If nd > 0 Then
            For i = 1 To NradG
                n2 = 0
                For j = 1 To NumRad(i)
                    If kdup(i, j) = 0 Then
                        n2 = n2 + 1
                        For m = 1 To 3
                            MemRad(i, n2, m) = MemRad(i, j, m)
                        Next
                        EpsRad(i, n2) = EpsRad(i, j)
                    End If
                Next
                NumRad(i) = n2
            Next
            kz = 0
            For i = 1 To NradG
                If NumRad(i) < 1 Then kz = 1
            Next
            If kz > 0 Then
                ng = 0
                For i = 1 To NradG
                    If NumRad(i) > 0 Then
                        ng = ng + 1
                        For j = 1 To NumRad(i)
                            For m = 1 To 3
                                MemRad(ng, j, m) = MemRad(i, j, m)
                            Next
                            EpsRad(ng, j) = EpsRad(i, j)
                        Next
                        NumRad(ng) = NumRad(i)
                    End If
                Next
                NradG = ng
            End If
        End If
        ' NradGb is synced whether or not anything was removed.
        NradGb = NradG
    End Sub

    ''' <summary>
    ''' Resizes the group arrays to NradG groups while keeping the data of the first ngb groups,
    ''' which are saved in buffers because ReDim clears. NumRmax is recomputed from the kept groups,
    ''' and groups past ngb start with NumRad 0. With ngb = 0, every group gets NumRad 2 and NumRmax
    ''' is 2, with zero node entries.
    ''' </summary>
    Sub RGdatAddG(ByVal ngb As Integer)
        Dim i, j, k, nmax As Integer
        Dim nbuf(ngb) As Integer
        Dim mrbuf(ngb, NumRmax, 3) As Integer
        Dim ebuf(ngb, NumRmax) As Single
        If ngb > 0 Then
            For i = 1 To ngb
                nbuf(i) = NumRad(i)
                For j = 1 To NumRad(i)
                    For k = 1 To 3
                        mrbuf(i, j, k) = MemRad(i, j, k)
                    Next
                    ebuf(i, j) = EpsRad(i, j)
                Next
            Next
            nmax = NumRad(1)
            For i = 2 To ngb
                If NumRad(i) > nmax Then nmax = NumRad(i)
            Next
            NumRmax = nmax
            ReDim NumRad(NradG)
            ReDim MemRad(NradG, NumRmax, 3)
            ReDim EpsRad(NradG, NumRmax)
            For i = 1 To ngb
                NumRad(i) = nbuf(i)
                For j = 1 To NumRad(i)
                    For k = 1 To 3
                        MemRad(i, j, k) = mrbuf(i, j, k)
                    Next
                    EpsRad(i, j) = ebuf(i, j)
                Next
            Next
        Else
            NumRmax = 2
            ReDim NumRad(NradG)
            ReDim MemRad(NradG, NumRmax, 3)
            ReDim EpsRad(NradG, NumRmax)
            For i = 1 To NradG
                NumRad(i) = 2
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends one side, with nodes mbuf(1..3) and emissivity epsb, to group k0, growing NumRmax to
    ''' fit. All groups are saved, the arrays ReDimmed and the data copied back. With group sizes 3
    ''' and 5, adding to group 1 gives NumRmax 5 and a group 1 size of 4.
    ''' </summary>
    Sub RGdatAddG2(ByVal k0 As Integer, ByRef mbuf() As Integer, ByVal epsb As Single)
        Dim i, j, k, nmax As Integer
        Dim nbuf(NradG) As Integer
        Dim mrbuf(NradG, NumRmax, 3) As Integer
        Dim ebuf(NradG, NumRmax) As Single
        For i = 1 To NradG
            nbuf(i) = NumRad(i)
            For j = 1 To NumRad(i)
                For k = 1 To 3
                    mrbuf(i, j, k) = MemRad(i, j, k)
                Next
                ebuf(i, j) = EpsRad(i, j)
            Next
        Next
        nmax = NumRad(k0) + 1
        For i = 1 To NradG
            If NumRad(i) > nmax Then nmax = NumRad(i)
        Next
        NumRmax = nmax
        ReDim NumRad(NradG)
        ReDim MemRad(NradG, NumRmax, 3)
        ReDim EpsRad(NradG, NumRmax)
        For i = 1 To NradG
            NumRad(i) = nbuf(i)
            For j = 1 To NumRad(i)
                For k = 1 To 3
                    MemRad(i, j, k) = mrbuf(i, j, k)
                Next
                EpsRad(i, j) = ebuf(i, j)
            Next
            If i = k0 Then
                j = NumRad(i) + 1
                NumRad(i) = j
                For k = 1 To 3
                    MemRad(i, j, k) = mbuf(k)
                Next
                EpsRad(i, j) = epsb
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the power of ten for snapping. For zb of 1 or more, kind = 0 and nb counts divisions
    ''' by 10 until the rounded value is under 10, so 250 gives nb = 2. Below 1, kind = 1 and nb
    ''' counts multiplications until the value rounds above 0, so 0.001 gives nb = 3. CInt rounds,
    ''' so 0.006 stops at nb = 2.
    ''' </summary>
    Sub RoundPrep(ByRef kind As Integer, ByRef nb As Integer, ByVal zb As Single)
        Dim zz As Single
        zz = zb
        nb = 0
        If CInt(Int(zz)) > 0 Then
            kind = 0
            Do Until CInt(zz) < 10
                nb = nb + 1
                zz = zz * 0.1
            Loop
        Else
            kind = 1
            Do Until CInt(zz) > 0
                nb = nb + 1
                zz = zz * 10
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Rounds zb to the nearest multiple of 10^nb (kind 0) or of 10^-nb (kind 1), using CInt's
    ''' round-half-to-even. Kind 0 with nb = 2 turns 1260 into 1300; kind 1 with nb = 3 turns
    ''' 12.34567 into 12.346.
    ''' </summary>
    Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef zb As Single)
        Dim ia As Integer
        Dim zz As Single
        If kind = 0 Then
            zz = zb * 10 ^ (-nb)
            ia = CInt(zz)
            zb = ia * 10 ^ nb
        Else
            zz = zb * 10 ^ nb
            ia = CInt(zz)
            zb = ia * 10 ^ (-nb)
        End If
    End Sub

    ''' <summary>
    ''' Finds the first element with a side running n1, n2, n3 in its node order (corner, mid-side,
    ''' next corner), and returns the element in kh and the mid-side position (2, 4, 6 or 8) in js.
    ''' The reverse order is not matched. kh = 0 means no such side, and js is then left unchanged.
    ''' </summary>
    Private Sub SideSearch(ByRef kh As Integer, ByRef js As Integer, ByVal n1 As Integer, ByVal n2 As Integer, ByVal n3 As Integer)
        Dim i, j, k, m2, m3 As Integer
        kh = 0
        For i = 1 To Nelem
            For j = 1 To 7 Step 2
                If NNelem(i, j) = n1 Then
                    m2 = NNelem(i, j + 1)
                    ' The last side wraps from corner 7 through position 8 back to corner 1.
                    If j < 7 Then
                        k = j + 2
                    Else
                        k = 1
                    End If
                    m3 = NNelem(i, k)
                    If m2 = n2 And m3 = n3 Then
                        kh = i : js = j + 1
                        Exit For
                    End If
                End If
            Next
            If kh > 0 Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Restores Fm and Fy from the file TmpFileOut writes; a missing or unreadable file is ignored.
    ''' </summary>
    Sub TmpFileIn()
        Dim fxx As String = DirOpen & "\Therm2D.tmp"
        Try
            Dim sr As New StreamReader(fxx)
            Fm = sr.ReadLine()
            Fy = sr.ReadLine()
            sr.Close()
        Catch ex As Exception
        End Try
    End Sub

    Sub TmpFileOut()
        Dim fxx As String = DirOpen & "\Therm2D.tmp"
        Dim sw As New StreamWriter(fxx)
        sw.WriteLine(Fm)
        sw.WriteLine(Fy)
        sw.Close()
    End Sub

    ''' <summary>
    ''' Moves the name in UFileB(0) to the top of the recent list and saves the list. If the name
    ''' already sits in slot 2..6, slots 0..i-1 shift down one, overwriting its old slot, so [A, B,
    ''' C] with C added becomes [C, A, B]. Otherwise everything shifts down and slot 6 drops off.
    ''' </summary>
    Sub UFileAddB()
        Dim i, j, kf As Integer
        kf = 0
        For i = 2 To 6
            If UFileB(i) = UFileB(0) Then
                For j = i - 1 To 0 Step -1
                    UFileB(j + 1) = UFileB(j)
                Next
                kf = 1
                Exit For
            End If
        Next
        If kf = 0 Then
            For i = 5 To 0 Step -1
                UFileB(i + 1) = UFileB(i)
            Next
        End If
        UseFileBOut()
    End Sub

    ''' <summary>
    ''' Loads the recent list into slots 1 upward, one line each, until end of file; errors such as
    ''' a missing file are ignored.
    ''' </summary>
    Sub UseFileBIn()
        Dim fxx As String = DirOpen & "\Th2DUFileB.tmp"
        Try
            Dim i As Integer
            Dim sr As New StreamReader(fxx)
            i = 0
            Do While sr.Peek() <> -1
                i = i + 1
                UFileB(i) = sr.ReadLine()
            Loop
            sr.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves slots 1..6, stopping at the first empty one.
    ''' </summary>
    Sub UseFileBOut()
        Dim fxx As String = DirOpen & "\Th2DUFileB.tmp"
        Dim i As Integer
        Dim sw As New StreamWriter(fxx)
        For i = 1 To 6
            If UFileB(i) = "" Then Exit For
            sw.WriteLine(UFileB(i))
        Next
        sw.Close()
    End Sub

    ''' <summary>
    ''' Maps a model point to pixels in place, the inverse of MouseCalc. Offsets from
    ''' XaxisMin/YaxisMin are multiplied by XYscale, with screen y growing downward from Yupper; for
    ''' icheck 1, model y runs across from Xlower and model x runs down from Ylower. Cfix scales the
    ''' vertical when Cfix &lt; 1 and divides the horizontal otherwise. With Cfix 1, XYscale 60,
    ''' minima 0, Xlower 20 and Yupper 420, point (2, 3) lands at (140, 240).
    ''' </summary>
    Sub XYCalc2(ByVal icheck As Integer, ByRef xb As Single, ByRef yb As Single)
        Dim dx, dy As Single
        dx = xb - XaxisMin
        dy = yb - YaxisMin
        If Cfix < 1 Then
            If icheck = 0 Then
                xb = dx * XYscale + Xlower
                yb = Yupper - dy * XYscale * Cfix
            Else
                xb = dy * XYscale + Xlower
                yb = dx * XYscale * Cfix + Ylower
            End If
        Else
            If icheck = 0 Then
                xb = dx * XYscale / Cfix + Xlower
                yb = Yupper - dy * XYscale
            Else
                xb = dy * XYscale / Cfix + Xlower
                yb = dx * XYscale + Ylower
            End If
        End If
    End Sub

#End Region
End Module
