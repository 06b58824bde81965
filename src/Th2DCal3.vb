' Runs a two-dimensional finite element heat conduction analysis when the form loads and writes
' node temperatures to a result file. The Load handler builds a symmetric banded matrix Tk and
' load vector Tf from eight-node quadrilateral elements (ElemMatrix then Store) and three-node
' boundary sides (HeatFluxSet, HeatTrans, Radiation, RadGroup). It then fixes prescribed
' temperatures with RestCond and solves with Solver1, an explicit last-row division, then Solver2.
' A steady run (Mstat = 0) solves once; a transient run keeps conduction, capacity and radiation
' parts apart in Rkc, Rmc and Rkr with loads Fc and Fr, and recombines them each step in
' trapezoidal form with an adaptive step. The helpers share class-level scratch arrays (XE, Shape,
' Ds, XG, TG and the like), so sequences such as ShapeFunc then JacobElem, or SideJacob before
' reading Shape, must keep their order. ResFile1U, ResFile2, ResFile3 and ResFile4 write the
' header, band width, temperature blocks and min/max summary through SwK.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Public Class Th2DCal3

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化を InitializeComponent() 呼び出しの後に追加してください。

    End Sub

    ''' <summary>
    ''' Result file writer, opened on Fy by ResFile1U and closed at the end of the Load handler;
    ''' every ResFile routine writes through it, so ResFile1U must run first.
    ''' </summary>
    Private SwK As StreamWriter
    ' 総括用
    Private KTempCond As Integer, Fw1, Fw2, TempIniMax, TempIniMin As Single
    ''' <summary>
    ''' Node numbers where the minimum (index 1) and maximum (index 2) rounded temperature were
    ''' found, kept by ResFile3 and printed by ResFile4.
    ''' </summary>
    Private KTempRange(2) As Integer
    ' ElemMatrix 用
    Private Ds(8), Dt(8), Dx(8), Dy(8), Ek(8, 8), Em(8, 8), Qq(8) As Double
    ''' <summary>
    ''' Shape holds the values last computed by ShapeFunc or a SideJacob routine; TE holds the nodal
    ''' temperatures they interpolate into TG.
    ''' </summary>
    Private Shape(8) As Double, TE(8) As Double
    ''' <summary>
    ''' Rounded minimum (1) and maximum (2) temperatures and the TimeNew at which each was reached.
    ''' </summary>
    Private TempRange(2) As Single, TTempRange(2) As Single
    Private XE2(3), YE2(3) As Single  ' 計算に使用する個別の要素の座標 （多重入射用）
    ''' <summary>
    ''' Gauss-point coordinates and temperatures: 9 slots for the 3x3 element points and 3 for side
    ''' points. The 2-suffixed arrays belong to the second surface of a radiation pair, so both
    ''' surfaces' values can be held at once.
    ''' </summary>
    Private XG(9), YG(9), XG2(3), YG2(3), TG(9), TG2(3), Shape2(3), TE2(3) As Double
    ' マトリックスいじり用
    Private Tk(,), TUx() As Double
    ' Solver1 用
    Private Ua() As Double
    ' 放射関連
    Dim Rkr(,), Rmc(,), Rkc(,), Fr(), Fc() As Double
    ' 保存用
    Private Tf() As Double

