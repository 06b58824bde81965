''' <summary>
''' Runs a two-dimensional finite-element heat-conduction analysis, steady or transient, inside the
''' form's Load handler and writes nodal temperatures to a result file. The handler renumbers nodes
''' to narrow the band and sizes the banded global matrix Tk and right-hand side Tf. For each solve
''' it clears them (transient only), adds boundary and source terms through LoadSet, and builds each
''' 8-node element with ElemMatrix then Store. It then imposes fixed temperatures with RestCond and
''' solves with Solver1, the last-row division and Solver2. The class-level arrays Shape, Ds, Dt,
''' Dx, Dy, XG, YG and TG are scratch shared between helpers, so each shape routine must run
''' immediately before the routine that reads its results. Transient runs keep the previous
''' temperatures in TUx, grow the increment Dtime from DtimeInit up to the output or step length,
''' and record minimum and maximum temperatures for the closing summary.
''' </summary>
Public Class Th2DCal4
    ''' <summary>
    ''' Result file writer: opened in ResFile1U, written by ResFile2 to ResFile4 and the Load
    ''' handler, closed at the end of the Load handler.
    ''' </summary>
    Dim SwK As System.IO.StreamWriter
    ''' <summary>
    ''' Clamp mode set in InitialSet1 and used by TempCheck: 1 raises temperatures below TempIniMin,
    ''' -1 lowers those above TempIniMax, 0 leaves them alone.
    ''' </summary>
    Dim KTempCond As Integer
    ''' <summary>
    ''' Progress counters: Fw2 is the full scale (100) and Fw1 grows with each finished output time,
    ''' driving ProgressBar1.
    ''' </summary>
    Dim Fw1 As Single
    Dim Fw2 As Single
    ''' <summary>
    ''' Extremes of the initial temperatures, found in InitialSet1 and used as clamp limits by
    ''' TempCheck.
    ''' </summary>
    Dim TempIniMax As Single
    Dim TempIniMin As Single
    ''' <summary>
    ''' Index 1 holds the node number (original numbering) of the lowest recorded temperature, index
    ''' 2 that of the highest.
    ''' </summary>
    Dim KTempRange(2) As Integer
    ''' <summary>
    ''' Derivatives of the shape functions with respect to the local coordinates s and t; the side
    ''' routines reuse Ds(1..3) for the 3-node edge, overwriting element values.
    ''' </summary>
    Dim Ds(8) As Double
    Dim Dt(8) As Double
    ''' <summary>
    ''' Global x and y derivatives of the 8 shape functions at the current Gauss point, computed by
    ''' JacobElem from Ds, Dt and the inverse Jacobian.
    ''' </summary>
    Dim Dx(8) As Double
    Dim Dy(8) As Double
    ''' <summary>
    ''' Element matrix; only the upper triangle (column index not less than row index) is filled and
    ''' read.
    ''' </summary>
    Dim Ek(8, 8) As Double
    ''' <summary>
    ''' Element load vector from internal heat generation in QHeat.
    ''' </summary>
    Dim Qq(8) As Double
    ''' <summary>
    ''' Shape values at the current point: all 8 for an element, only the first 3 for an edge
    ''' evaluated by SideJacob or SideJacobS.
    ''' </summary>
    Dim Shape(8) As Double
    ''' <summary>
    ''' Edge shape values for the second surface of a radiation pair in RadGroup.
    ''' </summary>
    Dim Shape2(3) As Double
    ''' <summary>
    ''' Element nodal temperatures from Tu at the start of ElemMatrix; RadGroup reuses the first
    ''' three for the first edge.
    ''' </summary>
    Dim TE(8) As Double
    Dim TE2(3) As Double
    ''' <summary>
    ''' Element nodal temperatures from TUx, the values before the current increment; filled only
    ''' when Mstat &gt; 0.
    ''' </summary>
    Dim TEb(8) As Double
    ''' <summary>
    ''' Lowest (1) and highest (2) rounded temperatures written so far; TTempRange keeps the time at
    ''' which each was found.
    ''' </summary>
    Dim TempRange(2) As Single
    ''' <summary>
    ''' Global right-hand side, indexed by renumbered equation number, sized Nall in InitialSet1.
    ''' </summary>
    Dim Tf() As Double
    ''' <summary>
    ''' Element right-hand side for transient runs, combining capacity and half-conductance terms on
    ''' the previous temperatures.
    ''' </summary>
    Dim TfE(8) As Double
    ''' <summary>
    ''' Position and temperature interpolated at Gauss points, indexed by the running Gauss counter:
    ''' up to 9 for the 3x3 element rule, or the edge Gauss index.
    ''' </summary>
    Dim TG(9) As Double
    Dim TG2(3) As Double
    Dim TTempRange(2) As Single
    ''' <summary>
    ''' Symmetric banded global matrix: entry (i, j) with j &gt;= i is kept at Tk(i, j - i + 1), so
    ''' column 1 is the diagonal and mb columns are kept per row.
    ''' </summary>
    Dim Tk(,) As Double
    ''' <summary>
    ''' Temperatures at the start of the current increment, copied from Tu before each transient
    ''' assembly.
    ''' </summary>
    Dim TUx() As Double
    ''' <summary>
    ''' Pivot row of Solver1 divided by its diagonal, indexed by band column.
    ''' </summary>
    Dim Ua() As Double
    ''' <summary>
    ''' Coordinates of the three nodes of the second edge of a radiation pair in RadGroup.
    ''' </summary>
    Dim XE2(3) As Single
    Dim YE2(3) As Single
    ''' <summary>
    ''' Global coordinates of Gauss points, indexed like TG.
    ''' </summary>
    Dim XG(9) As Double
    Dim YG(9) As Double
    Dim XG2(3) As Double
    Dim YG2(3) As Double

    ''' <summary>
    ''' Returns the largest absolute change between Tu and TUx over all Nall equations, or 0 when
    ''' Nall &lt; 1; the Load handler uses it to decide whether the increment may double.
    ''' </summary>
    Private Sub DtempCalc(ByRef dtempx As Double)
        Dim dt As Double
        Dim i As Integer

        dtempx = 0.0#
        For i = 1 To Th2DCom.Nall
            dt = Math.Abs(Th2DCom.Tu(i) - TUx(i))
            If dt > dtempx Then
                dtempx = dt
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds Ek and, for transient runs, TfE for element ie by Ngaus x Ngaus Gauss quadrature,
    ''' then fills NPrefer with the global equation of each local unknown so Store can scatter them.
    ''' A kind above 0 scales the heat capacity by RateDumy, which the Load handler uses for the
    ''' dummy material. Ek and TfE are overwritten on every call, so Store must follow before the
    ''' next element.
    ''' </summary>
    Private Sub ElemMatrix(ByVal kind As Integer, ByVal ie As Integer)
        Dim k As Integer
        Dim ki As Integer
        Dim kn As Integer
        Dim j As Integer
        ' Gathers node coordinates and current temperatures through Kcomp; TE feeds the
        ' Gauss-point temperature that selects material properties.
        For k = 1 To 8
            kn = Th2DCom.NNelem(ie, k)
            Th2DCom.XE(k) = Th2DCom.X(kn)
            Th2DCom.YE(k) = Th2DCom.Y(kn)
            ki = Th2DCom.Kcomp(kn)
            TE(k) = Th2DCom.Tu(ki)
            If Th2DCom.Mstat > 0 Then
                TEb(k) = TUx(ki)
            End If
        Next
        Dim ig As Integer
        Dim jg As Integer
        Dim ki2 As Integer
        Dim j2 As Integer
        Dim kdiv As Integer
        Dim dcap As Double
        Dim ESum As Double
        Dim vs As Double
        Dim vdx As Double
        Dim den As Double
        Dim kmat As Integer
        Dim dj As Double
        Dim cond As Double
        Dim ts As Double
        Dim tempg As Double

        ' Only the upper triangle is cleared because only it is accumulated and read by Store.
        For j = 1 To Th2DCom.Nvar
            For k = j To Th2DCom.Nvar
                Ek(j, k) = 0.0#
            Next
            TfE(j) = 0.0#
        Next
        kmat = Th2DCom.NumMat(ie)
        ' ki counts Gauss points across both loops: with Ngaus = 3 it runs 1 to 9, indexing XG, YG
        ' and TG.
        ki = 0
        For ig = 1 To Th2DCom.Ngaus
            vs = Th2DCom.PosGaus(ig)
            For jg = 1 To Th2DCom.Ngaus
                ts = Th2DCom.PosGaus(jg)
                ki = ki + 1
                ' ShapeFunc must come first, since JacobElem reads Shape, Ds and Dt and writes Dx,
                ' Dy and TG(ki).
                ShapeFunc(vs, ts)
                JacobElem(ie, ki, dj)
                ESum = dj * Th2DCom.WeightG(ig) * Th2DCom.WeightG(jg)
                ' Ntype 4 weights by 2π times the x coordinate of the Gauss point.
                If Th2DCom.Ntype = 4 Then
                    ESum = ESum * Dpai * XG(ki)
                End If
                ' Material properties are chosen from the temperature interpolated at this Gauss
                ' point, so they can differ between points of one element.
                tempg = TG(ki)
                StateCalc(kmat, kdiv, tempg)
                dcap = Th2DCom.Rou(kmat) * Th2DCom.Cspec(kmat, kdiv)
                ' Dummy elements (kind 1) keep conductivity but use a capacity scaled by RateDumy.
                If kind > 0 Then
                    dcap = dcap * Th2DCom.RateDumy
                End If
                cond = Th2DCom.Rlamda(kmat, kdiv)
                For j = 1 To Th2DCom.Nvar
                    For k = j To Th2DCom.Nvar
                        ' Conduction term cond * (dNj/dx dNk/dx + dNj/dy dNk/dy) times the
                        ' integration weight and Jacobian.
                        vdx = cond * (Dx(j) * Dx(k) + Dy(j) * Dy(k)) * ESum
                        ' In transient runs half the conductance goes into Ek and the other half
                        ' acts on the previous temperatures in TfE, a centred (theta = 0.5) time
                        ' scheme.
                        If Th2DCom.Mstat > 0 Then
                            vdx = 0.5 * vdx
                        End If
                        Ek(j, k) = Ek(j, k) + vdx
                        If Th2DCom.Mstat > 0 Then
                            TfE(j) = TfE(j) - vdx * TEb(k)
                            ' Consistent capacity term rho * c * Nj * Nk / Dtime, added to both
                            ' sides so the previous temperatures TEb drive the new ones.
                            den = dcap * Shape(j) * Shape(k) * ESum / Th2DCom.Dtime
                            Ek(j, k) = Ek(j, k) + den
                            TfE(j) = TfE(j) + den * TEb(k)
                            ' The loop visits only k >= j, so the symmetric contribution of node j
                            ' to row k is added here; the diagonal is added once.
                            If j <> k Then
                                TfE(k) = TfE(k) - vdx * TEb(j) + den * TEb(j)
                            End If
                        End If
                    Next
                Next
            Next
        Next
        ' Maps local unknowns to global equations: with Ndim = 1, local unknown j gets Kcomp of
        ' element node j, e.g. Kcomp = 5 gives NPrefer(j) = 5.
        k = 0
        For j = 1 To 8
            kn = Th2DCom.NNelem(ie, j)
            ki2 = Th2DCom.Ndim * (Th2DCom.Kcomp(kn) - 1)
            For j2 = 1 To Th2DCom.Ndim
                k = k + 1
                ki2 = ki2 + 1
                Th2DCom.NPrefer(k) = ki2
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds prescribed side heat flux for step istep over each 3-node flux edge, subtracting Pnorm
    ''' * Nj * ds from Tf, so a positive Pnorm lowers the right-hand side.
    ''' </summary>
    Private Sub HeatFluxSet(ByVal istep As Integer)
        Dim j As Integer
        Dim ki As Integer
        Dim kn As Integer
        Dim pflux As Single
        Dim ds As Double

        For i = 1 To Th2DCom.Nflux
            For j = 1 To 3
                kn = Th2DCom.Kpflux(i, j)
                Th2DCom.XE(j) = Th2DCom.X(kn)
                Th2DCom.YE(j) = Th2DCom.Y(kn)
            Next
            pflux = Th2DCom.Pnorm(i, istep)
            For ig = 1 To Th2DCom.Ngaus
                ' SideJacob sets Shape(1..3) for the edge at this Gauss point and returns ds
                ' already multiplied by the Gauss weight.
                SideJacob(ig, ds)
                For j = 1 To 3
                    ki = Th2DCom.Kcomp(Th2DCom.Kpflux(i, j))
                    Tf(ki) = Tf(ki) - pflux * Shape(j) * ds
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds convection on each 3-node ambient edge for step istep: alpha * ds * Nj * Nk into Tk and
    ''' alpha * ds * TempAmb * Nj into Tf.
    ''' </summary>
    Private Sub HeatTrans(ByVal istep As Integer)
        Dim j As Integer
        Dim jg As Integer
        Dim ki As Integer
        Dim kj As Integer
        Dim kn As Integer
        Dim alp As Single
        Dim ds As Double
        Dim con As Double
        Dim fv As Double
        Dim ftemp As Single

        For i = 1 To Th2DCom.Namb
            For j = 1 To 3
                kn = Th2DCom.Kpamb(i, j)
                Th2DCom.XE(j) = Th2DCom.X(kn)
                Th2DCom.YE(j) = Th2DCom.Y(kn)
            Next
            alp = Th2DCom.Alpha(i, istep)
            ftemp = Th2DCom.TempAmb(i, istep)
            For ig = 1 To Th2DCom.Ngaus
                SideJacob(ig, ds)
                ' con holds the coefficient times length element and weight; fv also carries the
                ' ambient temperature for the right-hand side.
                con = alp * ds
                fv = con * ftemp
                For j = 1 To 3
                    ki = Th2DCom.Kcomp(Th2DCom.Kpamb(i, j))
                    Tf(ki) = Tf(ki) + fv * Shape(j)
                Next
                For j = 1 To 3
                    For jg = j To 3
                        ki = Th2DCom.Kcomp(Th2DCom.Kpamb(i, j))
                        kj = Th2DCom.Kcomp(Th2DCom.Kpamb(i, jg))
                        ' Only the upper band is stored, so the pair is ordered first: ki = 7 and
                        ' kj = 5 become ki = 5, kj = 7, which lands in Tk(5, 3).
                        If ki > kj Then
                            Dim kb As Integer
                            kb = ki
                            ki = kj
                            kj = kb
                        End If
                        Tk(ki, kj - ki + 1) = Tk(ki, kj - ki + 1) + con * Shape(j) * Shape(jg)
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets unknown counts, allocates Tf and Tu, places initial temperatures by Kcomp, prepares
    ''' transient state and clamp mode, and loads the 3-point Gauss rule. It must run after Kcomp
    ''' has its final renumbering.
    ''' </summary>
    Private Sub InitialSet1()
        Th2DCom.Nvar = 8
        ' Nall is the number of global unknowns, Ndim per node.
        Th2DCom.Nall = Th2DCom.Ndim * Th2DCom.Npoint ''節点自由度

        ''各ノードコンポーネントの計算結果のめもり内保持サイズの設定
        ReDim Th2DCom.NPrefer(Th2DCom.Nvar)
        ReDim Tf(Th2DCom.Nall)
        ReDim Th2DCom.Tu(Th2DCom.Nall)

        ' With InitData <= 0, Tu keeps the zeros left by ReDim.
        If Th2DCom.InitData > 0 Then
            For i = 1 To Th2DCom.Npoint
                Th2DCom.Tu(Th2DCom.Kcomp(i)) = Th2DCom.TempInit(i)
            Next
        End If
        Dim ka As Integer
        Dim tempmax As Single
        Dim tempmin2 As Single
        Dim pflux As Single
        ' Transient start: TUx begins equal to Tu, and the initial extremes are found for the
        ' optional clamp.
        If Th2DCom.Mstat > 0 Then ''非定常の場合の初期化処理
            ReDim TUx(Th2DCom.Nall)
            For i = 1 To Th2DCom.Nall
                TUx(i) = Th2DCom.Tu(i)
            Next
            Th2DCom.CondTempCheck(ka, tempmax, tempmin2)
            ' The first value seeds both extremes; later values update at most one of them.
            For i = 1 To Th2DCom.Nall
                If (i = 1) Then
                    TempIniMax = CSng(TUx(i))
                    TempIniMin = CSng(TUx(i))
                ElseIf (TUx(i) < TempIniMin) Then
                    TempIniMin = CSng(TUx(i))
                ElseIf (TUx(i) > TempIniMax) Then
                    TempIniMax = CSng(TUx(i))
                End If
            Next
            ' CondTempCheck returns ka and the limit temperatures; a clamp mode is chosen only
            ' when ka > 0 and the initial range exceeds a limit.
            KTempCond = 0
            If (ka > 0) Then ''温度制限入力ありの場合
                If (TempIniMin < tempmin2) Then ''最低初期温度が最低制限温度より低い場合
                    KTempCond = 1
                ElseIf (TempIniMax > tempmax) Then ''最高初期温度が最高制限温度より高い場合
                    KTempCond = -1
                End If
            End If

            ' The clamp is dropped if any flux in any step has the matching sign: a positive Pnorm
            ' in mode 1 or a negative one in mode -1. Exit For leaves only the step loop, so the
            ' outer check ends the search.
            If (KTempCond <> 0 And Th2DCom.Nflux > 0) Then
                For i = 1 To Th2DCom.Nflux
                    For j = 1 To Th2DCom.Nstep
                        pflux = Th2DCom.Pnorm(i, j)
                        If (KTempCond > 0 And pflux > 0) Then
                            KTempCond = 0
                            Exit For
                        End If
                        If (KTempCond < 0 And pflux < 0) Then
                            KTempCond = 0
                            Exit For
                        End If
                    Next
                    If KTempCond = 0 Then Exit For
                Next
            End If
        End If

        'Gause(8点)の場合の設定
        Th2DCom.PosGaus(3) = 7.745967E-01
        ' Three-point Gauss-Legendre rule: points -sqrt(0.6), 0, +sqrt(0.6) with weights 5/9, 8/9,
        ' 5/9.
        Th2DCom.PosGaus(1) = -Th2DCom.PosGaus(3)
        Th2DCom.PosGaus(2) = 0.000000E+00
        Th2DCom.WeightG(1) = 5.555556E-01
        Th2DCom.WeightG(3) = Th2DCom.WeightG(1)
        Th2DCom.WeightG(2) = 8.888889E-01
        Return
    End Sub
    ''' <summary>
    ''' Interpolates XG, YG and TG at Gauss point kg from Shape, forms the Jacobian determinant dj
    ''' from Ds and Dt, and converts Ds and Dt into global derivatives Dx and Dy. A non-positive dj
    ''' shows a message and End stops the whole application.
    ''' </summary>
    Private Sub JacobElem(ByVal ie As Integer, ByVal kg As Integer, ByRef dj As Double)
        Dim i As Integer
        XG(kg) = 0.0#
        YG(kg) = 0.0#
        TG(kg) = 0.0#
        For i = 1 To 8
            XG(kg) = XG(kg) + Th2DCom.XE(i) * Shape(i)
            YG(kg) = YG(kg) + Th2DCom.YE(i) * Shape(i)
            TG(kg) = TG(kg) + TE(i) * Shape(i)
        Next
        Dim dxds As Single
        Dim dyds As Single
        Dim dxdt As Single
        Dim dydt As Single
        Dim tempc As String
        dxds = 0.0#
        dyds = 0.0#
        dxdt = 0.0#
        dydt = 0.0#

        For i = 1 To 8
            dxds = dxds + Ds(i) * Th2DCom.XE(i)
            dyds = dyds + Ds(i) * Th2DCom.YE(i)
            dxdt = dxdt + Dt(i) * Th2DCom.XE(i)
            dydt = dydt + Dt(i) * Th2DCom.YE(i)
        Next
        ' The straight square with corners (0,0), (2,0), (2,2), (0,2) in counterclockwise order
        ' gives dxds = dydt = 1 and dj = 1, so four points of weight sum 4 integrate area 4.
        ' Clockwise node order gives a negative dj.
        dj = dxds * dydt - dyds * dxdt
        If dj <= 0 Then
            tempc = "計算実行エラー"
            MsgBox("要素" & LTrim(Str(ie)) & "（ガウス点" & LTrim(Str(kg)) & _
            "）でヤコビアン面積が負か０になりました。", _
            MsgBoxStyle.OkOnly, tempc)
            End
        End If
        Dim dj1 As Single
        Dim dj2 As Single
        Dim dj3 As Single
        Dim dj4 As Single
        ' Entries of the inverse Jacobian, so dN/dx = (dydt dN/ds - dyds dN/dt) / dj and similarly
        ' for y.
        dj1 = dydt / dj
        dj2 = -dyds / dj
        dj3 = -dxdt / dj
        dj4 = dxds / dj
        For i = 1 To 8
            Dx(i) = dj1 * Ds(i) + dj2 * Dt(i)
            Dy(i) = dj3 * Ds(i) + dj4 * Dt(i)
        Next
    End Sub

    ''' <summary>
    ''' Adds all loads of step istep into Tf and Tk: flux, convection, internal heat and, only for
    ''' transient runs, radiation to surroundings and between surfaces, which are linearised around
    ''' the last solved Tu. Callers run it after Tk and Tf are zeroed and before RestCond.
    ''' </summary>
    Private Sub LoadSet(ByVal istep As Integer)
        If Th2DCom.Nflux > 0 Then
            HeatFluxSet(istep)
        End If
        If Th2DCom.Namb > 0 Then
            HeatTrans(istep)
        End If
        If Th2DCom.Mstat > 0 And Th2DCom.Nrad > 0 Then
            Radiation(istep)
        End If
        If Th2DCom.Nqint > 0 Then
            QHeat(istep)
        End If
        If Th2DCom.Mstat > 0 And Th2DCom.NradG > 0 Then
            RadGroup()
        End If
    End Sub

    ''' <summary>
    ''' For each element with material KmatDumy, resets every node's Tu and TUx to its TempInit;
    ''' nodes shared with other elements are reset too. The Load handler calls it when a new cycle
    ''' begins.
    ''' </summary>
    Private Sub MatInitTemp()
        For ie As Integer = 1 To Th2DCom.Nelem
            If Th2DCom.NumMat(ie) = Th2DCom.KmatDumy Then
                'ダミー化要素
                For i As Integer = 1 To 8
                    Dim kn As Integer = Th2DCom.NNelem(ie, i)  '要素に含まれる節点番号
                    Dim ks As Integer = Th2DCom.Kcomp(kn)
                    Th2DCom.Tu(ks) = Th2DCom.TempInit(kn)  'ダミー化後は、同じ要素材料でも、初期温度を使用する
                    TUx(ks) = Th2DCom.Tu(ks)
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Adds internal heat generation Qint for step istep over each listed element, integrating qow
    ''' * Ni with the same quadrature and Ntype 4 factor as ElemMatrix.
    ''' </summary>
    Private Sub QHeat(ByVal istep As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim ki As Integer
        Dim kjg As Integer
        Dim kn As Integer
        Dim qow As Double
        Dim dj As Double
        Dim vs As Double
        Dim ts As Double
        Dim cs As Double
        For k = 1 To Th2DCom.Nqint
            ki = Th2DCom.Kelemq(k)
            qow = Th2DCom.Qint(k, istep)
            For j = 1 To 8
                kn = Th2DCom.NNelem(ki, j)
                Th2DCom.XE(j) = Th2DCom.X(kn)
                Th2DCom.YE(j) = Th2DCom.Y(kn)
            Next
            For i = 1 To 8
                Qq(i) = 0.0#
            Next
            kjg = 0
            For ig = 1 To Th2DCom.Ngaus
                vs = Th2DCom.PosGaus(ig)
                For jg = 1 To Th2DCom.Ngaus
                    ts = Th2DCom.PosGaus(jg)
                    kjg = kjg + 1
                    ShapeFunc(vs, ts)
                    ' JacobElem also checks the Jacobian sign, so a badly shaped heated element
                    ' ends the run here.
                    JacobElem(ki, kjg, dj)
                    cs = dj * Th2DCom.WeightG(ig) * Th2DCom.WeightG(jg)
                    If Th2DCom.Ntype = 4 Then
                        cs = cs * Dpai * XG(kjg)
                    End If
                    For i = 1 To 8
                        Qq(i) = Qq(i) + qow * Shape(i) * cs
                    Next
                Next
            Next
            ' The element vector is scattered through Kcomp, summing at nodes shared by
            ' neighbours.
            For j = 1 To 8
                kn = Th2DCom.Kcomp(Th2DCom.NNelem(ki, j))
                Tf(kn) = Tf(kn) + Qq(j)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Adds linearised grey-surface radiation between every pair of 3-node sides within each
    ''' radiation group, integrating over pairs of Gauss points. Each side receives rcoef * Ni * Nj
    ''' on its own nodes in Tk and rcoef * Ni times the other side's Gauss temperature in Tf, so the
    ''' partner's temperature enters as a known value from the last Tu.
    ''' </summary>
    Private Sub RadGroup()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ks As Integer
        Dim kf As Integer
        Dim kg As Integer
        Dim m1 As Integer
        Dim m2 As Integer
        Dim backm As Integer
        Dim epss As Double
        Dim ds As Double
        Dim ds2 As Double
        Dim sigma As Double
        Dim fa As Double
        Dim epss2 As Double
        Dim ka() As Integer
        Dim ka2() As Integer
        Dim Ria(2) As Double
        Dim tb1(2) As Double
        Dim vd1(2) As Double
        Dim vd2(2) As Double
        Dim ts1 As Double
        Dim ts2 As Double
        Dim vfarea As Double
        Dim rcoef As Double
        Dim vfac As Double
        Dim minview As Double

        ReDim ka(3)
        ReDim ka2(3)
        minview = Math.Cos(1.5533431768417358)
        For k = 1 To Th2DCom.NradG
            ' j2 starts after j, so each unordered pair of sides is handled once; a group with
            ' fewer than two sides adds nothing.
            For j = 1 To Th2DCom.NumRad(k) - 1
                backm = j
                epss = Th2DCom.EpsRad(k, j)
                ' TE is loaded from Tu so that SideJacob yields TG(i), the first side's
                ' temperature at its Gauss point.
                For i = 1 To 3
                    ka(i) = Th2DCom.MemRad(k, j, i)
                    Th2DCom.XE(i) = Th2DCom.X(ka(i))
                    Th2DCom.YE(i) = Th2DCom.Y(ka(i))
                    TE(i) = Th2DCom.Tu(Th2DCom.Kcomp(ka(i)))
                Next
                For j2 = backm + 1 To Th2DCom.NumRad(k)
                    epss2 = Th2DCom.EpsRad(k, j2)
                    For i = 1 To 3
                        ka2(i) = Th2DCom.MemRad(k, j2, i)
                        XE2(i) = Th2DCom.X(ka2(i))
                        YE2(i) = Th2DCom.Y(ka2(i))
                        TE2(i) = Th2DCom.Tu(Th2DCom.Kcomp(ka2(i)))
                    Next

                    For i = 1 To Th2DCom.Ngaus
                        ts1 = Th2DCom.PosGaus(i)
                        ' VectorCalc moves Shape, Ds, XG(i) and YG(i) to the point
                        ' PosGaus(i)+0.01, so SideJacob comes after it and sets them, and TG(i),
                        ' at the Gauss point. Likewise VectorCalc(1) and SideJacob2 below.
                        Call VectorCalc(0, i, vd1) ''左側
                        SideJacob(i, ds)
                        For i2 = 1 To Th2DCom.Ngaus
                            ts2 = Th2DCom.PosGaus(i2)
                            Call VectorCalc(1, i2, vd2) ''右側
                            SideJacob2(i2, ds2)
                            Call VectorCalG(i, i2, sigma, tb1)
                            ' Ria(1) is the cosine between side 1's normal and the line towards
                            ' side 2's point; Ria(2) uses the reversed line with side 2's normal.
                            Ria(1) = vd1(1) * tb1(1) + vd1(2) * tb1(2)
                            Ria(2) = -(vd2(1) * tb1(1) + vd2(2) * tb1(2))
                            ' Skips point pairs that face away from each other or nearly graze.
                            ' minview is cos(1.5533 rad), about 0.0175. Continue For skips only
                            ' this pair, so the later Gauss points of side 2 are still tried.
                            If (Ria(1) < minview Or Ria(2) < minview) Then Continue For
                            ' sigma still holds the squared distance from VectorCalG at this
                            ' point. It is overwritten on the next line with the linearised
                            ' radiation coefficient, so these two lines must stay in this order.
                            ' vfac is cos1·cos2/(π r²)·ds2, and vfarea = ds·vfac is this pair's
                            ' area-weighted view factor.
                            vfac = Ria(1) * Ria(2) / (Pai * sigma) * ds2
                            vfarea = ds * vfac
                            sigma = Th2DCom.SigmaG * (TG(i) + TG2(i2)) * (TG(i) ^ 2 + TG2(i2) ^ 2)
                            ' Series resistance of two grey surfaces: surface 1, the view factor,
                            ' then surface 2. An emissivity of zero makes fa infinite in Double
                            ' arithmetic, so rcoef becomes 0 and the pair exchanges nothing.
                            fa = (1.0# - epss) / (epss * ds) + 1.0# / vfarea + (1.0# - epss2) / (epss2 * ds2)
                            ' With both emissivities 1 the surface terms vanish and rcoef = sigma
                            ' * vfarea; with ds = ds2 = 1 and both emissivities 0.5, fa = 1 +
                            ' 1/vfarea + 1.
                            rcoef = sigma / fa

                            For m1 = 1 To 3
                                For m2 = m1 To 3
                                    ks = Th2DCom.Kcomp(ka(m1))
                                    kf = Th2DCom.Kcomp(ka(m2))
                                    If (ks > kf) Then
                                        kg = ks
                                        ks = kf
                                        kf = kg
                                    End If
                                    ' Same upper-band ordering as HeatTrans before adding to Tk.
                                    Tk(ks, kf - ks + 1) = Tk(ks, kf - ks + 1) + rcoef * Shape(m1) * Shape(m2)
                                Next
                                ks = Th2DCom.Kcomp(ka(m1))
                                Tf(ks) = Tf(ks) + rcoef * Shape(m1) * TG2(i2)
                            Next

                            For m1 = 1 To 3
                                For m2 = m1 To 3
                                    ks = Th2DCom.Kcomp(ka2(m1))
                                    kf = Th2DCom.Kcomp(ka2(m2))
                                    If (ks > kf) Then
                                        kg = ks
                                        ks = kf
                                        kf = kg
                                    End If
                                    Tk(ks, kf - ks + 1) = Tk(ks, kf - ks + 1) + rcoef * Shape2(m1) * Shape2(m2)
                                Next
                                ks = Th2DCom.Kcomp(ka2(m1))
                                ' Side 2 gets the symmetric treatment with Shape2 and side 1's
                                ' Gauss temperature TG(i).
                                Tf(ks) = Tf(ks) + rcoef * Shape2(m1) * TG(i)
                            Next

                        Next
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds linearised radiation from each 3-node edge to surroundings at TempRad for step istep,
    ''' using the last solved Tu interpolated at each Gauss point.
    ''' </summary>
    Private Sub Radiation(ByVal istep As Integer)
        Dim j As Integer
        Dim jg As Integer
        Dim ki As Integer
        Dim kj As Integer
        Dim kn As Integer
        Dim rrate As Double
        Dim ds As Double
        Dim con As Double
        Dim fv As Double
        Dim taver As Double
        Dim trad As Double

        For i = 1 To Th2DCom.Nrad
            For j = 1 To 3
                kn = Th2DCom.Kprad(i, j)
                Th2DCom.XE(j) = Th2DCom.X(kn)
                Th2DCom.YE(j) = Th2DCom.Y(kn)
            Next
            rrate = Th2DCom.RadRate(i, istep)
            trad = Th2DCom.TempRad(i, istep)
            For ig = 1 To Th2DCom.Ngaus
                SideJacob(ig, ds)
                taver = 0.0#
                For j = 1 To 3
                    kn = Th2DCom.Kcomp(Th2DCom.Kprad(i, j))
                    taver = taver + Shape(j) * Th2DCom.Tu(kn)
                Next
                ' Uses (T + Tr)(T^2 + Tr^2)(Tr - T) = Tr^4 - T^4, so con * (Tr - T) equals rrate *
                ' ds * (Tr^4 - T^4) at the linearisation temperature.
                con = rrate * ds * (taver + trad) * (taver * taver + trad * trad)
                fv = con * trad
                For j = 1 To 3
                    ki = Th2DCom.Kcomp(Th2DCom.Kprad(i, j))
                    Tf(ki) = Tf(ki) + fv * Shape(j)
                Next
                For j = 1 To 3
                    For jg = j To 3
                        ki = Th2DCom.Kcomp(Th2DCom.Kprad(i, j))
                        kj = Th2DCom.Kcomp(Th2DCom.Kprad(i, jg))
                        If ki > kj Then
                            Dim kh As Integer
                            kh = ki
                            ki = kj
                            kj = kh
                        End If
                        Tk(ki, kj - ki + 1) = Tk(ki, kj - ki + 1) + con * Shape(j) * Shape(jg)
                    Next
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Draws the estimated remaining wall time in PictureBox1. b1 is the simulated time that took
    ''' b2 wall seconds; b2 &lt; 0 is shifted by one day. rema is the simulated time still to go:
    ''' for Nstep = 1 the output counts are converted via TimeMax, e.g. TimeMax = 100, Ntime = 10,
    ''' output 4 gives rema = 60, and with b1 = 2, b2 = 0.5, remasec = 15 seconds.
    ''' </summary>
    Private Sub ReqTime(ByVal rmesh As Single, ByVal rmeshsum As Single, ByVal b1 As Double, ByVal b2 As Single)
        Dim gr As Graphics
        Dim idsp As String
        gr = PictureBox1.CreateGraphics
        Dim tima As String
        idsp = ""
        If b2 < 0 Then
            b2 = b2 + 86400.0#
        End If
        Dim rema As Single
        rema = rmeshsum - rmesh
        If Th2DCom.Nstep = 1 Then
            rema = Th2DCom.TimeMax * rema / rmeshsum
        End If
        Dim remasec As Single
        remasec = b2 * rema / b1
        Call TimConv(idsp, remasec)
        tima = "残り " & idsp
        gr.Clear(Color.White)
        Dim fo As New Font("ＭＳ ゴシック", 9)
        gr.DrawString(tima, fo, Brushes.Black, 1, 1)
        fo.Dispose()
        gr.Dispose()
    End Sub
    ''' <summary>
    ''' Creates the result file at Fy, replacing any existing file, and writes the header: title,
    ''' input file, analysis kind and the time and dummy-material settings.
    ''' </summary>
    Private Sub ResFile1U()
        SwK = New System.IO.StreamWriter(Th2DCom.Fy)
        SwK.WriteLine("＜＜２次元熱伝導解析の計算結果＞＞")
        SwK.WriteLine(Th2DCom.Title)
        Dim tempc As String
        tempc = "［入力データファイル］," & Th2DCom.Fm
        SwK.WriteLine(tempc)
        tempc = "解析種類（0:定常、1:非定常）," & Str(Th2DCom.Mstat)
        SwK.WriteLine(tempc)
        If (Th2DCom.Mstat > 0) Then
            Dim tempc2 As String
            Dim tempc3 As String
            ' A single step writes end time and output count on one line; several steps write
            ' cycle count and output interval, then step count on a second line.
            If (Th2DCom.Nstep = 1) Then
                tempc2 = "計算打切り時間" : tempc3 = "出力時間メッシュ数"
                tempc = tempc2 & "," & Str(Th2DCom.TimeMax) & "," & tempc3 & "," & Str(Th2DCom.Ntime)
            Else
                tempc2 = "計算サイクル数" : tempc3 = "出力サイクル間隔"
                Dim tempc4 As String
                tempc4 = "境界条件のステップ数"
                tempc = tempc2 & "," & Str(Th2DCom.Ncycle) & "," & tempc3 & "," & Str(Th2DCom.Idcycle)
                SwK.WriteLine(tempc)
                tempc = tempc4 & "," & Str(Th2DCom.Nstep)
            End If
            SwK.WriteLine(tempc)
            tempc2 = "計算時間間隔の初期値" : tempc3 = "計算1回の温度変化許容値"
            tempc = tempc2 & "," & Str(Th2DCom.DtimeInit) & "," & tempc3 & "," & Str(Th2DCom.DtempMax)
            SwK.WriteLine(tempc)
            If (Th2DCom.Nstep > 1 And Th2DCom.KmatDumy > 0) Then
                tempc2 = "指定ステップ以降ダミー化の材料番号" : tempc3 = "ダミー化開始ステップ番号"
                tempc = tempc2 & "," & Str(Th2DCom.KmatDumy)
                SwK.WriteLine(tempc)
                tempc = tempc3 & "," & Str(Th2DCom.KdumyStart)
                SwK.WriteLine(tempc)
            End If
        End If
        SwK.WriteLine("-----------------------------------------------")
    End Sub
    ''' <summary>
    ''' Writes the results heading and the band width mb found during renumbering.
    ''' </summary>
    Private Sub ResFile2(ByVal mb As Integer)
        Dim tempc As String
        SwK.WriteLine("＊＊＊ 計算結果 ＊＊＊")
        tempc = "バンド幅," & Str(mb)
        SwK.WriteLine(tempc)
    End Sub
    ''' <summary>
    ''' Writes the time header for transient runs, then each node's temperature rounded to two
    ''' decimals in original numbering, reading Tu through Kcomp. It also tracks the extremes: the
    ''' first node seeds them for a steady run or at time 0.
    ''' </summary>
    Private Sub ResFile3(ByVal itime As Integer, ByVal icycle As Integer, ByVal istep As Integer)
        Dim ki As Integer
        Dim kia As Integer
        Dim temp As Single
        Dim tempc As String
        Dim out1 As Integer
        Dim outemp As Single

        If (Th2DCom.Mstat > 0) Then
            If (Th2DCom.Nstep = 1) Then
                tempc = "＜時間メッシュ番号、時間＞"
                tempc = tempc & "," & Str(itime) & "," & Str(Th2DCom.TimeNew)
                SwK.WriteLine(tempc)
            Else
                tempc = "＜サイクル番号、ステップ番号、時間＞"
                tempc = tempc & "," & Str(icycle) & "," & Str(istep) & "," & Str(Th2DCom.TimeNew)
                SwK.WriteLine(tempc)
            End If
        End If
        Dim jk As Integer
        jk = 0
        If (Th2DCom.Mstat = 0) Or (Th2DCom.TimeNew = 0.0#) Then
            jk = 1
        End If

        SwK.WriteLine("＜節点番号、温度＞")
        For kia = 1 To Th2DCom.Npoint
            ki = Th2DCom.Kcomp(kia)
            temp = Th2DCom.Tu(ki)
            ' Int floors, so -3.257 gives out1 = -4, fraction 0.743 scaled to 74.3, CInt 74,
            ' outemp = -3.26; 12.346 gives 12.35.
            out1 = Int(temp)
            outemp = CInt((temp - out1) * 100.0!) / 100.0# + out1
            tempc = Str(kia) & ",  " & Str(outemp)
            SwK.WriteLine(tempc)
            If (jk > 0) Then
                KTempRange(1) = 1 : KTempRange(2) = 1
                TempRange(1) = outemp : TempRange(2) = outemp
                TTempRange(1) = 0.0# : TTempRange(2) = 0.0#
                jk = 0
            ElseIf (outemp < TempRange(1)) Then
                KTempRange(1) = kia
                TempRange(1) = outemp
                TTempRange(1) = Th2DCom.TimeNew
            ElseIf (outemp > TempRange(2)) Then
                KTempRange(2) = kia
                TempRange(2) = outemp
                TTempRange(2) = Th2DCom.TimeNew
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the minimum and maximum summary, padding each field to columns 12, 32 and 44 with
    ''' Space, and copies the same lines into CalcRes, joined by Cr, for the closing message.
    ''' </summary>
    Private Sub ResFile4()
        Dim i As Integer
        Dim tempc As String

        tempc = "-------------------------------------------------------"
        SwK.WriteLine(tempc)
        SwK.WriteLine("＜最低・最高温度データ＞")

        If Th2DCom.Mstat = 0 Then
            tempc = "変数項目、  値、              節点番号"
        Else
            tempc = "変数項目、  値、              節点番号、   時間"
        End If
        SwK.WriteLine(tempc)
        Th2DCom.CalcRes = "＜最低・最高温度データ＞" & Th2DCom.Cr & tempc
        For i = 1 To 2
            If i = 1 Then
                tempc = "TempMin"
            ElseIf i = 2 Then
                tempc = "TempMax"
            End If
            tempc = tempc & ",  "
            tempc = tempc & Space(12 - Len(tempc)) & Str(TempRange(i)) & ",  "
            If Th2DCom.Mstat = 0 Then
                tempc = tempc & Space(32 - Len(tempc)) & Str(KTempRange(i))
            Else
                tempc = tempc & Space(32 - Len(tempc)) & Str(KTempRange(i)) & ",  "
                tempc = tempc & Space(44 - Len(tempc)) & Str(TTempRange(i))
            End If
            SwK.WriteLine(tempc)
            Th2DCom.CalcRes = Th2DCom.CalcRes & Th2DCom.Cr & tempc
        Next
    End Sub

    ''' <summary>
    ''' Fixes equation k at value ub in the banded system: column k times ub moves to the right-hand
    ''' sides of the other rows, the band entries of row and column k are zeroed, and the diagonal
    ''' becomes 1 with Tf(k) = ub. It runs after all assembly so nothing is added back.
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        Dim i As Integer
        Dim j As Integer
        Dim im As Integer
        Dim kb As Integer
        ' Entries (i, k) of rows above k sit at Tk(i, k - i + 1): with mb = 3 and k = 5 these are
        ' Tk(3, 3) and Tk(4, 2).
        If (k > 1) Then ''上流バンド部分
            im = k - mb + 1
            If (im < 1) Then im = 1
            For i = im To k - 1
                j = k - i + 1
                If (ub <> 0.0#) Then Tf(i) = Tf(i) - Tk(i, j) * ub
                Tk(i, j) = 0.0#
            Next
        End If
        ' Row k's own band gives entries (k, k + j - 1); kb stops at the last equation, e.g. k =
        ' Nall - 1 leaves kb = 2.
        If (k < Th2DCom.Nall) Then '下流バンド部分
            kb = mb
            If (k + mb - 1 > Th2DCom.Nall) Then kb = Th2DCom.Nall - k + 1
            For j = 2 To kb
                If (ub <> 0.0#) Then
                    i = k + j - 1
                    Tf(i) = Tf(i) - Tk(k, j) * ub
                End If
                Tk(k, j) = 0.0#
            Next
        End If
        Tk(k, 1) = 1.0#
        Tf(k) = ub
    End Sub

    ''' <summary>
    ''' Evaluates the 8-node quadrilateral shape functions and their s and t derivatives. Odd
    ''' indices are corners counterclockwise from (-1,-1), even indices the midsides between them
    ''' (node 2 at (0,-1), node 8 at (-1,0)). At s = t = 0 each corner value is -1/4 and each
    ''' midside 1/2, summing to 1.
    ''' </summary>
    Private Sub ShapeFunc(ByVal s As Double, ByVal t As Double)
        Dim s2 As Double
        Dim t2 As Double
        Dim ss As Double
        Dim tt As Double
        Dim sst As Double
        Dim sts As Double
        Dim st As Double
        Dim stst As Double
        ss = s * s
        s2 = s * 2.0#
        tt = t * t
        t2 = t * 2.0#
        sst = ss * t
        sts = s * tt
        st = s * t
        stst = st * 2.0#
        Shape(1) = (-1.0# + st + ss + tt - sst - sts) / 4.0#
        Shape(2) = (1.0# - t - ss + sst) / 2.0#
        Shape(3) = (-1.0# - st + ss + tt - sst + sts) / 4.0#
        Shape(4) = (1.0# + s - tt - sts) / 2.0#
        Shape(5) = (-1.0# + st + ss + tt + sst + sts) / 4.0#
        Shape(6) = (1.0# + t - ss - sst) / 2.0#
        Shape(7) = (-1.0# - st + ss + tt + sst - sts) / 4.0#
        Shape(8) = (1.0# - s - tt + sts) / 2.0#
        Ds(1) = (t + s2 - stst - tt) / 4.0#
        Ds(2) = -s + st
        Ds(3) = (-t + s2 - stst + tt) / 4.0#
        Ds(4) = (1.0# - tt) / 2.0#
        Ds(5) = (t + s2 + stst + tt) / 4.0#
        Ds(6) = -s - st
        Ds(7) = (-t + s2 + stst - tt) / 4.0#
        Ds(8) = (-1.0# + tt) / 2.0#
        Dt(1) = (s + t2 - ss - stst) / 4.0#
        Dt(2) = (-1.0# + ss) / 2.0#
        Dt(3) = (-s + t2 - ss + stst) / 4.0#
        Dt(4) = -t - st
        Dt(5) = (s + t2 + ss + stst) / 4.0#
        Dt(6) = (1.0# - ss) / 2.0#
        Dt(7) = (-s + t2 + ss - stst) / 4.0#
        Dt(8) = -t + st
    End Sub

    ''' <summary>
    ''' Evaluates the quadratic 3-node edge at Gauss point ig, with nodes at s = -1, 0, 1 in the
    ''' order 1, 2, 3. Sets Shape and Ds, interpolates XG, YG and TG (from TE), and returns dj =
    ''' edge length element times weight. A straight edge from x = 0 through 1 to 2 gives a length
    ''' element of 1, so the weights 5/9, 8/9, 5/9 sum to length 2.
    ''' </summary>
    Private Sub SideJacob(ByVal ig As Integer, ByRef dj As Double)
        Dim i As Integer
        Dim sd As Double
        Dim s2 As Double
        Dim s1 As Double
        Dim wx As Double
        Dim wy As Double
        s1 = Th2DCom.PosGaus(ig)
        s2 = s1 * 2.0#
        sd = s1 * s1
        Shape(1) = (-s1 + sd) / 2.0#
        Shape(2) = 1.0# - sd
        Shape(3) = (s1 + sd) / 2.0#
        Ds(1) = (-1.0# + s2) / 2.0#
        Ds(2) = -s2
        Ds(3) = (1.0# + s2) / 2.0#
        XG(ig) = 0.0#
        YG(ig) = 0.0#
        TG(ig) = 0.0#
        wx = 0.0#
        wy = 0.0#
        For i = 1 To 3
            XG(ig) = XG(ig) + Th2DCom.XE(i) * Shape(i)
            YG(ig) = YG(ig) + Th2DCom.YE(i) * Shape(i)
            TG(ig) = TG(ig) + TE(i) * Shape(i)
            wx = wx + Ds(i) * Th2DCom.XE(i)
            wy = wy + Ds(i) * Th2DCom.YE(i)
        Next
        dj = Math.Sqrt(wx ^ 2 + wy ^ 2) * Th2DCom.WeightG(ig)
        If Th2DCom.Ntype = 4 Then
            dj = dj * Dpai * XG(ig)
        End If
    End Sub
    ''' <summary>
    ''' Same as SideJacob for the second edge, using XE2, YE2 and TE2 and writing Shape2, XG2, YG2
    ''' and TG2; Ds is shared with SideJacob.
    ''' </summary>
    Private Sub SideJacob2(ByVal ig As Integer, ByRef dj As Double)
        Dim i As Integer
        Dim sd As Double
        Dim s2 As Double
        Dim s1 As Double
        Dim wx As Double
        Dim wy As Double
        s1 = Th2DCom.PosGaus(ig)
        s2 = s1 * 2.0#
        sd = s1 * s1
        Shape2(1) = (-s1 + sd) / 2.0#
        Shape2(2) = 1.0# - sd
        Shape2(3) = (s1 + sd) / 2.0#
        Ds(1) = (-1.0# + s2) / 2.0#
        Ds(2) = -s2
        Ds(3) = (1.0# + s2) / 2.0#
        XG2(ig) = 0.0#
        YG2(ig) = 0.0#
        TG2(ig) = 0.0#
        wx = 0.0#
        wy = 0.0#
        For i = 1 To 3
            XG2(ig) = XG2(ig) + XE2(i) * Shape2(i)
            YG2(ig) = YG2(ig) + YE2(i) * Shape2(i)
            TG2(ig) = TG2(ig) + TE2(i) * Shape2(i)
            wx = wx + Ds(i) * XE2(i)
            wy = wy + Ds(i) * YE2(i)
        Next
        dj = Math.Sqrt(wx ^ 2 + wy ^ 2) * Th2DCom.WeightG(ig)
        If Th2DCom.Ntype = 4 Then
            dj = dj * Dpai * XG2(ig)
        End If
    End Sub
    ''' <summary>
    ''' Edge evaluation at an arbitrary s rather than a Gauss point, returning the tangent (b1, b2);
    ''' it sets XG(ig) and YG(ig) but not TG, and still multiplies dj by the weight of ig.
    ''' </summary>
    Private Sub SideJacobS(ByVal ig As Integer, ByVal s As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef dj As Double)
        Dim i As Integer
        Dim s2 As Double
        Dim ss As Double
        s2 = s * 2.0#
        ss = s * s
        Shape(1) = (-s + ss) / 2.0#
        Shape(2) = 1.0# - ss
        Shape(3) = (s + ss) / 2.0#
        Ds(1) = (-1.0# + s2) / 2.0#
        Ds(2) = -s2
        Ds(3) = (1.0# + s2) / 2.0#
        XG(ig) = 0.0#
        YG(ig) = 0.0#
        b1 = 0.0#
        b2 = 0.0#
        For i = 1 To 3
            XG(ig) = XG(ig) + Th2DCom.XE(i) * Shape(i)
            YG(ig) = YG(ig) + Th2DCom.YE(i) * Shape(i)
            b1 = b1 + Ds(i) * Th2DCom.XE(i)
            b2 = b2 + Ds(i) * Th2DCom.YE(i)
        Next
        dj = Math.Sqrt(b1 ^ 2 + b2 ^ 2) * Th2DCom.WeightG(ig)
        If Th2DCom.Ntype = 4 Then
            dj = dj * Dpai * XG(ig)
        End If
    End Sub
    ''' <summary>
    ''' Second-edge form of SideJacobS, writing Shape2, XG2 and YG2.
    ''' </summary>
    Private Sub SideJacobS2(ByVal ig As Integer, ByVal s As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef dj As Double)
        Dim i As Integer
        Dim s2 As Double
        Dim ss As Double
        s2 = s * 2.0#
        ss = s * s
        Shape2(1) = (-s + ss) / 2.0#
        Shape2(2) = 1.0# - ss
        Shape2(3) = (s + ss) / 2.0#
        Ds(1) = (-1.0# + s2) / 2.0#
        Ds(2) = -s2
        Ds(3) = (1.0# + s2) / 2.0#
        XG2(ig) = 0.0#
        YG2(ig) = 0.0#
        b1 = 0.0#
        b2 = 0.0#
        For i = 1 To 3
            XG2(ig) = XG2(ig) + XE2(i) * Shape2(i)
            YG2(ig) = YG2(ig) + YE2(i) * Shape2(i)
            b1 = b1 + Ds(i) * XE2(i)
            b2 = b2 + Ds(i) * YE2(i)
        Next
        dj = Math.Sqrt(b1 ^ 2 + b2 ^ 2) * Th2DCom.WeightG(ig)
        If Th2DCom.Ntype = 4 Then
            dj = dj * Dpai * XG2(ig)
        End If
    End Sub
    ''' <summary>
    ''' Forward elimination on the symmetric band without pivoting, for rows 1 to Nall - 1. Each
    ''' pivot row is divided into Ua and Tf(k); Tk's row k keeps its original values, which Solver2
    ''' divides by Tk(k, 1) again. The last row is finished by the caller before Solver2.
    ''' </summary>
    Private Sub Solver1(ByVal mb As Integer)
        Dim j As Integer
        Dim k As Integer
        Dim im As Integer
        Dim kb As Integer
        Dim pivot As Double
        Dim kd As Integer
        Dim i As Integer

        ' Lets the form repaint, since the solve runs on the UI thread inside the Load handler.
        Application.DoEvents()
        i = 0

        For k = 1 To Th2DCom.Nall - 1 ''対象行
            kb = mb
            If (k + mb - 1 > Th2DCom.Nall) Then kb = Th2DCom.Nall - k + 1
            pivot = Tk(k, 1)
            For j = 2 To kb
                Ua(j) = Tk(k, j) / pivot  ''上三角行列を作成
            Next
            Tf(k) = Tf(k) / pivot
            ' Tk(k, i0) also stands for the lower entry (kd, k) by symmetry, so it is the
            ' multiplier for row kd.
            For i0 = 2 To kb
                pivot = Tk(k, i0)
                If (pivot <> 0.0#) Then
                    ' kd is the row being reduced and im the band column of global column k + j -
                    ' 1 in that row.
                    kd = i0 + k - 1
                    For j = i0 To kb
                        If (Ua(j) <> 0.0#) Then
                            im = j - i0 + 1
                            Tk(kd, im) = Tk(kd, im) - pivot * Ua(j)
                        End If
                    Next
                    Tf(kd) = Tf(kd) - pivot * Tf(k)
                End If
            Next
            ' i counts to 999 and resets, so events are processed once every 1000 rows.
            If i < 999 Then ''999未満の時,iを1大きくし
                i = i + 1
            Else ''999に達したら画面イベントを処理
                Application.DoEvents()
                i = 0
            End If
        Next
    End Sub
    ''' <summary>
    ''' Back substitution from Nall - 1 down to 1 using the reduced rows; Tu(Nall) must already be
    ''' set. Each Tu(i) = Tf(i) - sum of Tk(i, k) * Tu(i + k - 1) / Tk(i, 1).
    ''' </summary>
    Private Sub Solver2(ByVal mb As Integer)
        Dim k As Integer
        Dim kb As Integer
        Dim j As Integer
        Dim te As Double

        For i = Th2DCom.Nall - 1 To 1 Step -1
            te = 0.0#
            kb = mb
            If i + mb - 1 > Th2DCom.Nall Then kb = Th2DCom.Nall - i + 1
            For k = 2 To kb
                j = k + i - 1
                te = te + Tk(i, k) * Th2DCom.Tu(j)
            Next
            Th2DCom.Tu(i) = Tf(i) - te / Tk(i, 1)
        Next
    End Sub

    ''' <summary>
    ''' Picks the material band kdiv as the first i with tempmesh &lt;= TempMat(kmat, i), else the
    ''' last band: with limits 100, 200, 300, a temperature of 150 gives 2 and 350 gives 3.
    ''' </summary>
    Private Sub StateCalc(ByVal kmat As Integer, ByRef kdiv As Integer, ByVal tempmesh As Double)
        For i = 1 To Th2DCom.NMdiv(kmat)
            kdiv = i
            If (tempmesh <= Th2DCom.TempMat(kmat, i)) Then
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds the upper triangle of Ek into Tk through NPrefer, reordering each pair so the row is
    ''' the smaller equation; Ek's symmetry keeps this valid. In transient runs TfE is added to Tf.
    ''' </summary>
    Private Sub Store()
        Dim ki As Integer
        Dim j As Integer
        Dim kp As Integer

        For n1 = 1 To Th2DCom.Nvar
            For n2 = n1 To Th2DCom.Nvar
                ki = Th2DCom.NPrefer(n1)
                kp = Th2DCom.NPrefer(n2)
                If (ki > kp) Then
                    j = ki
                    ki = kp
                    kp = j
                End If
                Tk(ki, kp - ki + 1) = Tk(ki, kp - ki + 1) + Ek(n1, n2)
            Next
            If Th2DCom.Mstat > 0 Then
                ki = Th2DCom.NPrefer(n1)
                Tf(ki) = Tf(ki) + TfE(n1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clamps every temperature after a transient solve: in mode 1 values below TempIniMin are
    ''' raised to it, otherwise values above TempIniMax are lowered to it.
    ''' </summary>
    Private Sub TempCheck()
        Dim i As Integer

        For i = 1 To Th2DCom.Nall
            If (KTempCond > 0) Then ''初期温度が最低温度より低い場合
                If (Th2DCom.Tu(i) < TempIniMin) Then Th2DCom.Tu(i) = TempIniMin
            Else
                If (Th2DCom.Tu(i) > TempIniMax) Then Th2DCom.Tu(i) = TempIniMax
            End If
        Next
    End Sub
    ''' <summary>
    ''' Formats seconds as hours, minutes and seconds: 3725.4 gives 1 h, 125.4 s left, 2 min, then
    ''' CInt(6.4) = 6 s. Str adds a leading space before each positive number.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        Dim remah As Single
        Dim remamin As Single
        remah = Int(rsec / 3600.0!)
        rsec = rsec - remah * 3600.0!
        remamin = Int(rsec / 60.0!)
        ' The added 1 second keeps the display from showing zero before the work ends.
        rsec = CInt(rsec + 1.0! - remamin * 60.0!)
        tima = Str(remah) & "h" & Str(remamin) & "min" & Str(rsec) & "s"
    End Sub
    ''' <summary>
    ''' Seconds elapsed between two times of day; a different calendar date adds one day.
    ''' 23:59:50.000 to 00:00:05.500 next day gives 86405.5 - 86390 = 15.5.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As DateTime, ByVal date2 As DateTime) As Single
        Dim sec1 As Single
        Dim sec2 As Single

        If (date1.Date <> date2.Date) Then
            sec2 = 86400.0#
        Else
            sec2 = 0.0#
        End If
        sec1 = CSng((3600 * date1.Hour) + (60 * date1.Minute) + date1.Second)
        sec1 = sec1 + CSng(0.001 * date1.Millisecond)
        sec2 = sec2 + (3600 * date2.Hour) + (60 * date2.Minute) + date2.Second
        sec2 = sec2 + CSng(0.001 * date2.Millisecond)
        TimeLap = sec2 - sec1
    End Function
    ''' <summary>
    ''' Returns the unit normal of the first (kind 0) or second edge at Gauss point ig from the
    ''' chord between the points 0.01 before and after it. The chord (zx, zy) becomes (zy, -zx), so
    ''' a chord along +x gives the normal (0, -1).
    ''' </summary>
    Private Sub VectorCalc(ByVal kind As Integer, ByVal ig As Integer, ByRef snbuf() As Double)
        Dim ds As Double
        Dim i As Integer
        Dim vs As Double
        Dim b1 As Double
        Dim b2 As Double
        Dim ds2 As Double
        Dim ts As Double
        Dim sx(2, 2) As Double
        Dim zb(2) As Double
        Dim epss As Double

        '計算は、セグメントのガウス点Pの両端Q,Rで実施
        epss = 0.01 ''ガウス点QとRをどの程度両端に寄せるか
        vs = Th2DCom.PosGaus(ig)
        For i = 1 To 2
            Select Case i
                Case 1
                    ts = vs - epss
                Case 2
                    ts = vs + epss
            End Select
            If (kind = 0) Then ''左側の場合
                SideJacobS(ig, ts, b1, b2, ds)
                sx(i, 1) = XG(ig)
                sx(i, 2) = YG(ig)
            Else ''右側の場合
                SideJacobS2(ig, ts, b1, b2, ds)
                sx(i, 1) = XG2(ig)
                sx(i, 2) = YG2(ig)
            End If
        Next
        For i = 1 To 2
            zb(i) = sx(2, i) - sx(1, i)
        Next
        snbuf(1) = zb(2)
        snbuf(2) = -zb(1)
        ds2 = 0.0#
        For i = 1 To 2
            ds2 = ds2 + snbuf(i) * snbuf(i)
        Next
        ds2 = Math.Sqrt(ds2)
        For i = 1 To 2
            snbuf(i) = snbuf(i) / ds2
        Next
    End Sub
    ''' <summary>
    ''' Returns the squared distance rlen2 and the unit direction from Gauss point ig of the first
    ''' edge to point kg of the second.
    ''' </summary>
    Private Sub VectorCalG(ByVal ig As Integer, ByVal kg As Integer, ByRef rlen2 As Double, ByRef sdbuf() As Double)
        Dim s As Double
        Dim vx As Double
        Dim vy As Double

        vx = XG2(kg) - XG(ig)
        vy = YG2(kg) - YG(ig)
        rlen2 = vx * vx + vy * vy
        s = Math.Sqrt(rlen2)
        sdbuf(1) = vx / s
        sdbuf(2) = vy / s
    End Sub

    ''' <summary>
    ''' Runs the whole analysis when the form loads, then closes the form.
    ''' </summary>
    Private Sub Th2DCal4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tempc As String
        Dim timebuf As String
        Dim kef As Integer
        Dim i As Integer
        Dim nstart As Integer
        Dim kjc As Integer
        Dim kpm As Integer
        Dim kiya As Integer
        Dim kk As Integer
        Dim jstep As Integer
        Dim ifint As Integer
        Dim icycle As Integer
        Dim nextcy As Integer
        Dim iterhalf As Integer
        Dim iend As Integer
        Dim ectime As Single
        Dim mb As Integer
        Dim rpn1 As Single
        Dim ks As Integer
        Dim rr As Single
        Dim rr1 As Single
        Dim timen As Double
        Dim temp As Double
        Dim timsum As Double
        Dim rcsum As Single
        Dim rmesh As Single
        Dim gr As Graphics
        Dim fo As Font
        Dim br As Brush
        Dim ctime As DateTime
        Dim ctime1 As DateTime
        Dim ctime2 As DateTime
        Dim tempopt As Double
        Dim dtempx As Double
        Dim simtime As Double
        Dim simtime1 As Double
        Dim dtime1 As Double
        Dim simtime2 As Double
        Dim trest As Double

        gr = PictureBox2.CreateGraphics
        fo = New Font("ＭＳ ゴシック", 9)
        br = New SolidBrush(Color.Black)
        timebuf = ""
        ' The form is shown and refreshed first because the computation blocks the UI thread; the
        ' periodic DoEvents calls keep it repainting.
        Me.Show()
        Call Th2DCom.TimCal(0, timebuf)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        Me.Refresh()
        '’’''――――初期設定処理 ―――
        Fw1 = 0.0#
        ' Progress runs from Fw1 = 0 up to Fw2 = 100.
        Fw2 = 100.0#
        ResFile1U()
        tempc = "初期設定処理  "
        Th2DCom.TimCal(1, timebuf)
        tempc = tempc & timebuf
        gr.Clear(Color.White)
        gr.DrawString(tempc, fo, br, 1, 1)
        ' Kcomp starts as the identity mapping from node to equation; BandWidth2 and
        ' PnumImproveNew then receive it with the coordinate copies and produce nstart and the
        ' band width mb (diagonal included) used to size Tk.
        Dim xinew(Th2DCom.Npoint) As Single
        Dim yinew(Th2DCom.Npoint) As Single
        Call Th2DCom.AxisValueTreat(xinew, yinew)
        ReDim Th2DCom.Kcomp(Th2DCom.Npoint)
        For i = 1 To Th2DCom.Npoint
            Th2DCom.Kcomp(i) = i
        Next
        Call Th2DCom.BandWidth2(nstart, Th2DCom.Kcomp)
        Call Th2DCom.PnumImproveNew(mb, nstart, xinew, yinew)
        ' InitialSet1 places initial temperatures through Kcomp, so it follows renumbering; ReDim
        ' then leaves Tk zeroed, which the steady path relies on.
        Call InitialSet1()
        ReDim Tk(Th2DCom.Nall, mb)
        ReDim Ua(mb)
        ResFile2(mb)
        If (Th2DCom.Mstat = 0) Then
            ''定常解析の場合'条件は、sub inputdata 参照ステップ数は１固定
            LoadSet(1)
            ' Steady path: a single assembly with step 1 loads.
            tempc = "要素計算中   "
            Th2DCom.TimCal(1, timebuf)
            tempc = tempc & timebuf
            gr.Clear(Color.White)
            gr.DrawString(tempc, fo, br, 1, 1)
            Application.DoEvents()
            kpm = 0
            For ie = 1 To Th2DCom.Nelem
                ElemMatrix(0, ie)
                Store()
                ' kpm counts to 99 and resets, so events are processed once every 100 elements.
                If kpm < 99 Then
                    kpm = kpm + 1
                Else
                    Application.DoEvents()
                    kpm = 0
                End If
            Next
            ' With Fw1 = 0 this gives 30, so the bar shows 30 percent after assembly.
            rpn1 = 0.7 * Fw1 + 0.3 * Fw2
            ProgressBar1.Value = 100.0! * rpn1 / Fw2
            If (Th2DCom.Nbound > 0) Then
                For kjc = 1 To Th2DCom.Nbound ''境界条件（節点，軸）
                    ks = Th2DCom.Kcomp(Th2DCom.Nrest(kjc))
                    ' kef is the first equation of the node, Ndim * (ks - 1) + 1, equal to ks when
                    ' Ndim = 1. Values at or below -998.9 are skipped and leave that node free.
                    kef = Th2DCom.Ndim * (ks - 1) + 1
                    temp = Th2DCom.TempFix(kjc, 1)
                    If temp > -998.9 Then RestCond(kef, mb, temp)
                Next
            End If
            ' Elimination leaves row Nall unsolved, so its value is divided out directly before
            ' back substitution.
            Solver1(mb)
            Th2DCom.Tu(Th2DCom.Nall) = Tf(Th2DCom.Nall) / Tk(Th2DCom.Nall, 1)
            Solver2(mb)
            Application.DoEvents()
            ResFile3(0, 0, 1)
        Else
            ''非定常解析の場合
            If (Th2DCom.Nstep = 1) Then
                ' Progress per output: Nstep = 1 adds 100 / Ntime per output time; otherwise it is
                ' per unit simulated time, e.g. Ncycle = 2 with steps of 10 and 30 gives rcsum =
                ' 80 and rmesh = 1.25.
                rmesh = (Fw2 - Fw1) / Th2DCom.Ntime
                rcsum = Th2DCom.Ntime
            Else
                timsum = 0.0#
                For istep = 1 To Th2DCom.Nstep
                    timsum = timsum + Th2DCom.TimeStep(istep)
                Next
                rcsum = Th2DCom.Ncycle * timsum
                rmesh = (Fw2 - Fw1) / rcsum
            End If
            kpm = 0
            Th2DCom.TimeNew = 0.0#
            icycle = 0
            jstep = 0
            ' Writes the initial state; TimeNew = 0 makes ResFile3 seed the extremes.
            ResFile3(kpm, icycle, jstep)
            ' Wall-clock and simulated-time pairs: ctime1/simtime1 previous, ctime2/simtime2
            ' latest, ctime/simtime the reference start used by ReqTime.
            ctime1 = Now
            simtime1 = 0.0#
            ctime2 = ctime1
            simtime2 = 0.0#
            kpm = 1
            icycle = 1
            Th2DCom.Dtime = Th2DCom.DtimeInit
            dtime1 = Th2DCom.Dtime
            ' tempopt caps the increment: the output interval for Nstep = 1, the current step
            ' length otherwise; timen is the next target time.
            If (Th2DCom.Nstep = 1) Then
                tempopt = Th2DCom.TimeMax / Th2DCom.Ntime
            Else
                tempopt = Th2DCom.TimeStep(1)
                nextcy = Th2DCom.Idcycle
                simtime = 0.0#
                ctime = ctime1
            End If
            Th2DCom.TimeNew = Th2DCom.Dtime
            timen = tempopt
            iterhalf = 0
            jstep = 1
            iend = 0
            Do
                ' Every increment rebuilds the system from zero and saves the solved temperatures
                ' in TUx as the previous state read by ElemMatrix and DtempCalc.
                For kiya = 1 To Th2DCom.Nall
                    Tf(kiya) = 0.0#
                    For kk = 1 To mb
                        Tk(kiya, kk) = 0.0#
                    Next
                    TUx(kiya) = Th2DCom.Tu(kiya)
                Next
                LoadSet(jstep)
                tempc = "要素計算中   "
                Th2DCom.TimCal(1, timebuf)
                tempc = tempc & timebuf
                gr.Clear(Color.White)
                gr.DrawString(tempc, fo, br, 1, 1)
                kk = 0
                For ie = 1 To Th2DCom.Nelem
                    ' From step KdumyStart on, elements of material KmatDumy use the scaled
                    ' capacity; earlier steps of every cycle use the normal one.
                    If (jstep < Th2DCom.KdumyStart) Or (Th2DCom.NumMat(ie) <> Th2DCom.KmatDumy) Then
                        ElemMatrix(0, ie)
                    Else
                        ElemMatrix(1, ie)  ''ダミー化
                    End If
                    Store()
                    If kk < 99 Then
                        kk = kk + 1
                    Else
                        Application.DoEvents()
                        kk = 0
                    End If
                Next

                If (Th2DCom.Nbound > 0) Then
                    For kjc = 1 To Th2DCom.Nbound
                        i = Th2DCom.Kcomp(Th2DCom.Nrest(kjc))
                        kef = Th2DCom.Ndim * (i - 1) + 1
                        temp = Th2DCom.TempFix(kjc, jstep)
                        If temp > -998.9 Then RestCond(kef, mb, temp)
                    Next
                End If
                Solver1(mb)
                Th2DCom.Tu(Th2DCom.Nall) = Tf(Th2DCom.Nall) / Tk(Th2DCom.Nall, 1)
                Solver2(mb)
                ' Clamping applies only when InitialSet1 chose a mode.
                If (KTempCond <> 0) Then
                    TempCheck()
                End If
                Application.DoEvents()

                ' For one step the reference pair trails by one increment, giving ReqTime a recent
                ' rate.
                If (Th2DCom.Nstep = 1) Then
                    ctime = ctime1
                    simtime = simtime1
                End If
                ctime1 = ctime2
                simtime1 = simtime2
                ctime2 = Now
                simtime2 = Th2DCom.TimeNew
                ' The target counts as reached within 0.01 percent below it and TimeNew snaps to
                ' it: timen = 10 and TimeNew = 9.9995 give exactly 10.
                If (Th2DCom.TimeNew > 0.9999 * timen) Then
                    Th2DCom.TimeNew = timen
                    If (Th2DCom.Nstep = 1) Then
                        ifint = 1
                    ElseIf (icycle = nextcy) Then
                        ifint = 1
                        If (jstep = Th2DCom.Nstep) Then
                            nextcy = nextcy + Th2DCom.Idcycle
                            If (nextcy > Th2DCom.Ncycle) Then
                                nextcy = Th2DCom.Ncycle
                            End If
                        End If
                    Else
                        ifint = 0
                    End If
                    If (ifint > 0) Then ResFile3(kpm, icycle, jstep)
                    ' rr is the progress position given to ReqTime: the output count for one step,
                    ' the simulated target time otherwise; rr1 is the simulated time since the
                    ' previous target.
                    If (Th2DCom.Nstep = 1) Then
                        rr = kpm
                    Else
                        rr1 = timen - rr
                        rr = timen
                    End If
                    ' For one step the rate uses the span back to the reference when it covers at
                    ' least one increment, else only the latest increment.
                    If (Th2DCom.Nstep = 1) Then
                        temp = simtime1 - simtime ''実績
                        If (temp >= Th2DCom.Dtime) Then
                            ectime = TimeLap(ctime, ctime1)
                        Else
                            temp = Th2DCom.Dtime
                            ectime = TimeLap(ctime1, ctime2)
                        End If
                    Else
                        temp = simtime2 - simtime
                        ectime = TimeLap(ctime, ctime2)
                    End If
                    ReqTime(rr, rcsum, temp, ectime)
                    If (Th2DCom.Nstep = 1) Then
                        Fw1 = Fw1 + rmesh
                    Else
                        Fw1 = Fw1 + rr1 * rmesh
                    End If
                    ProgressBar1.Value = 100.0! * Fw1 / Fw2
                    ' For one step the next target is TimeMax * kpm / Ntime: TimeMax = 100, Ntime
                    ' = 4 gives 25, 50, 75, 100.
                    If (Th2DCom.Nstep = 1) Then
                        kpm = kpm + 1
                        timen = Th2DCom.TimeMax * kpm / Th2DCom.Ntime
                    Else
                        If (jstep < Th2DCom.Nstep) Then
                            jstep = jstep + 1
                        Else
                            ' After the last step a new cycle starts at step 1, and dummy-material
                            ' nodes get their initial temperatures back if more cycles remain.
                            icycle = icycle + 1
                            jstep = 1
                            If (icycle <= Th2DCom.Ncycle) Then
                                If (Th2DCom.Nmat > 1 And Th2DCom.KmatDumy > 0) Then
                                    MatInitTemp()
                                End If
                            End If
                        End If
                        timen = timen + Th2DCom.TimeStep(jstep)
                        ' Marks a new step so that the increment and clocks are reset below.
                        iterhalf = 1
                    End If
                End If
                If (Th2DCom.Nstep = 1) Then
                    If (kpm > Th2DCom.Ntime) Then iend = 1
                Else
                    If (icycle > Th2DCom.Ncycle) Then iend = 1
                End If
                If (iend = 0) Then ''非定常繰り返し処理継続の場合
                    ' The increment only grows: while below tempopt, and if the last increment was
                    ' not shortened, a change under half of DtempMax doubles it, capped at tempopt
                    ' once past 0.999 of it. DtimeInit = 1 and tempopt = 10 give 1, 2, 4, 8, 10.
                    If (dtime1 < tempopt) Then
                        Call DtempCalc(dtempx)
                        If (dtime1 = Th2DCom.Dtime) Then
                            If (dtempx = 0.0# Or dtempx < 0.5 * Th2DCom.DtempMax) Then dtime1 = 2.0# * Th2DCom.Dtime
                            If (dtime1 > 0.999 * tempopt) Then dtime1 = tempopt
                        End If
                    End If
                    ' When the target is within 1.001 increments, the exact remainder is taken:
                    ' timen = 10, TimeNew = 8, dtime1 = 4 give Dtime = 2.
                    trest = timen - Th2DCom.TimeNew
                    If (iterhalf = 0) Then
                        If (trest < 1.001 * dtime1) Then
                            Th2DCom.Dtime = trest
                        Else
                            Th2DCom.Dtime = dtime1
                        End If
                    Else ''新しいステップ開始時（計算間隔再設定）
                        ' A new step restarts the clocks, returns Dtime to DtimeInit and sets
                        ' tempopt to the new step's length.
                        ctime1 = Now
                        simtime1 = Th2DCom.TimeNew
                        ctime2 = ctime1
                        simtime2 = 0.0#
                        simtime = simtime1
                        ctime = ctime1
                        Th2DCom.Dtime = Th2DCom.DtimeInit
                        dtime1 = Th2DCom.Dtime
                        tempopt = Th2DCom.TimeStep(jstep)
                    End If
                    Th2DCom.TimeNew = Th2DCom.TimeNew + Th2DCom.Dtime
                    ' Either branch leaves iterhalf at 0, so the reset happens once per new step.
                    If (Th2DCom.NMdivMax > 1 Or iterhalf > 0) Then iterhalf = 0
                End If
                tempc = "ﾙｰﾌﾟ終了   "
                Th2DCom.TimCal(1, timebuf)
                tempc = tempc & timebuf
                gr.Clear(Color.White)
                gr.DrawString(tempc, fo, br, 1, 1)
            Loop Until iend = 1
        End If
        '***************************************************************
        ''計算処理終了時処理
        ResFile4()
        ProgressBar1.Value = 100
        Th2DCom.TimCal(1, timebuf)
        tempc = "END   " & timebuf
        ' The end time goes into the result file before it is closed.
        SwK.WriteLine(tempc)
        SwK.Close()
        Label1.Text = "計算終了！"
        Label2.Text = "計算結果をファイルへ出力しました。"
        Label3.Text = tempc
        tempc = "計算が終了しました。"
        Me.BringToFront() ''ｱｸﾃｨﾌにする
        tempc = tempc & vbCrLf & Th2DCom.CalcRes
        ' In interactive mode the summary appears in a message box; in batch mode Kfinish is set
        ' to 1 instead.
        If Th2DCom.KindBatch = 0 Then
            MsgBox(tempc, MsgBoxStyle.OkOnly, "計算確認")
        Else
            Th2DCom.Kfinish = 1
        End If
        gr.Dispose()
        fo.Dispose()
        br.Dispose()
        Me.Close()
    End Sub

End Class