#Region "計算関連Subプログラム群"
    ''' <summary>
    ''' Returns in dtempx the largest absolute change between Tu and the snapshot TUx over all Nall
    ''' equations; changes of 0.3 and -1.2, for example, give 1.2, and no change gives 0.
    ''' </summary>
    Private Sub DtempCalc(ByRef dtempx As Double)
        Dim i As Integer
        Dim tempi As Double
        dtempx = 0.0
        For i = 1 To Nall
            tempi = Math.Abs(Tu(i) - TUx(i))
            If tempi > dtempx Then dtempx = tempi
        Next
    End Sub
    ''' <summary>
    ''' Builds one element's conductivity matrix Ek and, for transient runs, capacity matrix Em by
    ''' 3x3 Gauss integration, then fills NPrefer with the global equation numbers Store scatters
    ''' them to. Properties are taken at each Gauss point's interpolated temperature, so the
    ''' matrices depend on the current Tu.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer)
        Dim i, n, ng, nf, nn, kg, jg As Integer
        Dim j, k, jj, nm, kdiv As Integer
        Dim WG, djac, den, rknet, rmnet, gpos1, gpos2 As Double
        For i = 1 To 8
            n = NNelem(ie, i)
            ' Nodes 1..8 must follow ShapeFunc's counterclockwise order (corners 1,3,5,7 and
            ' midsides 2,4,6,8 between them), or JacobElem stops on a non-positive Jacobian.
            XE(i) = X(n)
            YE(i) = Y(n)
            TE(i) = Tu(Kcomp(n))
        Next i
        For j = 1 To Nvar
            For k = j To Nvar
                Ek(j, k) = 0.0
                ' Em is only cleared and accumulated when Mstat > 0; in a steady run Store does
                ' not read it.
                If Mstat > 0 Then Em(j, k) = 0.0
            Next k
        Next j
        nm = NumMat(ie)
        jj = 0
        For kg = 1 To Ngaus
            gpos2 = PosGaus(kg)
            For jg = 1 To Ngaus
                gpos1 = PosGaus(jg)
                ' jj numbers the nine points 1..9 with kg outer and jg inner; JacobElem stores
                ' each point's XG and TG under this index.
                jj = jj + 1
                ' ShapeFunc must run first, because JacobElem reads the Shape, Ds and Dt it leaves
                ' behind; s comes from kg and t from jg.
                Call ShapeFunc(gpos2, gpos1)
                Call JacobElem(ie, jj, djac)
                WG = djac * WeightG(kg) * WeightG(jg)
                ' With Ntype = 4 each weight is also multiplied by Dpai times the point's x
                ' coordinate, the same factor SideJacob applies to side integrals.
                If Ntype = 4 Then WG = WG * Dpai * XG(jj)
                den = TG(jj)
                '材料物性値の温度依存性
                Call StateCalc(nm, kdiv, den)
                ' Capacity is density times the specific heat at that level, and conductivity is
                ' read from the same level.
                rmnet = Rou(nm) * Cspec(nm, kdiv)
                rknet = Rlamda(nm, kdiv)
                '要素マトリックス KE MEの計算
                For j = 1 To Nvar
                    For k = j To Nvar
                        ' Conduction term k(∂Ni/∂x·∂Nj/∂x + ∂Ni/∂y·∂Nj/∂y) times the weighted
                        ' Jacobian; the capacity term ρc·Ni·Nj uses the same weight.
                        Ek(j, k) = Ek(j, k) + rknet * (Dx(j) * Dx(k) + Dy(j) * Dy(k)) * WG
                        If Mstat > 0 Then Em(j, k) = Em(j, k) + rmnet * Shape(j) * Shape(k) * WG
                    Next k
                Next j
            Next jg
        Next kg
        ' Maps local degree nf to global equation Ndim*(Kcomp(node)-1)+jg; with one unknown per
        ' node this is simply Kcomp(node).
        nf = 0
        For i = 1 To 8
            nn = NNelem(ie, i)
            ng = Ndim * (Kcomp(nn) - 1)
            For jg = 1 To Ndim
                nf = nf + 1
                ng = ng + 1
                NPrefer(nf) = ng
            Next jg
        Next i
    End Sub
    ''' <summary>
    ''' Adds the flux Pnorm of boundary step istep on each flux side to Tf as -q·Ni·ds, so a
    ''' positive value lowers the load (heat leaves) and a negative one adds heat. Only the three
    ''' side coordinates are gathered; TE is not set here, and only Shape and the returned length
    ''' are used.
    ''' </summary>
    Private Sub HeatFluxSet(ByVal istep As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  熱流束による温度境界条件を設定する。
        '//////////////////////////////////////////////////////////////////
        Dim i, j, ib, npt, n, jg As Integer
        Dim djac, fl, fll As Double
        '熱流束による温度境界処理
        For ib = 1 To Nflux
            '２次元要素の場合、常に要素で指定
            For i = 1 To 3
                ' Each side is given by three nodes in the order end, middle, end, matching
                ' SideJacob's shape functions at s = -1, 0, +1.
                npt = Kpflux(ib, i)
                XE(i) = X(npt)
                YE(i) = Y(npt)
            Next i
            fl = Pnorm(ib, istep)
            For jg = 1 To Ngaus
                ' djac already includes the Gauss weight and the Ntype = 4 factor, so it is used
                ' directly.
                Call SideJacob(jg, djac)
                For i = 1 To 3
                    n = Kcomp(Kpflux(ib, i))
                    Tf(n) = Tf(n) - fl * Shape(i) * djac
                Next i
            Next jg
        Next ib
    End Sub
    ''' <summary>
    ''' For convection sides, adds h·Ta·Ni·ds to Tf and h·Ni·Nj·ds to Tk's band at each side Gauss
    ''' point, using Alpha and TempAmb of step istep. In transient runs the Load handler copies Tk
    ''' into Rkc right afterwards, so Tk must have been zeroed before this call.
    ''' </summary>
    Private Sub HeatTrans(ByVal istep As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  熱伝達境界条件による要素剛性マトリックスを計算する。
        '//////////////////////////////////////////////////////////////////
        Dim i, j, ia, ib, n1, n2, n3, na, jg As Integer
        Dim alp, tmpa, djac, alpf, alpt As Double
        '熱伝達による温度境界処理
        For ia = 1 To Namb
            '２次元要素の場合、常に要素で指定
            For i = 1 To 3
                n3 = Kpamb(ia, i)
                XE(i) = X(n3)
                YE(i) = Y(n3)
            Next i
            alp = Alpha(ia, istep)
            tmpa = TempAmb(ia, istep)
            For jg = 1 To Ngaus
                '境界要素のヤコビアン計算
                Call SideJacob(jg, djac)
                alpf = alp * djac
                alpt = alpf * tmpa
                For i = 1 To 3
                    n3 = Kcomp(Kpamb(ia, i))
                    Tf(n3) = Tf(n3) + alpt * Shape(i)
                Next i
                '要素マトリックスを組み込む
                For i = 1 To 3
                    For j = i To 3
                        n1 = Kcomp(Kpamb(ia, i))
                        n2 = Kcomp(Kpamb(ia, j))
                        ' Only the upper band is stored, so the pair is ordered with n1 <= n2,
                        ' which keeps the offset n2-n1+1 at 1 or more.
                        If n1 > n2 Then
                            na = n1 : n1 = n2 : n2 = na
                        End If
                        Tk(n1, n2 - n1 + 1) = Tk(n1, n2 - n1 + 1) + alpf * Shape(i) * Shape(j)
                    Next j
                Next i
            Next jg
        Next ia
    End Sub
    ''' <summary>
    ''' Sizes the working vectors, loads initial temperatures and, for transient runs, decides
    ''' whether temperatures must be clamped; it also sets the three-point Gauss rule that every
    ''' integration routine reads. It must run before Tk is sized and before any boundary or element
    ''' routine.
    ''' </summary>
    Private Sub InitialSet1()
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  全体剛性マトリックス用の設定を行ったあとに温度の初期設定／
        '            算定を行う。また、保存変数の配列も設定する。
        '//////////////////////////////////////////////////////////////////
        Dim i, j As Integer
        Dim TempAMin, TempAMax, temp As Single
        Dim KTempMin, KTempMax As Integer
        ' Eight nodes with one value each; ElemMatrix and Store loop to Nvar.
        Nvar = 8 ' 全体剛性マトリックス要素数
        Nall = Ndim * Npoint
        ReDim NPrefer(Nvar), Tf(Nall), Tu(Nall)
        '温度の初期設定
        If InitData > 0 Then
            For i = 1 To Npoint
                Tu(Kcomp(i)) = TempInit(i)
            Next i
        End If
        '温度初期上下限値と上下限値に達した時刻のチェック
        If Mstat > 0 Then
            ' Fc and TUx exist only for transient runs; TUx starts as a copy of the initial field
            ' and later serves as the step-size snapshot.
            ReDim Fc(Nall), TUx(Nall)
            For i = 1 To Nall
                TUx(i) = Tu(i)   '一時的に保存、後で戻す
            Next i
            ' CondTempCheck supplies KTempMin and the allowed range TempAMin..TempAMax that the
            ' checks below use.
            Call CondTempCheck(KTempMin, TempAMax, TempAMin)
            For i = 1 To Nall
                ' The first value seeds both extremes. Because of ElseIf, a new minimum is not
                ' also tested against the maximum, which cannot matter since min <= max.
                If i = 1 Then
                    TempIniMax = TUx(i)
                    TempIniMin = TUx(i)
                Else
                    If TUx(i) < TempIniMin Then
                        TempIniMin = TUx(i)
                    ElseIf TUx(i) > TempIniMax Then
                        TempIniMax = TUx(i)
                    End If
                End If
            Next i
            KTempCond = 0
            ' Clamping is enabled only when KTempMin > 0 and the initial field lies outside the
            ' range: below TempAMin gives +1, otherwise above TempAMax gives -1.
            If KTempMin > 0 Then
                If TempIniMin < TempAMin Then
                    KTempCond = 1
                ElseIf TempIniMax > TempAMax Then
                    KTempCond = -1
                End If
            End If
            ' Any flux of the matching sign in any step cancels clamping: a positive Pnorm cancels
            ' +1 and a negative one cancels -1. Exit For only leaves the inner loop, so the outer
            ' loop repeats the check.
            If KTempCond <> 0 And Nflux > 0 Then
                For i = 1 To Nflux
                    For j = 1 To Nstep
                        temp = Pnorm(i, j)
                        If KTempCond > 0 And temp > 0 Then
                            KTempCond = 0
                            Exit For
                        ElseIf KTempCond < 0 And temp < 0 Then
                            KTempCond = 0
                            Exit For
                        End If
                    Next j
                    If KTempCond = 0 Then Exit For
                Next i
            End If
        End If
        'ガウス積分用　ガウス点（３点固定）および重みの設定
        PosGaus(3) = 0.7745967 : PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0
        WeightG(1) = 0.5555556 : WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889
    End Sub
    ''' <summary>
    ''' For Gauss point kg, interpolates x, y and temperature into XG, YG and TG, forms the Jacobian
    ''' determinant from Ds/Dt, and converts Ds/Dt into x, y derivatives Dx/Dy through the inverse
    ''' Jacobian. It needs ShapeFunc just called and XE/YE/TE holding the element's nodes. Example:
    ''' a 2 by 4 rectangle in ShapeFunc order gives dx/ds = 1, dy/dt = 2 and dj = 2, a quarter of
    ''' its area.
    ''' </summary>
    Private Sub JacobElem(ByVal ie As Integer, ByVal kg As Integer, ByRef dj As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  要素剛性マトリックス／質量マトリックス計算のため、
        '            形状関数 Shape(i) をもとに Ｘ, Ｙ座標と温度分布（Ｇ座標）
        '            を求める。さらに ヤコビアンと、Ｘ,Ｙ座標に関する形状関数
        '            の微分 Dx(i), Dy(i) を求める。
        '//////////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim dxss, dxst, dyss, dyst As Single
        Dim dsx, dsy, dtx, dty As Single
        Dim errmsg As String
        XG(kg) = 0.0 : YG(kg) = 0.0 : TG(kg) = 0.0
        For i = 1 To 8
            XG(kg) = XG(kg) + XE(i) * Shape(i)
            YG(kg) = YG(kg) + YE(i) * Shape(i)
            TG(kg) = TG(kg) + TE(i) * Shape(i)
        Next i
        dxss = 0 : dxst = 0 : dyss = 0 : dyst = 0
        For i = 1 To 8
            dxss = dxss + Ds(i) * XE(i)
            dyss = dyss + Ds(i) * YE(i)
            dxst = dxst + Dt(i) * XE(i)
            dyst = dyst + Dt(i) * YE(i)
        Next
        dj = dxss * dyst - dyss * dxst   'ヤコビアン
        ' A zero or negative determinant means a degenerate or clockwise-numbered element. The
        ' message names the element and point, and End then stops the application without
        ' returning to the caller.
        If dj <= 0 Then
            errmsg = "計算実行エラー"
            MsgBox("要素" & LTrim(Str(ie)) & "（ガウス点" & LTrim(Str(kg)) & "）" _
                  & "でヤコビアン面積が負か０になりました。", , errmsg)
            End
        End If
        ' Inverse Jacobian entries: dsy = ∂s/∂x, dsx = ∂t/∂x, dty = ∂s/∂y and dtx = ∂t/∂y, used in
        ' the chain rule below.
        dsy = dyst / dj : dsx = -dyss / dj : dty = -dxst / dj : dtx = dxss / dj
        For i = 1 To 8
            Dx(i) = dsy * Ds(i) + dsx * Dt(i)
            Dy(i) = dty * Ds(i) + dtx * Dt(i)
        Next i
    End Sub
    ''' <summary>
    ''' For each element Kelemq(kq) with internal heat generation, integrates Qint of step istep
    ''' times each shape function with the 3x3 rule and Ntype = 4 factor used by ElemMatrix, then
    ''' adds the nodal amounts to Tf. Example: a uniform q on a 2 by 4 rectangle gives each corner
    ''' -2q/3 and each midside 8q/3, which sum to 8q.
    ''' </summary>
    Private Sub QHeat(ByVal istep As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  内部発熱量を計算する  Nqint 回繰り返し
        '//////////////////////////////////////////////////////////////////
        Dim j, n, k, kq, jk, kg, jg As Integer
        Dim qval, gpos2, gpos1, djac, WG As Double
        For kq = 1 To Nqint
            n = Kelemq(kq)
            qval = Qint(kq, istep)
            For j = 1 To 8
                k = NNelem(n, j)
                XE(j) = X(k)
                YE(j) = Y(k)
            Next j
            For j = 1 To 8
                Qq(j) = 0.0
            Next j
            jk = 0
            For kg = 1 To Ngaus
                gpos2 = PosGaus(kg)
                For jg = 1 To Ngaus
                    gpos1 = PosGaus(jg)
                    jk = jk + 1
                    Call ShapeFunc(gpos2, gpos1)
                    Call JacobElem(n, jk, djac)
                    WG = djac * WeightG(kg) * WeightG(jg)
                    If Ntype = 4 Then WG = WG * Dpai * XG(jk)
                    For j = 1 To 8
                        Qq(j) = Qq(j) + qval * Shape(j) * WG
                    Next j
                Next jg
            Next kg
            For j = 1 To 8
                k = Kcomp(NNelem(n, j))
                Tf(k) = Tf(k) + Qq(j)
            Next j
        Next kq
    End Sub
    ''' <summary>
    ''' Adds surface-to-surface radiation between every pair (i &lt; j) of three-node sides in each
    ''' group nr directly into Tk and Tf, so it must run after the Load handler has rebuilt them for
    ''' the step. For each pair of Gauss points it finds both unit normals and the line joining the
    ''' points. It then forms a geometric factor from the two direction cosines and combines it with
    ''' both surfaces' EpsRad terms as three resistances in series. Radiation is linearized with the
    ''' current temperatures.
    ''' </summary>
    Private Sub RadGroup()
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  複数の放射面による放射熱流束を計算する。
        '//////////////////////////////////////////////////////////////////
        Dim i, j, k, kk, kg, kkg, k1, k2, k3, nr, n, na, n0 As Integer
        Dim mem(3), mem2(3) As Integer
        Dim rdif(2), rdif2(2), rdir(2), e(2) As Double
        Dim areai, areaj, areamax, alen, alen2, s0, r1, r2, rr, rr2, rdis, tgi, sigr As Double
        areamax = System.Math.Cos(1.5533431768417358)   ' 約 89 度
        For nr = 1 To NradG
            For i = 1 To NumRad(nr) - 1
                ' Surface i's nodes and current temperatures go into XE/YE/TE for SideJacob; they
                ' stay unchanged while the j loop fills the second-surface arrays.
                k1 = MemRad(nr, i, 1) : k2 = MemRad(nr, i, 2) : k3 = MemRad(nr, i, 3)
                XE(1) = X(k1) : XE(2) = X(k2) : XE(3) = X(k3)
                YE(1) = Y(k1) : YE(2) = Y(k2) : YE(3) = Y(k3)
                TE(1) = Tu(Kcomp(k1)) : TE(2) = Tu(Kcomp(k2)) : TE(3) = Tu(Kcomp(k3))
                For j = i + 1 To NumRad(nr)
                    mem(1) = MemRad(nr, i, 1)
                    mem(2) = MemRad(nr, i, 2)
                    mem(3) = MemRad(nr, i, 3)
                    ' EpsRad of each surface, used below in the (1-ε)/(ε·length) surface terms.
                    areai = EpsRad(nr, i)
                    areaj = EpsRad(nr, j)
                    k1 = MemRad(nr, j, 1) : k2 = MemRad(nr, j, 2) : k3 = MemRad(nr, j, 3)

                    mem2(1) = MemRad(nr, j, 1)
                    mem2(2) = MemRad(nr, j, 2)
                    mem2(3) = MemRad(nr, j, 3)

                    XE2(1) = X(k1) : XE2(2) = X(k2) : XE2(3) = X(k3)
                    YE2(1) = Y(k1) : YE2(2) = Y(k2) : YE2(3) = Y(k3)
                    TE2(1) = Tu(Kcomp(k1)) : TE2(2) = Tu(Kcomp(k2)) : TE2(3) = Tu(Kcomp(k3))
                    For kg = 1 To Ngaus
                        s0 = PosGaus(kg)
                        '0 は面1の法線ベクトルを求める
                        Call VectorCalc(0, kg, rdif)
                        ' VectorCalc leaves Shape and XG at s0+0.01; SideJacob then sets them at
                        ' the Gauss point. Likewise SideJacob2 after VectorCalc(1) below.
                        Call SideJacob(kg, rr)
                        ' rr is this point's weighted length element on surface 1. Shape and
                        ' TG(kg) set here stay valid across the kkg loop, because VectorCalc(1)
                        ' and SideJacob2 write only Shape2, Ds and the second-surface arrays.
                        alen = rr
                        For kkg = 1 To Ngaus
                            r2 = PosGaus(kkg)
                            '1 は面2の法線ベクトルを求める
                            Call VectorCalc(1, kkg, rdif2)
                            Call SideJacob2(kkg, rr2)
                            alen2 = rr2
                            ' rdis comes back as the squared distance between the two points, and
                            ' rdir as the unit vector from surface 1 to surface 2.
                            Call VectorCalG(kg, kkg, rdis, rdir)
                            'e(1) は面1から面2への方向余弦
                            e(1) = rdif(1) * rdir(1) + rdif(2) * rdir(2)
                            'e(2) は面2から面1への方向余弦
                            e(2) = -((rdif2(1) * rdir(1) + rdif2(2) * rdir(2)))

                            ' Skips the pair when either surface turns more than about 89° away.
                            ' Continue For skips only this pair; the remaining kkg points are
                            ' still tried.
                            If e(1) < areamax Or e(2) < areamax Then
                                Continue For
                            End If

                            ' Geometric factor: both cosines over Pai times the squared distance,
                            ' times surface 2's length element; tgi then also includes surface 1's
                            ' length.
                            sigr = (e(1) * e(2)) / (Pai * rdis) * alen2
                            tgi = alen * sigr

                            ' Linearized factor σ(T1+T2)(T1²+T2²), since σ(T1⁴-T2⁴) equals this
                            ' times (T1-T2). The temperatures come from the current solution.
                            sigr = SigmaG * (TG(kg) + TG2(kkg)) * (TG(kg) ^ 2 + TG2(kkg) ^ 2)
                            ' Series resistance made of the surface 1 term, the space term 1/tgi
                            ' and the surface 2 term; with ε = 1 on both surfaces only 1/tgi
                            ' remains.
                            r1 = (1.0 - areai) / (areai * alen) + (1.0 / tgi) + (1.0 - areaj) / (areaj * alen2)
                            ' Conductance of the whole path, used below for both surfaces.
                            tgi = sigr / r1

                            For k = 1 To 3
                                For kk = k To 3
                                    n = Kcomp(mem(k))
                                    na = Kcomp(mem(kk))
                                    If n > na Then
                                        n0 = n : n = na : na = n0
                                    End If
                                    ' Surface 1 gets tgi·Ni·Nj on its own nodes and tgi·Ni·T2 in
                                    ' Tf, where T2 is surface 2's point temperature; surface 2 is
                                    ' treated the same way with T1. No coupling entries between
                                    ' the two surfaces enter Tk.
                                    Tk(n, na - n + 1) = Tk(n, na - n + 1) + tgi * Shape(k) * Shape(kk)
                                Next kk
                                n = Kcomp(mem(k))
                                Tf(n) = Tf(n) + tgi * Shape(k) * TG2(kkg)
                            Next k
                            For k = 1 To 3
                                For kk = k To 3
                                    n = Kcomp(mem2(k))
                                    na = Kcomp(mem2(kk))
                                    If n > na Then
                                        n0 = n : n = na : na = n0
                                    End If
                                    Tk(n, na - n + 1) = Tk(n, na - n + 1) + tgi * Shape2(k) * Shape2(kk)
                                Next kk
                                n = Kcomp(mem2(k))
                                Tf(n) = Tf(n) + tgi * Shape2(k) * TG(kg)
                            Next k
                        Next kkg
                    Next kg
                Next j
            Next i
        Next nr
    End Sub
    ''' <summary>
    ''' Radiation to a surroundings temperature TempRad with coefficient RadRate of step istep on
    ''' each radiation side. The radiated heat is linearized as rfnet·(T-Tr), with rfnet =
    ''' rate·ds·(T+Tr)(T²+Tr²) taken from the current interpolated T. rfnet·Ni·Nj goes to the matrix
    ''' and rfnet·Tr·Ni to the load: steady runs write into Tk/Tf, transient runs into Rkr/Fr, which
    ''' the Load handler zeroes before each call.
    ''' </summary>
    Private Sub Radiation(ByVal istep As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  放射による熱フラックス
        '//////////////////////////////////////////////////////////////////
        Dim i, j, jg, ir, na, n1, n2, n3 As Integer
        Dim rate, temp As Double
        Dim rknet, rfnet, den, rlen, areai, WG As Double
        '放射熱境界処理
        For ir = 1 To Nrad
            '２次元要素の場合、常に要素で指定
            For i = 1 To 3
                n3 = Kprad(ir, i)
                XE(i) = X(n3)
                YE(i) = Y(n3)
            Next i
            rate = RadRate(ir, istep)
            temp = TempRad(ir, istep)
            For jg = 1 To Ngaus
                Call SideJacob(jg, areai)
                ' WG is reused here as the temperature interpolated from Tu at the Gauss point.
                WG = 0.0
                For i = 1 To 3
                    n3 = Kcomp(Kprad(ir, i))
                    WG = WG + Shape(i) * Tu(n3)
                Next i
                den = WG + temp
                rlen = rate * areai
                rfnet = rlen * den * (WG * WG + temp * temp)
                rknet = rfnet * temp
                For i = 1 To 3
                    n3 = Kcomp(Kprad(ir, i))
                    If Mstat = 0 Then
                        Tf(n3) = Tf(n3) + rknet * Shape(i)
                    Else
                        Fr(n3) = Fr(n3) + rknet * Shape(i)
                    End If
                Next i
                '要素マトリックスを組み込む
                For i = 1 To 3
                    For j = i To 3
                        n1 = Kcomp(Kprad(ir, i))
                        n2 = Kcomp(Kprad(ir, j))
                        If n1 > n2 Then
                            na = n1 : n1 = n2 : n2 = na
                        End If
                        If Mstat = 0 Then
                            Tk(n1, n2 - n1 + 1) = Tk(n1, n2 - n1 + 1) + rfnet * Shape(i) * Shape(j)
                        Else
                            Rkr(n1, n2 - n1 + 1) = Rkr(n1, n2 - n1 + 1) + rfnet * Shape(i) * Shape(j)
                        End If
                    Next j
                Next i
            Next jg
        Next ir
    End Sub
    ''' <summary>
    ''' Shows an estimate of remaining wall-clock time in PictureBox1 by scaling the measured
    ''' seconds b2 for the simulated span b1 to the remaining span. Example with Nstep = 1, rmesh =
    ''' 4, rmeshsum = 10 and TimeMax = 1000: rema = 6 becomes 600 simulated seconds, and if b1 = 100
    ''' took b2 = 5 s, 30 s remain.
    ''' </summary>
    Private Sub ReqTime(ByVal rmesh As Single, ByVal rmeshsum As Single, _
                                        ByVal b1 As Double, ByVal b2 As Single)
        '//////////////////////////////////////////////////////////////////
        'FUNCTION :  残り時間表示
        'PARAMETER:  rmesh = 現在の時刻メッシュ位置　（定常解析の場合は最大の時刻メッシュ値）
        '            rmeshsum = 時刻メッシュサイズの和
        '            b1 = 最近１ステップ計算にかかった時間
        '            b2 = 最近１ステップ計算にかかった計算機時間（PCの時間）
        '//////////////////////////////////////////////////////////////////
        Dim g As System.Drawing.Graphics
        g = PictureBox1.CreateGraphics             ' 表示用 PictureBox オプジェクトの Graphics オプジェクトを生成
        Dim tmpa As String
        Dim rema, tdateval As Single
        Dim sumsuub As String
        sumsuub = ""
        ' A negative duration is treated as a wrap past midnight, and one day of seconds is added.
        If b2 < 0 Then
            b2 = b2 + 86400.0
        End If
        rema = rmeshsum - rmesh
        If Nstep = 1 Then rema = TimeMax * rema / rmeshsum
        tdateval = b2 * rema / b1
        Call TimConv(sumsuub, tdateval)     'hh:mn:ss に変換
        tmpa = "残り " + sumsuub
        g.Clear(System.Drawing.Color.White)                    ' 表示消去
        Dim f As New Font("ＭＳ ゴシック", 9)
        g.DrawString(tmpa, f, Brushes.Black, 1, 1)    ' PictureBoxに文字列を出力
        f.Dispose()
        g.Dispose()                ' Graphics オブジェクトの解放
    End Sub
    ''' <summary>
    ''' Creates the result file Fy through StreamWriter, replacing any existing file, and writes the
    ''' title block as comma-separated lines. It records the input file name and analysis kind.
    ''' Transient runs also get either the end time and output count (Nstep = 1) or the cycle count,
    ''' output interval and step count, followed by the initial time step and the allowed change per
    ''' step.
    ''' </summary>
    Private Sub ResFile1U()
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  熱伝導計算データファイルをオープンし基本データ部を記述する。
        '//////////////////////////////////////////////////////////////////
        Dim tmpa, tmpb, tmpc, tmpd As String
        SwK = New StreamWriter(Fy)
        tmpa = "＜＜２次元熱伝導解析の計算結果＞＞"
        SwK.WriteLine(tmpa)
        SwK.WriteLine(Title)
        tmpa = "［入力データファイル］," + Fm
        SwK.WriteLine(tmpa)
        tmpa = "解析種類（0:定常、1:非定常）," + Str(Mstat)
        SwK.WriteLine(tmpa)
        If Mstat > 0 Then
            If Nstep = 1 Then
                tmpb = "計算打切り時間" : tmpc = "出力時間メッシュ数"
                tmpa = tmpb + "," + Str(TimeMax) + "," + tmpc + "," + Str(Ntime)
                SwK.WriteLine(tmpa)
            Else
                tmpb = "計算サイクル数" : tmpc = "出力サイクル間隔" : tmpd = "境界条件のステップ数"
                tmpa = tmpb + "," + Str(Ncycle) + "," + tmpc + "," + Str(Idcycle)
                SwK.WriteLine(tmpa)
                tmpa = tmpd + "," + Str(Nstep)
                SwK.WriteLine(tmpa)
            End If
            tmpb = "計算時間間隔の初期値" : tmpc = "計算1回の温度変化許容値"
            tmpa = tmpb + "," + Str(DtimeInit) + "," + tmpc + "," + Str(DtempMax)
            SwK.WriteLine(tmpa)
        End If
        SwK.WriteLine("-----------------------------------------------")
    End Sub
    ''' <summary>
    ''' Starts the results section and records the band width used for Tk.
    ''' </summary>
    Private Sub ResFile2(ByVal mb As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  熱伝導計算データファイル・計算結果ヘッダー部
        '//////////////////////////////////////////////////////////////////
        Dim tmpa As String
        SwK.WriteLine("＊＊＊ 計算結果 ＊＊＊")
        tmpa = "バンド幅," & Str(mb)
        SwK.WriteLine(tmpa)
    End Sub
    ''' <summary>
    ''' Writes one block of node temperatures, preceded in transient runs by the time mesh number,
    ''' or cycle and step, with TimeNew. It also updates the running minimum and maximum that
    ''' ResFile4 reports. Each value keeps two decimals by rounding the fraction: 12.346 gives rt =
    ''' 12 and 35 hundredths, so 12.35; -3.456 gives rt = -4 and 54 hundredths, so -3.46.
    ''' </summary>
    Private Sub ResFile3(ByVal itime As Integer, ByVal icycle As Integer, ByVal istep As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  熱伝導計算データファイル・時刻メッシュ番号、
        '            時刻、節点番号、温度データをデータファイルに記述する。
        'PARAMETER:  itime=時刻メッシュ
        '            icycle=サイクル
        '            istep=境界条件のステップ
        '//////////////////////////////////////////////////////////////////
        Dim i, j, kk As Integer
        Dim rt As Integer
        Dim tempi, rct As Single
        Dim rkind, tmpa As String
        Dim KIsFirst As Integer
        If Mstat > 0 Then
            If Nstep = 1 Then
                rkind = "＜時間メッシュ番号、時間＞"
                tmpa = rkind + "," + Str(itime) + "," + Str(TimeNew)
                SwK.WriteLine(tmpa)
            Else
                rkind = "＜サイクル番号、ステップ番号、時間＞"
                tmpa = rkind + "," + Str(icycle) + "," + Str(istep) + "," + Str(TimeNew)
                SwK.WriteLine(tmpa)
            End If
        End If
        KIsFirst = 0
        ' The range restarts from the first node written in a steady run or at time zero; later
        ' blocks only extend it, so it covers the whole run.
        If Mstat = 0 Or TimeNew = 0 Then
            KIsFirst = 1
        End If
        SwK.WriteLine("＜節点番号、温度＞")
        For j = 1 To Npoint
            i = Kcomp(j)
            tempi = Tu(i) : rt = Int(tempi)
            rct = CInt((tempi - rt) * 100) / 100 + rt
            tmpa = Str(j) + ",  " + Str(rct)
            SwK.WriteLine(tmpa)
            If KIsFirst > 0 Then
                KTempRange(1) = 1 : KTempRange(2) = 1
                TempRange(1) = rct : TempRange(2) = rct
                TTempRange(1) = 0 : TTempRange(2) = 0
                KIsFirst = 0
            ElseIf rct < TempRange(1) Then
                KTempRange(1) = j : TempRange(1) = rct
                TTempRange(1) = TimeNew
            ElseIf rct > TempRange(2) Then
                KTempRange(2) = j : TempRange(2) = rct
                TTempRange(2) = TimeNew
            End If
        Next j
    End Sub
    ''' <summary>
    ''' Writes the minimum and maximum table after the last block and copies it into CalcRes for the
    ''' final message. Space pads the label, value, node and time to columns 12, 32 and 44.
    ''' </summary>
    Private Sub ResFile4()
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  熱伝導計算データファイル・最低・最高温度データ書込み
        '//////////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim tmpa, tmpb As String
        tmpb = "-------------------------------------------------------"
        SwK.WriteLine(tmpb)
        SwK.WriteLine("＜最低・最高温度データ＞")
        If Mstat = 0 Then
            tmpa = "変数項目、  値、              節点番号"
        Else
            tmpa = "変数項目、  値、              節点番号、   時間"
        End If
        SwK.WriteLine(tmpa)
        CalcRes = "＜最低・最高温度データ＞" + Cr + tmpa
        For i = 1 To 2
            If i = 1 Then
                tmpa = "TempMin"
            ElseIf i = 2 Then
                tmpa = "TempMax"
            End If
            tmpa = tmpa + ",  "
            tmpa = tmpa + Space(12 - Len(tmpa)) + Str(TempRange(i)) + ",  "
            If Mstat = 0 Then
                tmpa = tmpa + Space(32 - Len(tmpa)) + Str(KTempRange(i))
            Else
                tmpa = tmpa + Space(32 - Len(tmpa)) + Str(KTempRange(i)) + ",  "
                tmpa = tmpa + Space(44 - Len(tmpa)) + Str(TTempRange(i))
            End If
            SwK.WriteLine(tmpa)
            CalcRes = CalcRes + Cr + tmpa
        Next i
    End Sub
    ''' <summary>
    ''' Imposes a fixed value ub on equation k of the banded symmetric system. Each coefficient in
    ''' column k (rows above) and row k (columns to the right) is multiplied by ub, moved to the
    ''' right-hand side of its other row and zeroed; then the diagonal becomes 1 and Tf(k) = ub,
    ''' which keeps the matrix symmetric. Example k = 5, mb = 3: rows 3 and 4 are cleared at offsets
    ''' 3 and 2, and row 5's offsets 2 and 3 feed rows 6 and 7.
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  強制拘束条件による境界項の整理を行う。
        '//////////////////////////////////////////////////////////////////
        Dim i, j, ja, m1, m2 As Integer
        ' Column k above the diagonal lies at offset k-i+1 in rows k-mb+1..k-1, clipped at row 1.
        If k > 1 Then
            m1 = k - mb + 1
            If m1 < 1 Then m1 = 1
            For i = m1 To k - 1
                j = k - i + 1
                If ub <> 0 Then Tf(i) = Tf(i) - Tk(i, j) * ub
                Tk(i, j) = 0.0
            Next i
        End If
        ' Row k's band is clipped at the last equation; with ub = 0 the entries are only zeroed
        ' and no load changes.
        If k < Nall Then
            m2 = mb
            If k + mb - 1 > Nall Then m2 = Nall - k + 1
            For j = 2 To m2
                If ub <> 0 Then
                    i = k + j - 1
                    Tf(i) = Tf(i) - Tk(k, j) * ub
                End If
                Tk(k, j) = 0.0
            Next j
        End If
        Tk(k, 1) = 1.0 : Tf(k) = ub
    End Sub
    ''' <summary>
    ''' Quadratic eight-node serendipity shape functions at (s, t), with derivatives Ds = ∂N/∂s and
    ''' Dt = ∂N/∂t. Node order: 1 (-1,-1), 2 (0,-1), 3 (1,-1), 4 (1,0), 5 (1,1), 6 (0,1), 7 (-1,1),
    ''' 8 (-1,0). At the centre each corner gives -1/4 and each midside 1/2, summing to 1.
    ''' </summary>
    Private Sub ShapeFunc(ByVal s As Double, ByVal t As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  : 全体座標系の形状関数 Shape(i)、およびパラメータで微分したものを
        '           Ds(i), Dt(i) で計算する。
        '//////////////////////////////////////////////////////////////////
        Dim s2, t2, ss, tt, st, sst, sts, stst As Double
        s2 = 2 * s : t2 = 2 * t
        ss = s * s : tt = t * t : st = s * t
        sst = ss * t : sts = s * tt : stst = st * 2

        Shape(1) = (-1 + st + ss + tt - sst - sts) / 4
        Shape(2) = (1 - t - ss + sst) / 2
        Shape(3) = (-1 - st + ss + tt - sst + sts) / 4
        Shape(4) = (1 + s - tt - sts) / 2
        Shape(5) = (-1 + st + ss + tt + sst + sts) / 4
        Shape(6) = (1 + t - ss - sst) / 2
        Shape(7) = (-1 - st + ss + tt + sst - sts) / 4
        Shape(8) = (1 - s - tt + sts) / 2
        Ds(1) = (t + s2 - stst - tt) / 4 : Ds(2) = -s + st
        Ds(3) = (-t + s2 - stst + tt) / 4 : Ds(4) = (1 - tt) / 2
        Ds(5) = (t + s2 + stst + tt) / 4 : Ds(6) = -s - st
        Ds(7) = (-t + s2 + stst - tt) / 4 : Ds(8) = (-1 + tt) / 2
        Dt(1) = (s + t2 - ss - stst) / 4 : Dt(2) = (-1 + ss) / 2
        Dt(3) = (-s + t2 - ss + stst) / 4 : Dt(4) = -t - st
        Dt(5) = (s + t2 + ss + stst) / 4 : Dt(6) = (1 - ss) / 2
        Dt(7) = (-s + t2 + ss - stst) / 4 : Dt(8) = -t + st
    End Sub
    ''' <summary>
    ''' Three-node side version for Gauss point ig: quadratic shapes for s = -1, 0, +1 go into
    ''' Shape, with interpolated XG, YG and TG. The returned length element is |dX/ds| times the
    ''' weight, times Dpai·x for Ntype = 4. Example: a straight side of length 2 with a centred
    ''' middle node has |dX/ds| = 1, so the centre point returns 0.8888889.
    ''' </summary>
    Private Sub SideJacob(ByVal ig As Integer, ByRef dj As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  境界についてのガウス点での形状関数 sh(i) の計算、
        '            X, Y座標値、および、ヤコビアンの計算を行う。
        '            ヤコビアンは、Sqr(×Wxs^2 + Wys^2) * WeightG(ig)
        '            となる。
        '//////////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim s2, s1, ss, dxs, dys As Double
        s1 = PosGaus(ig) : s2 = 2 * s1
        ss = s1 * s1
        Shape(1) = (-s1 + ss) / 2 : Shape(2) = 1 - ss : Shape(3) = (s1 + ss) / 2
        Ds(1) = (-1 + s2) / 2 : Ds(2) = -s2 : Ds(3) = (1 + s2) / 2
        XG(ig) = 0 : YG(ig) = 0 : TG(ig) = 0 : dxs = 0 : dys = 0
        For i = 1 To 3
            XG(ig) = XG(ig) + XE(i) * Shape(i)
            YG(ig) = YG(ig) + YE(i) * Shape(i)
            TG(ig) = TG(ig) + TE(i) * Shape(i)
            dxs = dxs + Ds(i) * XE(i)
            dys = dys + Ds(i) * YE(i)
        Next
        dj = Math.Sqrt(dxs ^ 2 + dys ^ 2) * WeightG(ig)
        If Ntype = 4 Then dj = dj * Dpai * XG(ig)
    End Sub
    ''' <summary>
    ''' Same as SideJacob for the second surface of a radiation pair. It writes Shape2, XG2, YG2 and
    ''' TG2 from XE2/YE2/TE2 so the first surface's values survive, but it still overwrites the
    ''' shared Ds.
    ''' </summary>
    Private Sub SideJacob2(ByVal ig As Integer, ByRef dj As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  境界についてのガウス点での形状関数 sh(i) の計算、
        '            X, Y座標値、および、ヤコビアンの計算を行う。
        '            ヤコビアンは、Sqr(×Wxs^2 + Wys^2) * WeightG(ig)
        '            となる。
        '//////////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim s2, s1, ss, dxs, dys As Double
        s1 = PosGaus(ig) : s2 = 2 * s1
        ss = s1 * s1
        Shape2(1) = (-s1 + ss) / 2 : Shape2(2) = 1 - ss : Shape2(3) = (s1 + ss) / 2
        Ds(1) = (-1 + s2) / 2 : Ds(2) = -s2 : Ds(3) = (1 + s2) / 2
        XG2(ig) = 0 : YG2(ig) = 0 : TG2(ig) = 0 : dxs = 0 : dys = 0
        For i = 1 To 3
            XG2(ig) = XG2(ig) + XE2(i) * Shape2(i)
            YG2(ig) = YG2(ig) + YE2(i) * Shape2(i)
            TG2(ig) = TG2(ig) + TE2(i) * Shape2(i)
            dxs = dxs + Ds(i) * XE2(i)
            dys = dys + Ds(i) * YE2(i)
        Next
        dj = Math.Sqrt(dxs ^ 2 + dys ^ 2) * WeightG(ig)
        If Ntype = 4 Then dj = dj * Dpai * XG2(ig)
    End Sub

    ''' <summary>
    ''' Evaluates the side at an arbitrary parameter s instead of a Gauss point, storing the
    ''' position in XG(ig), YG(ig) and returning the tangent dx/ds, dy/ds in b1, b2. It overwrites
    ''' Shape, so callers that need Gauss-point values must call SideJacob afterwards.
    ''' </summary>
    Private Sub SideJacobS(ByVal ig As Integer, ByVal s As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef dj As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  境界についてのガウス点での形状関数 sh(i) の計算、
        '            X, Y座標値、および、ヤコビアンの計算を行う。
        '            ヤコビアンは、Sqr(×Wxs^2 + Wys^2) * WeightG(ig)
        '            となる。
        '//////////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim s2, ss, dxs, dys As Double
        s2 = 2 * s : ss = s * s
        Shape(1) = (-s + ss) / 2 : Shape(2) = 1 - ss : Shape(3) = (s + ss) / 2
        Ds(1) = (-1 + s2) / 2 : Ds(2) = -s2 : Ds(3) = (1 + s2) / 2
        XG(ig) = 0 : YG(ig) = 0 : b1 = 0 : b2 = 0
        For i = 1 To 3
            XG(ig) = XG(ig) + XE(i) * Shape(i)
            YG(ig) = YG(ig) + YE(i) * Shape(i)
            b1 = b1 + Ds(i) * XE(i)
            b2 = b2 + Ds(i) * YE(i)
        Next
        dj = Math.Sqrt(b1 ^ 2 + b2 ^ 2) * WeightG(ig)
        If Ntype = 4 Then dj = dj * Dpai * XG(ig)
    End Sub
    ''' <summary>
    ''' Second-surface counterpart of SideJacobS, writing Shape2, XG2(ig) and YG2(ig).
    ''' </summary>
    Private Sub SideJacobS2(ByVal ig As Integer, ByVal s As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef dj As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  境界についてのガウス点での形状関数 sh(i) の計算、
        '            X, Y座標値、および、ヤコビアンの計算を行う。
        '            ヤコビアンは、Sqr(×Wxs^2 + Wys^2) * WeightG(ig)
        '            となる。
        '//////////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim s2, ss, dxs, dys As Double
        s2 = 2 * s : ss = s * s
        Shape2(1) = (-s + ss) / 2 : Shape2(2) = 1 - ss : Shape2(3) = (s + ss) / 2
        Ds(1) = (-1 + s2) / 2 : Ds(2) = -s2 : Ds(3) = (1 + s2) / 2
        XG2(ig) = 0 : YG2(ig) = 0 : b1 = 0 : b2 = 0
        For i = 1 To 3
            XG2(ig) = XG2(ig) + XE2(i) * Shape2(i)
            YG2(ig) = YG2(ig) + YE2(i) * Shape2(i)
            b1 = b1 + Ds(i) * XE2(i)
            b2 = b2 + Ds(i) * YE2(i)
        Next
        dj = Math.Sqrt(b1 ^ 2 + b2 ^ 2) * WeightG(ig)
        If Ntype = 4 Then dj = dj * Dpai * XG2(ig)
    End Sub
    ''' <summary>
    ''' Forward elimination on the upper band. Row i's off-diagonal coefficients are divided by its
    ''' pivot into Ua and Tf(i) is divided too; each later row k1 in the band is then reduced with
    ''' tx = Tk(i, k), which by symmetry equals the lower entry (k1, i). Tk's own off-diagonals stay
    ''' unscaled, so Solver2 divides by the pivot again, and the last row is left to the caller.
    ''' Pivots must be nonzero.
    ''' </summary>
    Private Sub Solver1(ByVal mb As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  総マトリックスを解く（１）：前進消去
        '//////////////////////////////////////////////////////////////////
        Dim i, j, k, k1, m1, m2, ii As Integer
        Dim tx As Double
        Dim latedone As Integer
        ' DoEvents keeps the form responsive, here and then once every 1000 rows.
        System.Windows.Forms.Application.DoEvents()
        latedone = 0
        For i = 1 To Nall - 1
            m2 = mb
            If i + mb - 1 > Nall Then m2 = Nall - i + 1
            tx = Tk(i, 1)
            For j = 2 To m2
                Ua(j) = Tk(i, j) / tx
            Next j
            Tf(i) = Tf(i) / tx
            For k = 2 To m2
                tx = Tk(i, k)
                If tx <> 0 Then
                    k1 = k + i - 1
                    ' Updates row k1 from its diagonal (ii = k gives offset 1) to the band edge,
                    ' skipping zero multipliers.
                    For ii = k To m2
                        If Ua(ii) <> 0 Then
                            m1 = ii - k + 1
                            Tk(k1, m1) = Tk(k1, m1) - tx * Ua(ii)
                        End If
                    Next ii
                    Tf(k1) = Tf(k1) - tx * Tf(i)
                End If
            Next k
            If latedone < 999 Then
                latedone = latedone + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                latedone = 0
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Back substitution from row Nall-1 up to row 1, using the Tu(Nall) the caller has already
    ''' set. Each Tu(i) = Tf(i) - Σ Tk(i, j)·Tu(i+j-1) / Tk(i, 1), where Tf(i) was already
    ''' pivot-scaled by Solver1 and the unscaled row is divided here.
    ''' </summary>
    Private Sub Solver2(ByVal mb As Integer)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  総マトリックスを解く（２）：後退消去
        '//////////////////////////////////////////////////////////////////
        Dim i, j, k, m1 As Integer
        Dim sum As Double
        For i = Nall - 1 To 1 Step -1
            sum = 0.0
            m1 = mb
            If i + mb - 1 > Nall Then m1 = Nall - i + 1
            For j = 2 To m1
                k = j + i - 1
                sum = sum + Tk(i, j) * Tu(k)
            Next j
            Tu(i) = Tf(i) - sum / Tk(i, 1)
        Next i
    End Sub
    ''' <summary>
    ''' Picks the first property level i whose bound TempMat(kmat, i) is at or above tempmesh, else
    ''' the last level. Example with bounds 100, 200, 300: 150 gives 2, 100 gives 1 and 350 gives 3.
    ''' If NMdiv(kmat) is 0 the loop does not run and kdiv keeps its incoming value.
    ''' </summary>
    Private Sub StateCalc(ByVal kmat As Integer, ByRef kdiv As Integer, _
                                    ByVal tempmesh As Double)
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  ガウス点での温度の値より材料物性値のレベルの決定を行う。
        'kmat=材料物性値番号
        'kdiv→材料物性値レベル（何番目のdivision level になるかを定める。
        'tempmesh=温度メッシュ値
        '//////////////////////////////////////////////////////////////////
        Dim i As Integer
        For i = 1 To NMdiv(kmat)
            kdiv = i
            If tempmesh <= TempMat(kmat, i) Then
                Exit For
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Scatters the upper triangle of Ek and Em into the band through NPrefer. Steady runs add Ek
    ''' straight into Tk; transient runs keep conduction in Rkc and capacity in Rmc so that each
    ''' step can weight them by Dtime. Each pair's equation numbers must differ by less than the
    ''' band width.
    ''' </summary>
    Private Sub Store()
        '//////////////////////////////////////////////////////////////////
        'PURPOSE  :  ElemMatrix で求めたマトリックスから、全体マトリックスに組み込む。
        '//////////////////////////////////////////////////////////////////
        Dim i, j, k, n1, n2, n3 As Integer
        For i = 1 To Nvar
            For j = i To Nvar
                n1 = NPrefer(i) : n2 = NPrefer(j)
                If n1 > n2 Then
                    n3 = n1 : n1 = n2 : n2 = n3
                End If
                If Mstat = 0 Then
                    Tk(n1, n2 - n1 + 1) = Tk(n1, n2 - n1 + 1) + Ek(i, j)
                Else
                    Rkc(n1, n2 - n1 + 1) = Rkc(n1, n2 - n1 + 1) + Ek(i, j)
                    Rmc(n1, n2 - n1 + 1) = Rmc(n1, n2 - n1 + 1) + Em(i, j)
                End If
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Called only when KTempCond is nonzero: +1 raises any value below TempIniMin up to it, and -1
    ''' lowers any value above TempIniMax down to it.
    ''' </summary>
    Private Sub TempCheck()
        Dim i As Integer
        For i = 1 To Nall
            If KTempCond > 0 Then
                If Tu(i) < TempIniMin Then Tu(i) = TempIniMin
            Else
                If Tu(i) > TempIniMax Then Tu(i) = TempIniMax
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Formats seconds as hours, minutes and seconds, adding one second before rounding. Example:
    ''' 3725.4 gives rh = 1 with 125.4 left, rm = 2, and seconds CInt(6.4) = 6, so " 1h 2min 6s",
    ''' since Str puts a space before non-negative numbers.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        '秒の値を時：分：秒に変換する。
        Dim rh, rm As Single
        rh = Int(rsec / 3600)
        rsec = rsec - rh * 3600
        rm = Int(rsec / 60)
        rsec = CInt(rsec + 1 - rm * 60)
        tima = Str(rh) + "h" + Str(rm) + "min" + Str(rsec) + "s"
    End Sub
    ''' <summary>
    ''' Seconds from date1 to date2 from the time of day to the millisecond; any difference in
    ''' calendar date counts as exactly one day. Example: 23:59:50 to 00:00:05 the next day gives
    ''' 86390 and 86405, so 15.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As System.DateTime, ByVal date2 As System.DateTime) As Single
        '日時から時間を引くための関数
        Dim tmpa, d1, d2 As Single
        d2 = 0
        If System.DateTime.Compare(date1.Date, date2.Date) <> 0 Then d2 = 3600 * 24
        d1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        d1 = d1 + 0.001 * date1.Millisecond
        d2 = d2 + 3600 * date2.Hour + 60 * date2.Minute
        d2 = d2 + date2.Second
        d2 = d2 + 0.001 * date2.Millisecond
        tmpa = d2 - d1
        TimeLap = tmpa
    End Function
    ''' <summary>
    ''' Unit normal of surface 1 (kind 0) or surface 2 (kind 1) at Gauss point ig. It takes the
    ''' points at s0 - 0.01 and s0 + 0.01, forms the chord between them and rotates it to (dy, -dx).
    ''' For a side running from (0,0) to (1,0) this gives (0, -1), so the side the normal points to
    ''' depends on node order.
    ''' </summary>
    Private Sub VectorCalc(ByVal kind As Integer, ByVal ig As Integer, ByRef snbuf() As Double)
        Dim i, j As Integer
        Dim rlen, bx, s0, s1, s2 As Double
        Dim xq(2, 2), snc(2) As Double
        s0 = PosGaus(ig)
        For i = 1 To 2
            Select Case i
                Case 1
                    s1 = s0 - 0.01
                Case 2
                    s1 = s0 + 0.01
            End Select
            If kind = 0 Then
                Call SideJacobS(ig, s1, bx, s2, rlen)
                xq(i, 1) = XG(ig)
                xq(i, 2) = YG(ig)
            Else
                Call SideJacobS2(ig, s1, bx, s2, rlen)
                xq(i, 1) = XG2(ig)
                xq(i, 2) = YG2(ig)
            End If
        Next i
        For j = 1 To 2
            snc(j) = xq(2, j) - xq(1, j)
        Next j
        snbuf(1) = snc(2)
        snbuf(2) = -snc(1)
        rlen = 0
        For j = 1 To 2
            rlen = rlen + snbuf(j) * snbuf(j)
        Next
        rlen = Math.Sqrt(rlen)
        For j = 1 To 2
            snbuf(j) = snbuf(j) / rlen
        Next j
    End Sub
    ''' <summary>
    ''' Squared distance from surface 1's point ig to surface 2's point kg, and the unit vector
    ''' between them: (0,0) to (3,4) gives rlen2 = 25 and (0.6, 0.8).
    ''' </summary>
    Private Sub VectorCalG(ByVal ig As Integer, ByVal kg As Integer, ByRef rlen2 As Double, ByRef sdbuf() As Double)
        Dim dxg, sd1, sd2, div1 As Double
        dxg = XG2(kg) - XG(ig)
        sd1 = YG2(kg) - YG(ig)
        rlen2 = dxg * dxg + sd1 * sd1
        div1 = Math.Sqrt(rlen2)
        sdbuf(1) = dxg / div1
        sdbuf(2) = sd1 / div1
    End Sub
#End Region
    ''' <summary>
    ''' Runs the whole analysis when the form loads, then closes the form. It writes headers, sets
    ''' the band width and initial state, adds boundary and source terms for step 1 and the element
    ''' matrices. It then loops: assemble, fix temperatures, solve and, for transient runs, write
    ''' output, pick the next step and rebuild whatever depends on temperature or on the boundary
    ''' step.
    ''' </summary>
    Private Sub Th2DCal3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '//////////////////////////////////////////////////////////////////
        '計算の実行
        '//////////////////////////////////////////////////////////////////
        Dim i, nbandmax, nall1, nup, nm, kyn, nc, ncx, isw As Integer
        Dim latedone, ihs, ib, ie, jc, kn, n3, ncnext, iend As Integer
        Dim tmpa, tim1, timebuf As String
        Dim ridan, FwStep As Single
        Dim ProgBarLate, ProgBandLate, ProgBarTemp As Single
        Dim CalDateStart, CalDateEnd, CalDateTimeOut As System.DateTime
        Dim TimeOverall, rksum, rkcount, rkcount2, b2sum, tt, tt1, TimeNextOut, TimeAft As Double
        Dim DtimeNext, dtemp, trest, tfix As Double
        '★計算時間経過を表示するための準備
        Dim g As System.Drawing.Graphics
        Dim f As System.Drawing.Font
        Dim brs As System.Drawing.Brush
        g = PictureBox2.CreateGraphics           ' 表示用 PictureBox オプジェクトの Graphics オプジェクトを生成
        f = New System.Drawing.Font("ＭＳ ゴシック", 9)            ' 文字列の描画に使用するフォントオブジェクトを生成
        brs = New System.Drawing.SolidBrush(System.Drawing.Color.Black)  'Brush オブジェクトを生成

        timebuf = ""
        Call Show()
        Call TimCal(0, timebuf)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        Call Me.Refresh()


        Fw1 = 0.0 : Fw2 = 100.0
        Call ResFile1U()
        tim1 = "初期設定処理  "
        Call TimCal(1, timebuf)
        tim1 = tim1 + timebuf
        ' "初期設定処理" と時刻表示
        g.Clear(System.Drawing.Color.White)           ' 表示消去
        g.DrawString(tim1, f, brs, 1, 1)       ' PictureBoxに文字列を出力
        '軸方向の区間境界の値を求め、境界値をベースに１次元要素を作成する。
        Dim temp1(Npoint), temp2(Npoint) As Single
        Call AxisValueTreat(temp1, temp2)
        ReDim Kcomp(Npoint)
        For i = 1 To Npoint
            Kcomp(i) = i
        Next i
        Call BandWidth2(nbandmax, Kcomp)
        Call PnumImproveNew(isw, nbandmax, temp1, temp2)
        ' InitialSet1 must precede the ReDim of Tk because it sets Nall.
        Call InitialSet1()
        ReDim Tk(Nall, isw), Ua(isw)
        Call ResFile2(isw)

        ' FwStep is the progress gained per output mesh (Nstep = 1), or per unit of simulated time
        ' over all cycles.
        If Mstat > 0 Then
            If Nstep = 1 Then
                FwStep = (Fw2 - Fw1) / Ntime
                ProgBarTemp = Ntime
            Else
                TimeOverall = 0
                For i = 1 To Nstep
                    TimeOverall = TimeOverall + TimeStep(i)
                Next
                ProgBarTemp = Ncycle * TimeOverall
                FwStep = (Fw2 - Fw1) / ProgBarTemp
            End If
        End If
        ' Flux loads for step 1 go into Tf first; HeatTrans and QHeat add to it before it is
        ' copied to Fc.
        If Nflux > 0 Then Call HeatFluxSet(1)
        '計算のベースとなる全体マトリックスを作成する

        nm = 0
        If Mstat > 0 Then 'Nstep 変数導入に対応する非定常計算用
            ReDim Rkc(Nall, isw), Rmc(Nall, isw)
            TimeNew = 0
            nc = 0 : kyn = 0
            ' Writes the initial field as time mesh 0, which also starts the min/max range.
            Call ResFile3(nm, nc, kyn)
            CalDateStart = Now
            rkcount = 0
            CalDateEnd = CalDateStart
            rkcount2 = 0 : nm = 1
            nc = 1
            ' tt1 caps the step size at one output interval, or at the length of the first
            ' boundary step.
            Dtime = DtimeInit : DtimeNext = Dtime
            If Nstep = 1 Then
                tt1 = TimeMax / Ntime
            Else
                tt1 = TimeStep(1)
                ncnext = Idcycle : TimeAft = 0
                CalDateTimeOut = CalDateStart
            End If
            TimeNew = Dtime
            TimeNextOut = tt1
            ihs = 0
        End If
        ' 全体マトリックスへの要素マトリックス値の加算
        ' 要素剛性行列（係数行列）の計算
        kyn = 1
        If Namb > 0 Then Call HeatTrans(1) '熱伝達境界条件による剛性行列、ベクトル
        If Nqint > 0 Then Call QHeat(1)  '内部発熱量の処理
        ' Snapshot of the constant parts taken before the element loop; in transient mode Store
        ' then adds conduction into Rkc on top of the convection copied here.
        If Mstat > 0 Then
            For i = 1 To Nall
                Fc(i) = Tf(i)
                For jc = 1 To isw
                    Rkc(i, jc) = Tk(i, jc)
                Next jc
            Next i
            If Nrad > 0 Then ' 放射による熱（保温）設定
                ReDim Rkr(Nall, isw), Fr(Nall)
                Call Radiation(1)
            End If
        End If
        tim1 = "要素計算中   "
        Call TimCal(1, timebuf)
        tim1 = tim1 + timebuf
        ' "要素計算中" と時刻表示
        g.Clear(System.Drawing.Color.White)           ' 表示消去
        g.DrawString(tim1, f, brs, 1, 1)       ' PictureBoxに文字列を出力
        System.Windows.Forms.Application.DoEvents()
        latedone = 0

        For ie = 1 To Nelem
            Call ElemMatrix(ie)
            Call Store()
            ' DoEvents every 100 elements keeps the form responsive.
            If latedone < 99 Then
                latedone = latedone + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                latedone = 0
            End If
        Next
        If Mstat = 0 Then
            ' A steady run shows 30% once the elements are assembled.
            ridan = 0.7 * Fw1 + 0.3 * Fw2
            ProgressBar1.Value = 100 * ridan / Fw2
        End If
        iend = 0
        Do
            If Mstat > 0 Then
                System.Windows.Forms.Application.DoEvents()
                latedone = 0
                ' Trapezoidal step: Tf = 2(Fc + Fr) - (K + Kr - 2M/Dtime)·Tu and Tk = K + 2M/Dtime
                ' + Kr, with K = Rkc and M = Rmc. For columns jc below row i, the sweep reads the
                ' stored upper entry. Example isw = 3, i = 5: jc = 3 reads (3, offset 3), jc = 5
                ' the diagonal and jc = 7 reads (5, offset 3).
                For i = 1 To Nall
                    Tf(i) = 2 * Fc(i)
                    If Nrad > 0 Then Tf(i) = Tf(i) + 2 * Fr(i)
                    ncx = i - isw + 1
                    If ncx < 1 Then ncx = 1
                    nall1 = i + isw - 1
                    If nall1 > Nall Then nall1 = Nall
                    For jc = ncx To nall1
                        If i <= jc Then
                            nup = jc - i + 1 : n3 = i
                        Else
                            nup = i - jc + 1 : n3 = jc
                        End If
                        rksum = Rkc(n3, nup)
                        If Nrad > 0 Then rksum = rksum + Rkr(n3, nup)
                        Tf(i) = Tf(i) - (rksum - Rmc(n3, nup) * 2.0 / Dtime) * Tu(jc)
                    Next jc
                    ncx = isw
                    If i + isw - 1 > Nall Then ncx = Nall - i + 1
                    For jc = 1 To ncx
                        Tk(i, jc) = Rkc(i, jc) + Rmc(i, jc) * 2.0 / Dtime
                        If Nrad > 0 Then Tk(i, jc) = Tk(i, jc) + Rkr(i, jc)
                    Next jc
                    If latedone < 999 Then
                        latedone = latedone + 1
                    Else
                        System.Windows.Forms.Application.DoEvents()
                        latedone = 0
                    End If
                Next i
                ' Surface-pair radiation is added after Tk and Tf are rebuilt, because RadGroup
                ' adds into them directly.
                If NradG > 0 Then Call RadGroup() ' 放射による熱（保温）設定
            End If
            If Nbound > 0 Then
                '強制拘束条件による境界項の整理
                For ib = 1 To Nbound
                    kn = Kcomp(Nrest(ib))
                    nup = Ndim * (kn - 1) + 1
                    tfix = TempFix(ib, kyn)
                    ' A TempFix value of -998.9 or below means no fixed temperature for this node
                    ' in this step.
                    If tfix > -998.9 Then
                        Call RestCond(nup, isw, tfix)
                    End If
                Next ib
            End If
            Call Solver1(isw)  'Gauss 正規化
            ' Solver1 stops at row Nall-1, so the last unknown is solved here from the reduced
            ' last row before Solver2 back-substitutes.
            Tu(Nall) = Tf(Nall) / Tk(Nall, 1)
            Call Solver2(isw)  '連立方程式の解の算定
            If Mstat > 0 Then
                If KTempCond <> 0 Then Call TempCheck()
            End If
            System.Windows.Forms.Application.DoEvents()
            If Mstat = 0 Then
                Call ResFile3(nm, nc, kyn)
                iend = 1
            Else
                ' Timing bookkeeping: CalDateStart/CalDateEnd are the wall-clock times around the
                ' latest step and rkcount/rkcount2 the simulated times there; ReqTime later scales
                ' their ratio.
                If Nstep = 1 Then
                    CalDateTimeOut = CalDateStart
                    TimeAft = rkcount
                End If
                CalDateStart = CalDateEnd
                rkcount = rkcount2
                CalDateEnd = Now
                rkcount2 = TimeNew
                ' An output time counts as reached within 0.01%, and TimeNew is snapped to it.
                If TimeNew > 0.9999 * TimeNextOut Then
                    TimeNew = TimeNextOut
                    If Nstep = 1 Then
                        nup = 1
                    Else
                        ' With several boundary steps, output is written only for the steps of
                        ' cycle ncnext; after its last step ncnext moves Idcycle cycles on, capped
                        ' at Ncycle.
                        If nc = ncnext Then
                            nup = 1
                            If kyn = Nstep Then
                                ncnext = ncnext + Idcycle
                                If ncnext > Ncycle Then ncnext = Ncycle
                            End If
                        Else
                            nup = 0
                        End If
                    End If
                    '            出力時刻ならば、計算結果を書き出す。
                    If nup > 0 Then Call ResFile3(nm, nc, kyn)
                    '                次回出力の残り割合
                    If Nstep = 1 Then
                        ProgBarLate = nm
                    Else
                        ProgBandLate = TimeNextOut - ProgBarLate
                        ProgBarLate = TimeNextOut
                    End If
                    '            残り時間の表示
                    If Nstep = 1 Then
                        ' b2sum is a simulated span and tt the wall-clock seconds it took, both
                        ' from the recorded times. When the Nstep = 1 span is shorter than Dtime,
                        ' the last step's wall time paired with Dtime is used instead.
                        b2sum = rkcount - TimeAft
                        If b2sum >= Dtime Then
                            tt = TimeLap(CalDateTimeOut, CalDateStart)
                        Else
                            b2sum = Dtime
                            tt = TimeLap(CalDateStart, CalDateEnd)
                        End If
                    Else
                        b2sum = rkcount2 - TimeAft
                        tt = TimeLap(CalDateTimeOut, CalDateEnd)
                    End If
                    ReqTime(ProgBarLate, ProgBarTemp, b2sum, tt)
                    '            次回出力までの残り割合
                    If Nstep = 1 Then
                        Fw1 = Fw1 + FwStep
                    Else
                        Fw1 = Fw1 + ProgBandLate * FwStep
                    End If
                    ProgressBar1.Value = 100 * Fw1 / Fw2
                    If Nstep = 1 Then
                        nm = nm + 1
                        TimeNextOut = TimeMax * nm / Ntime
                    Else
                        ' Moving to the next boundary step sets ihs, so the matrices are rebuilt
                        ' for that step below.
                        If kyn < Nstep Then
                            kyn = kyn + 1
                        Else
                            nc = nc + 1
                            kyn = 1
                        End If
                        TimeNextOut = TimeNextOut + TimeStep(kyn)
                        ihs = 1
                    End If
                End If
                If Nstep = 1 Then
                    If nm > Ntime Then
                        iend = 1
                    End If
                Else
                    If nc > Ncycle Then
                        iend = 1
                    End If
                End If
                '            非定常計算の場合、T-新規計算が時刻内にあれば続行
                If iend = 0 Then
                    '                温度の変化をチェックし、次の時間間隔を決める。
                    If DtimeNext < tt1 Then
                        Call DtempCalc(dtemp)
                        If DtimeNext = Dtime Then
                            If dtemp = 0 Or dtemp < 0.5 * DtempMax Then
                                DtimeNext = 2 * Dtime 'Dtimeの2倍に更新
                            End If
                            If DtimeNext > 0.999 * tt1 Then
                                DtimeNext = tt1
                            End If
                        End If
                        For i = 1 To Nall
                            TUx(i) = Tu(i)
                        Next i
                    End If
                    ' The step is shortened to land exactly on the next output time when less than
                    ' about one proposed step remains: TimeNextOut = 100, TimeNew = 90 and
                    ' DtimeNext = 16 give Dtime = 10.
                    trest = TimeNextOut - TimeNew
                    If ihs = 0 Then
                        If trest < 1.001 * DtimeNext Then
                            Dtime = trest
                        Else
                            Dtime = DtimeNext
                        End If
                    Else   ' 境界条件ステップ更新時
                        ' A new boundary step restarts the timing reference and the step size from
                        ' DtimeInit, with the new step's length as the cap.
                        CalDateStart = Now
                        rkcount = TimeNew
                        CalDateEnd = CalDateStart
                        rkcount2 = 0
                        TimeAft = rkcount
                        CalDateTimeOut = CalDateStart
                        Dtime = DtimeInit : DtimeNext = Dtime
                        tt1 = TimeStep(kyn)
                    End If
                    TimeNew = TimeNew + Dtime
                    ' Rebuilds when properties depend on temperature (NMdivMax > 1) or the
                    ' boundary step changed. Everything is zeroed, flux, convection and heat
                    ' generation of step kyn are added and copied into Fc and Rkc, and the
                    ' elements are re-integrated at the current temperatures into Rkc and Rmc.
                    If NMdivMax > 1 Or ihs > 0 Then  ' マトリックス Tk の更新
                        ihs = 0
                        For i = 1 To Nall
                            Tf(i) = 0.0 : Fc(i) = 0.0
                            For jc = 1 To isw
                                Tk(i, jc) = 0.0 : Rkc(i, jc) = 0.0 : Rmc(i, jc) = 0.0
                            Next jc
                        Next i
                        If Nflux > 0 Then Call HeatFluxSet(kyn)
                        If Namb > 0 Then Call HeatTrans(kyn)
                        If Nqint > 0 Then Call QHeat(kyn)   '内部発熱量の処理
                        For i = 1 To Nall
                            Fc(i) = Tf(i)
                            For jc = 1 To isw
                                Rkc(i, jc) = Tk(i, jc)
                            Next jc
                        Next i
                        tim1 = "要素計算中   "
                        Call TimCal(1, timebuf)
                        tim1 = tim1 + timebuf
                        ' "要素計算中" と時刻表示
                        g.Clear(System.Drawing.Color.White)           ' 表示消去
                        g.DrawString(tim1, f, brs, 1, 1)       ' PictureBoxに文字列を出力
                        latedone = 0
                        For ie = 1 To Nelem
                            Call ElemMatrix(ie)
                            Call Store()
                            If latedone < 99 Then
                                latedone = latedone + 1
                            Else
                                System.Windows.Forms.Application.DoEvents()
                                latedone = 0
                            End If
                        Next
                    End If
                    '                    放射による熱（保温）設定
                    If Nrad > 0 Then
                        For i = 1 To Nall
                            For jc = 1 To isw
                                Rkr(i, jc) = 0.0
                            Next jc
                            Fr(i) = 0.0
                        Next i
                        Call Radiation(kyn)
                    End If
                End If
            End If
            '    計算時間
            tim1 = "ﾙｰﾌﾟ終了   "
            Call TimCal(1, timebuf)
            tim1 = tim1 + timebuf
            ' "ﾙｰﾌﾟ終了" と時刻表示
            g.Clear(System.Drawing.Color.White)           ' 表示消去
            g.DrawString(tim1, f, brs, 1, 1)       ' PictureBoxに文字列を出力
        Loop Until iend = 1
        ' Writes the summary table only after all blocks, so it covers the whole run.
        Call ResFile4()   '最低・最高温度データ書込み
        ProgressBar1.Value = 100
        Call TimCal(1, timebuf)
        tim1 = "END   " + timebuf
        SwK.WriteLine(tim1)
        SwK.Close()
        Label1.Text = "計算終了！"
        Label2.Text = "計算結果をファイルへ出力しました。"
        Label3.Text = tim1
        tmpa = "計算が終了しました。"
        Me.BringToFront()
        tmpa = tmpa + vbCrLf + CalcRes
        ' In batch mode no message box is shown; Kfinish tells the caller the run is complete.
        If Th2DCom.KindBatch = 0 Then
            MsgBox(tmpa, , "計算確認")
        Else
            Th2DCom.Kfinish = 1
        End If
        g.Dispose()                ' Graphics オブジェクトの解放
        f.Dispose()
        brs.Dispose()
        ' Disposes the drawing objects first, then closes the form once the result file is closed.
        Me.Close()
    End Sub
End Class
