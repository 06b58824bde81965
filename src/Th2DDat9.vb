' Merges two two-dimensional heat-analysis structures read from data files, a base and an added
' one, into a single structure held in the shared analysis arrays. Each file is loaded through
' DfileInputU and copied aside. DataStore1 keeps the base with its boundary, load and time data,
' and DataStore2 keeps only the added mesh and materials, because the next load overwrites the
' shared arrays. The added nodes are then moved onto the base by zero, one or two joint nodes
' (NewData2) and merged with base nodes that coincide (ReNumPoint). The elements and materials are
' joined (Assemble) before DfilePrep puts the base's conditions back. A preview button draws both
' structures at a common scale with the joint nodes circled.
Option Strict Off
Option Explicit On
Imports System.Math
Public Class Th2DDat9
    Inherits System.Windows.Forms.Form

    'このモジュール内で使われる変数
    Dim Title1 As String 'タイトル（80字以内）
    Dim Initdata1 As Integer '初期値設定の有無 (>0 : あり)

    Dim KindAssem As Integer  '構造合成の種類 (0 : 調整済み, 1 : 結合点１点指定, 2 : 同２点指定）
    Dim Namb1 As Integer    '環境条件のタイプ数　(0 to  )
    Dim Nbound1 As Integer  '境界条件の数          (0 to  )
    Dim Nelem1 As Integer   '要素の数　（要素数）
    Dim Nelem2 As Integer   '要素の数　（要素数）
    Dim Nflux1 As Integer   '熱流入のタイプ数　(0 to  )
    Dim Nmat1 As Integer   '材料のタイプ数　(> 0)
    Dim Nmat2 As Integer   '材料のタイプ数　(> 0)

    ''' <summary>
    ''' Width of the second dimension of Cspec1, Rlamda1 and TempMat1, set from NMdivMax in
    ''' DataStore1; Assemble copies that many columns. NMdiv2m plays the same role for the added
    ''' structure.
    ''' </summary>
    Dim NMdiv1m As Integer   '各材料の比熱等の定義点数  (> 0)  MAX
    Dim NMdiv2m As Integer   '各材料の比熱等の定義点数  (> 0)  MAX

    Dim Npoint1 As Integer  '節点の数　（節点数）
    Dim Npoint2 As Integer  '節点の数　（節点数）
    Dim Nqint1 As Integer   '内部熱発生要素の数　(0 to  )
    Dim Nrad1 As Integer   '熱放射のタイプ数　(0 to  )
    Dim Nstep1 As Integer   '時刻数　（KstepEまで計算，時刻数）

    Dim Kelemq1 As Integer()    '内部発熱要素の要素番号
    ''' <summary>
    ''' Only entries 1 and 2 are used, paired by index with KPbase; entry 2 is read and checked only
    ''' when KindAssem is 2.
    ''' </summary>
    Dim KPadd(2) As Integer '構造を追加する際の結合点（添え字：次数，追加）
    Dim Kpamb1 As Integer(,)    '環境条件の要素, 方向, 節点１, 節点２
    Dim KPbase(2) As Integer '構造を追加する元のベースの構造の結合点（添え字：次数，ベース）
    Dim Kpflux1 As Integer(,)   '熱流入の要素, 方向, 節点１, 節点２
    Dim Kprad1 As Integer(,)    '熱放射の要素, 方向, 節点１, 節点２
    Dim NMdiv1 As Integer()     '各材料の定義点数   (添え字：材料番号).材料毎に異なる
    Dim NMdiv2 As Integer()     '各材料の定義点数   (添え字：材料番号).材料毎に異なる
    Dim NNelem1 As Integer(,)   '各要素の角を定義する節点番号(要素, １から8の定義)
    Dim NNelem2 As Integer(,)   '各要素の角を定義する節点番号(要素, １から8の定義)
    Dim Nrest1 As Integer() '境界条件の節点番号
    Dim NumMat1 As Integer() '対象とする要素の材料の番号
    Dim NumMat2 As Integer() '対象とする要素の材料の番号
    ''' <summary>
    ''' Filled by ReNumPoint: each value is either a base node number, when the added node coincides
    ''' with it, or a number above Npoint1 for a new node.
    ''' </summary>
    Dim NumPoint2 As Integer()  '構造追加の際の新しい節点番号(添え字：追加構造の節点番号)
    Dim Alpha1 As Single(,)     '熱伝達率の指定点, 時刻 (1/100°C)
    Dim Cspec1 As Single(,)     '比熱（cal/g°C）
    Dim Cspec2 As Single(,)     '比熱（cal/g°C）
    Dim Pnorm1 As Single(,)     '熱流入量 (kcal/h m2)
    Dim Qint1 As Single(,)      '内部発熱量 (kcal/h m2)
    Dim RadRate1 As Single(,)   '放熱定数
    Dim Rlamda1 As Single(,)    '熱伝導率（cal/cm sec °C）
    Dim Rlamda2 As Single(,)    '熱伝導率（cal/cm sec °C）
    Dim Rou1 As Single()    '密度（g/cm3）
    Dim Rou2 As Single()    '密度（g/cm3）
    Dim TempAmb1 As Single(,)   '環境温度 (1/100°C)
    Dim TempFix1 As Single(,)   '既知温度 (1/100°C)
    Dim TempInit1 As Single()   '初期温度 (1/100°C)
    Dim TempMat1 As Single(,)   '材料特性温度 (1/100°C)
    Dim TempMat2 As Single(,)   '材料特性温度 (1/100°C)
    Dim TempRad1 As Single(,)   '周辺温度 (1/100°C)
    Dim TimeStep1 As Single()   '時刻設定値（時間）
    Dim Xdata1 As Single()      'Ｘ軸方向の節点座標 (cm)  m}
    Dim Xdata2 As Single()      'Ｘ軸方向の節点座標 (cm)  m}
    Dim Ydata1 As Single()      'Ｙ軸方向の節点座標 (cm)  m+3}
    Dim Ydata2 As Single()      'Ｙ軸方向の節点座標 (cm)  m+3}

    ''' <summary>
    ''' Returns twice the signed area of the triangle (x1,y1), (x2,y2), (xb,yb): positive when the
    ''' three points run counter-clockwise, negative when clockwise, zero when they are in line. For
    ''' (0,0), (1,0), (0,1) the three terms give 0 + 1 + 0 = 1.
    ''' </summary>
    Private Sub AreaCalc(ByRef area As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal xb As Single, ByVal yb As Single)
        area = (x1 * y2 - y1 * x2) + (x2 * yb - y2 * xb) + (xb * y1 - yb * x1)

    End Sub

    ''' <summary>
    ''' Joins the stored base and added meshes into the shared element and material arrays. Base
    ''' elements and materials keep their numbers. Each added material is compared with the existing
    ''' ones field by field and is either reused or appended. Added elements are appended with
    ''' material and node numbers mapped through NMda2 and NumPoint2, so ReNumPoint must have filled
    ''' NumPoint2 first.
    ''' </summary>
    Private Sub Assemble()

        '追加構造の要素数など

        Nelem = Nelem1 + Nelem2   '解析対象の要素数　（要素数）
        ' Nmat is first the upper bound used to size the arrays; it is reset to Nmat1 below and
        ' grows only for added materials that match nothing.
        Nmat = Nmat1 + Nmat2  '材料のタイプ数　(> 0)

        ReDim NNelem(Nelem, 8)
        ReDim NumMat(Nelem) '対象とする要素の材料の番号
        ReDim NMdiv(Nmat) '各材料の定義点数   (添え字：材料番号).材料毎に異なる
        ReDim Rou(Nmat)    '密度（g/cm3）

        Dim k1, k2, k3, N1, Nmat1c As Integer
        Dim NMda2(Nmat2) As Integer


        '最大材料特性定義点数の設定

        If NMdiv1m >= NMdiv2m Then
            NMdivMax = NMdiv1m
        Else
            NMdivMax = NMdiv2m
        End If

        'mat1<- matA-matBの場合は，matB＝mat1
        'mat2が未定義の材料の場合
        '材料の熱定数格納

        ReDim Cspec(Nmat, NMdivMax) '比熱（cal/g°C）
        ReDim Rlamda(Nmat, NMdivMax) '熱伝導率（cal/cm sec °C）
        ReDim TempMat(Nmat, NMdivMax) '材料特性温度 (1/100°C)

        '材料１のデータ設定

        For k1 = 1 To Nelem1
            NumMat(k1) = NumMat1(k1)
            For k2 = 1 To 8
                NNelem(k1, k2) = NNelem1(k1, k2)   '必要のないケースが多い
            Next k2
        Next k1

        For k1 = 1 To Nmat1
            NMdiv(k1) = NMdiv1(k1)
            Rou(k1) = Rou1(k1)
            For k2 = 1 To NMdiv1m
                Cspec(k1, k2) = Cspec1(k1, k2)
                Rlamda(k1, k2) = Rlamda1(k1, k2)
                TempMat(k1, k2) = TempMat1(k1, k2)
            Next k2
        Next k1

        ' From here Nmat counts the materials placed so far, so the search below also compares
        ' against added materials already appended.
        Nmat = Nmat1

        ' Example: the base has 2 materials and the added structure has 2. If added material 1
        ' equals base material 2 and added material 2 equals neither, NMda2 becomes (2, 3) and
        ' Nmat ends at 3.
        For k1 = 1 To Nmat2
            'K2=0 : 新しい材料
            k2 = 0
            ' k2 ends at 0 only when every compared field of existing material N1 is exactly
            ' equal, and the first such N1 is taken. Values are compared with <>, so a Single that
            ' differs in its last bit counts as a different material.
            For N1 = 1 To Nmat
                If NMdiv2(k1) <> NMdiv(N1) Then
                    k2 = 1
                End If
                If k2 = 0 Then
                    If Rou2(k1) <> Rou(N1) Then
                        k2 = 1
                    End If
                End If
                If k2 = 0 Then
                    For k3 = 1 To NMdiv2(k1)
                        If Cspec2(k1, k3) <> Cspec(N1, k3) Then
                            k2 = 1
                        End If
                        If k2 = 0 Then
                            If Rlamda2(k1, k3) <> Rlamda(N1, k3) Then
                                k2 = 1
                            End If
                        End If
                        If k2 = 0 Then
                            If TempMat2(k1, k3) <> TempMat(N1, k3) Then
                                k2 = 1
                            End If
                        End If
                        If k2 > 0 Then
                            Exit For
                        End If
                    Next k3
                End If
                '処理の材料と一致した場合
                If k2 = 0 Then
                    Nmat1c = N1   ' Nmat1cは既存材料の場合の材料番号
                    Exit For
                End If
                ' Clears the mismatch before the next candidate is tried; on the last candidate k2
                ' is left set, which the test after the loop reads as no match found.
                If N1 < Nmat Then
                    k2 = 0
                End If
            Next N1

            If k2 > 0 Then
                Nmat = Nmat + 1
                NMdiv(Nmat) = NMdiv2(k1)
                Rou(Nmat) = Rou2(k1)
                ' Copies all NMdiv2m columns; entries past NMdiv2(k1) are the zeros left by the
                ' ReDim in DataStore2.
                For k3 = 1 To NMdiv2m
                    Cspec(Nmat, k3) = Cspec2(k1, k3)
                    Rlamda(Nmat, k3) = Rlamda2(k1, k3)
                    TempMat(Nmat, k3) = TempMat2(k1, k3)
                Next k3
                Nmat1c = Nmat

            End If
            NMda2(k1) = Nmat1c   'NMda2(k1)は追加構造fileの材料番号に対応する新framework材料番号
        Next k1

        ' Added elements follow the base ones, so the base element numbers used by the base's
        ' loads and conditions stay valid.
        Nelem = Nelem1

        For k1 = 1 To Nelem2

            Nelem = Nelem + 1
            NumMat(Nelem) = NMda2(NumMat2(k1))
            For k3 = 1 To 8
                ' NNelem2 holds the added file's own node numbers; NumPoint2 turns each into its
                ' merged number from ReNumPoint.
                NNelem(Nelem, k3) = NumPoint2(NNelem2(k1, k3))
            Next k3
        Next k1
    End Sub

    ''' <summary>
    ''' Finds the bounding box of the nodes of elements k1 to k2 whose KdrawElem flag is positive
    ''' and writes it to the four ByRef arguments. The first node seen sets all four values; if no
    ''' element is flagged, the arguments are left as they came in.
    ''' </summary>
    Private Sub AxisCheck2D(ByVal k1 As Integer, ByVal k2 As Integer, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single)

        Dim ic As Integer
        Dim ne1, Nc, Nc1 As Integer

        Nc = 0


        '全体構造における最大と最小の座標を求める.

        For ne1 = k1 To k2
            If KdrawElem(ne1) > 0 Then

                For Nc1 = 1 To 8
                    ic = NNelem(ne1, Nc1)   'ne1要素の1から8節点を表示する．
                    If Nc = 0 Then    '最初の１点
                        Nc = 1
                        xmin = X(ic)
                        xmax = xmin
                        ymin = Y(ic)
                        ymax = ymin
                    Else    '２点目以降
                        ' ElseIf is enough because after the first point xmin <= xmax, so one
                        ' value cannot be both below the minimum and above the maximum.
                        If X(ic) < xmin Then
                            xmin = X(ic)
                        ElseIf X(ic) > xmax Then
                            xmax = X(ic)
                        End If
                        If Y(ic) < ymin Then
                            ymin = Y(ic)
                        ElseIf Y(ic) > ymax Then
                            ymax = Y(ic)
                        End If
                    End If
                Next Nc1
            End If
        Next ne1

    End Sub

    ''' <summary>
    ''' Copies the structure now in the shared arrays (the base) into the "1" fields, sizing each
    ''' field from the shared counts first, and records those counts in Nelem1, Npoint1 and the
    ''' rest. It must run before the added file is loaded, since that load replaces the shared data.
    ''' </summary>
    Private Sub DataStore1()

        ReDim NNelem1(Nelem, 8)   '各要素の角を定義する節点番号(要素, １～8の定義)
        ReDim NumMat1(Nelem) '対象とする要素の材料の番号
        ReDim Xdata1(Npoint) 'Ｘ軸方向の節点座標 (cm)  m}
        ReDim Ydata1(Npoint) 'Ｙ軸方向の節点座標 (cm)  m+3}

        ReDim Nrest1(Nbound)  '境界条件の節点番号
        ReDim TempFix1(Nbound, Nstep) '既知温度 (1/100°C)
        ReDim NMdiv1(Nmat) '各材料の定義点数   (添え字：材料番号).材料毎に異なる
        ReDim Rou1(Nmat)    '密度（g/cm3）
        ReDim TimeStep1(Nstep)

        ReDim Kpflux1(Nflux, 3) '熱流入の要素, 方向, 節点１, 節点２
        ReDim Pnorm1(Nflux, Nstep) '熱流入量 (kcal/h m2)

        ReDim Kpamb1(Namb, 3) '環境条件の要素, 方向, 節点１, 節点２
        ReDim Alpha1(Namb, Nstep)    '熱伝達率の指定点, 時刻 (1/100°C)
        ReDim TempAmb1(Namb, Nstep)  '環境温度 (1/100°C)

        ReDim Kprad1(Nrad, 3) '熱放射の要素, 方向, 節点１, 節点２
        ReDim RadRate1(Nrad, Nstep)   '放熱定数
        ReDim TempRad1(Nrad, Nstep)  '周辺温度 (1/100°C)

        ReDim Kelemq1(Nqint)   '内部発熱要素の要素番号
        ReDim Qint1(Nqint, Nstep)  '内部発熱量 (kcal/h m2)

        ReDim TempInit1(Npoint) '初期温度 (1/100°C)

        Title1 = Title

        Dim n1, k2, k3 As Integer

        For n1 = 1 To Nelem
            NumMat1(n1) = NumMat(n1)
            For k2 = 1 To 8
                NNelem1(n1, k2) = NNelem(n1, k2)   '必要のないケースが多い
            Next k2
        Next n1

        For k2 = 1 To Npoint
            Xdata1(k2) = X(k2)   'X軸とY軸で異なる場合は対応を図る
            Ydata1(k2) = Y(k2)
        Next k2
        '初期条件は必要のないケースが多い

        If Nbound > 0 Then
            For n1 = 1 To Nbound
                Nrest1(n1) = Nrest(n1)
                For k2 = 1 To Nstep
                    TempFix1(n1, k2) = TempFix(n1, k2)
                Next k2
            Next n1
        End If

        ' Material columns use the shared maximum width NMdivMax, but only the first NMdiv(n1) of
        ' each row are copied and the rest stay zero.
        NMdiv1m = NMdivMax
        ReDim Cspec1(Nmat, NMdivMax) '比熱（cal/g°C）
        ReDim Rlamda1(Nmat, NMdivMax) '熱伝導率（cal/cm sec °C）
        ReDim TempMat1(Nmat, NMdivMax) '材料特性温度 (1/100°C)
        For n1 = 1 To Nmat
            NMdiv1(n1) = NMdiv(n1)
            Rou1(n1) = Rou(n1)
            For k3 = 1 To NMdiv(n1)
                Cspec1(n1, k3) = Cspec(n1, k3)
                Rlamda1(n1, k3) = Rlamda(n1, k3)
                TempMat1(n1, k3) = TempMat(n1, k3)
            Next k3
        Next n1

        For n1 = 1 To Nstep
            TimeStep1(n1) = TimeStep(n1)
        Next n1

        If Nflux > 0 Then
            For n1 = 1 To Nflux
                For k2 = 1 To 3
                    Kpflux1(n1, k2) = Kpflux(n1, k2)
                Next k2
                For k2 = 1 To Nstep
                    Pnorm1(n1, k2) = Pnorm(n1, k2)
                Next k2
            Next n1
        End If

        If Namb > 0 Then
            For n1 = 1 To Namb
                For k2 = 1 To 3
                    Kpamb1(n1, k2) = Kpamb(n1, k2)
                Next k2
                For k2 = 1 To Nstep
                    Alpha1(n1, k2) = Alpha(n1, k2)
                    TempAmb1(n1, k2) = TempAmb(n1, k2)
                Next k2
            Next n1
        End If

        If Nrad > 0 Then
            For n1 = 1 To Nrad
                For k2 = 1 To 3
                    Kprad1(n1, k2) = Kprad(n1, k2)
                Next k2
                For k2 = 1 To Nstep
                    RadRate1(n1, k2) = RadRate(n1, k2)
                    TempRad1(n1, k2) = TempRad(n1, k2)
                Next k2
            Next n1
        End If

        If Nqint > 0 Then
            For n1 = 1 To Nqint
                Kelemq1(n1) = Kelemq(n1)

                For k2 = 1 To Nstep
                    Qint1(n1, k2) = Qint(n1, k2)
                Next k2
            Next n1
        End If

        ' Initial temperatures are kept only when the file set InitData; otherwise TempInit1 stays
        ' all zero.
        If InitData > 0 Then
            For n1 = 1 To Npoint
                TempInit1(n1) = TempInit(n1)
            Next n1
        End If

        ' These stored counts are what KPerrorCheck, NewData2, ReNumPoint, Assemble and DfilePrep
        ' use later, in place of the shared counts that the next load overwrites.
        Nelem1 = Nelem : Npoint1 = Npoint : Nbound1 = Nbound
        Nmat1 = Nmat : Nstep1 = Nstep : Nflux1 = Nflux : Namb1 = Namb
        Nrad1 = Nrad : Nqint1 = Nqint : Initdata1 = InitData

    End Sub

    ''' <summary>
    ''' Does for the added structure what DataStore1 does for the base, but keeps only elements,
    ''' node coordinates and materials. The added file's boundary, flux, ambient, radiation, heat
    ''' generation and time data are not kept, so the merged structure carries only the base's
    ''' conditions.
    ''' </summary>
    Private Sub DataStore2()

        ReDim NNelem2(Nelem, 8)   '各要素の角を定義する節点番号(要素, １～8の定義)
        ReDim NumMat2(Nelem) '対象とする要素の材料の番号
        ReDim Xdata2(Npoint) 'Ｘ軸方向の節点座標 (cm)  m}
        ReDim Ydata2(Npoint) 'Ｙ軸方向の節点座標 (cm)  m+3}

        ReDim NMdiv2(Nmat) '各材料の定義点数   (添え字：材料番号).材料毎に異なる
        ReDim Rou2(Nmat)    '密度（g/cm3）

        Dim n1, k2, k3 As Integer

        For n1 = 1 To Nelem
            NumMat2(n1) = NumMat(n1)
            For k2 = 1 To 8
                NNelem2(n1, k2) = NNelem(n1, k2)   '必要のないケースが多い
            Next k2
        Next n1

        For k2 = 1 To Npoint
            Xdata2(k2) = X(k2)   'X軸とY軸で異なる場合は対応
            Ydata2(k2) = Y(k2)
        Next k2
        '初期条件は必要のないケースが多い

        NMdiv2m = NMdivMax
        ReDim Cspec2(Nmat, NMdivMax) '比熱（cal/g°C）
        ReDim Rlamda2(Nmat, NMdivMax) '熱伝導率（cal/cm sec °C）
        ReDim TempMat2(Nmat, NMdivMax) '材料特性温度 (1/100°C)
        For n1 = 1 To Nmat
            NMdiv2(n1) = NMdiv(n1)
            Rou2(n1) = Rou(n1)
            For k3 = 1 To NMdiv(n1)
                Cspec2(n1, k3) = Cspec(n1, k3)
                Rlamda2(n1, k3) = Rlamda(n1, k3)
                TempMat2(n1, k3) = TempMat(n1, k3)
            Next k3
        Next n1

        ' Npoint2 bounds the joint-node check in KPerrorCheck and the node loops in NewData2 and
        ' ReNumPoint.
        Nelem2 = Nelem : Npoint2 = Npoint : Nmat2 = Nmat


    End Sub

    ''' <summary>
    ''' Restores the base's title, time steps and every condition set from the "1" fields into the
    ''' shared arrays after Assemble has replaced the mesh. The conditions keep their base element
    ''' and node numbers, which stay valid because Assemble and ReNumPoint keep base elements and
    ''' nodes first, with unchanged numbers.
    ''' </summary>
    Private Sub DfilePrep()
        Title = Title1
        Nstep = Nstep1 : Nbound = Nbound1
        Nflux = Nflux1 : Namb = Namb1 : Nrad = Nrad1
        Nqint = Nqint1 : InitData = Initdata1  '初期値設定の有無
        ' Ngaus is set to 3 here whatever value the files held.
        Ngaus = 3   'ガウス点数
        ReDim TimeStep(Nstep)
        ReDim Nrest(Nbound)  '境界条件の節点番号
        ReDim TempFix(Nbound, Nstep) '既知温度 (1/100°C)

        ReDim Kpflux(Nflux, 3) '熱流入の要素, 方向, 節点１, 節点２
        ReDim Pnorm(Nflux, Nstep) '熱流入量 (kcal/h m2)

        ReDim Kpamb(Namb, 3) '環境条件の要素, 方向, 節点１, 節点２
        ReDim Alpha(Namb, Nstep)    '熱伝達率の指定点, 時刻 (1/100°C)
        ReDim TempAmb(Namb, Nstep)  '環境温度 (1/100°C)

        ReDim Kprad(Nrad, 3) '熱放射の要素, 方向, 節点１, 節点２
        ReDim RadRate(Nrad, Nstep)   '放熱定数
        ReDim TempRad(Nrad, Nstep)  '周辺温度 (1/100°C)

        ReDim Kelemq(Nqint)   '内部発熱要素の要素番号
        ReDim Qint(Nqint, Nstep)  '内部発熱量 (kcal/h m2)

        ' Npoint is the merged count from ReNumPoint, so TempInit covers every merged node. Only
        ' the first Npoint1 are filled below, and the added nodes start at zero.
        ReDim TempInit(Npoint) '初期温度 (1/100°C)


        Dim k1, k2, iT As Integer
        '時刻刻み

        For iT = 1 To Nstep
            TimeStep(iT) = TimeStep1(iT)
        Next iT

        If Nbound > 0 Then
            For k1 = 1 To Nbound
                Nrest(k1) = Nrest1(k1)  '境界条件の節点番号
                For iT = 1 To Nstep
                    TempFix(k1, iT) = TempFix1(k1, iT) '既知温度 (1/100°C)
                Next iT
            Next k1
        End If

        If Nflux > 0 Then
            For k1 = 1 To Nflux
                For k2 = 1 To 3
                    Kpflux(k1, k2) = Kpflux1(k1, k2) '熱流入の要素, 方向, 節点１, 節点２
                Next k2
                For iT = 1 To Nstep
                    Pnorm(k1, iT) = Pnorm1(k1, iT) '熱流入量 (kcal/h m2)
                Next iT
            Next k1
        End If

        If Namb > 0 Then
            For k1 = 1 To Namb
                For k2 = 1 To 3
                    Kpamb(k1, k2) = Kpamb1(k1, k2) '環境条件の要素, 方向
                Next k2
                For iT = 1 To Nstep
                    Alpha(k1, iT) = Alpha1(k1, iT) '熱伝達率1/100°C
                    TempAmb(k1, iT) = TempAmb1(k1, iT) '環境温度 (1/100°C)
                Next iT
            Next k1
        End If

        If Nrad > 0 Then
            For k1 = 1 To Nrad
                For k2 = 1 To 3
                    Kprad(k1, k2) = Kprad1(k1, k2) '熱放射の要素, 方向
                Next k2
                For iT = 1 To Nstep
                    RadRate(k1, iT) = RadRate1(k1, iT) '放射定数
                    TempRad(k1, iT) = TempRad1(k1, iT) '周辺温度 (1/100°C)
                Next iT
            Next k1
        End If


        If Nqint > 0 Then
            For k1 = 1 To Nqint
                Kelemq(k1) = Kelemq1(k1)   '内部発熱要素の要素番号
                For iT = 1 To Nstep
                    Qint(k1, iT) = Qint1(k1, iT) '内部発熱量 (kcal/h m2)
                Next iT
            Next k1
        End If

        If InitData > 0 Then
            For k1 = 1 To Npoint1
                TempInit(k1) = TempInit1(k1)   '初期温度 (1/100°C)
            Next k1
        End If

    End Sub

    ''' <summary>
    ''' Draws every element of the structure in the shared arrays onto gr, with the title at the top
    ''' left, then circles node n1 in red and node n2 in blue; a node number of zero draws no
    ''' circle. Each model point goes through XYCalc2 before drawing, and Button5_Click calls
    ''' DrawScale before reaching here.
    ''' </summary>
    Private Sub DrawExecute(ByVal n1 As Integer, ByVal n2 As Integer, ByRef gr As System.Drawing.Graphics)

        Dim ne, ie, ie1, k3 As Integer
        Dim D0, D1, D2, X1, Y1, X2, Y2 As Single
        Dim rfont As System.Drawing.Font
        Dim rbrush As System.Drawing.Brush

        ReDim KdrawElem(Nelem)
        KE1 = 1 : KE2 = Nelem
        For ie = KE1 To KE2
            KdrawElem(ie) = 1
        Next ie

        rfont = New Font("ＭＳ ゴシック", 8)
        rbrush = New SolidBrush(Color.Black)

        '要素解析のタイトルの書き込み

        gr.DrawString(Title, rfont, rbrush, 4, 4)
        rfont.Dispose() : rbrush.Dispose()

        For ne = KE1 To KE2
            X1 = 0 : Y1 = 0
            ' The pen starts at node 8, so the eight segments to nodes 1 through 8 close the
            ' outline back on its start.
            ie = NNelem(ne, 8)
            D1 = X(ie) : D2 = Y(ie)
            Call XYCalc2(0, D1, D2)
            For k3 = 1 To 8
                ie1 = NNelem(ne, k3)
                X1 = X1 + X(ie1) : Y1 = Y1 + Y(ie1)
                X2 = X(ie1) : Y2 = Y(ie1)
                Call XYCalc2(0, X2, Y2)
                gr.DrawLine(Pens.Black, D1, D2, X2, Y2)   '要素の描画
                D1 = X2 : D2 = Y2
            Next k3
        Next ne

        ' D0 is the circle radius in pixels and D1 its diameter; the bounding rectangle is offset
        ' by D0 so the circle is centred on the node.
        D0 = 4 : D1 = 2 * D0
        If n1 > 0 Then
            X2 = X(n1) : Y2 = Y(n1)
            Call XYCalc2(0, X2, Y2)
            gr.DrawEllipse(Pens.Red, X2 - D0, Y2 - D0, D1, D1)
        End If
        If n2 > 0 Then
            X2 = X(n2) : Y2 = Y(n2)
            Call XYCalc2(0, X2, Y2)
            gr.DrawEllipse(Pens.Blue, X2 - D0, Y2 - D0, D1, D1)

        End If
    End Sub

    ''' <summary>
    ''' Checks the joint node numbers. kh is 0 when they pass and 1 when a number is outside its
    ''' structure's node range or, in two-point mode, when a structure's two joints are the same
    ''' node. kh is 2 when the two joint distances differ by more than 1% of the base distance. With
    ''' KindAssem 0 the loop does not run and kh stays 0.
    ''' </summary>
    Private Sub KPerrorCheck(ByRef kh As Integer)
        Dim n1 As Integer
        Dim Rvx, Rvy, Rerror, X1, Y1 As Single
        kh = 0
        For n1 = 1 To KindAssem

            If KPbase(n1) < 1 Or KPbase(n1) > Npoint1 Then
                kh = 1 : Exit Sub
            End If
            If KPadd(n1) < 1 Or KPadd(n1) > Npoint2 Then
                kh = 1 : Exit Sub
            End If
        Next n1
        If KindAssem = 2 Then
            If KPbase(1) = KPbase(2) Or KPadd(1) = KPadd(2) Then
                kh = 1 : Exit Sub
            End If
            Rvx = Xdata1(KPbase(1)) - Xdata1(KPbase(2))
            Rvy = Ydata1(KPbase(1)) - Ydata1(KPbase(2))
            X1 = Sqrt(Rvx * Rvx + Rvy * Rvy)
            Rvx = Xdata2(KPadd(1)) - Xdata2(KPadd(2))
            Rvy = Ydata2(KPadd(1)) - Ydata2(KPadd(2))
            Rvx = Sqrt(Rvx * Rvx + Rvy * Rvy)
            ' Example: base joints 10 apart give a tolerance of 0.1, so added joints 10.05 apart
            ' pass, and added joints 10.2 apart fail with kh 2.
            Rerror = CSng(X1 * 0.01)
            Rvy = Abs(X1 - Rvx)
            If Rvy > Rerror Then
                kh = 2 : Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the added structure's stored coordinates so that it joins the base. It first shifts
    ''' the structure so that added joint 1 lies exactly on base joint 1. In two-point mode it then
    ''' rotates about that point, turning added joint 2 toward base joint 2. Both steps work in
    ''' place on Xdata2 and Ydata2, and KPerrorCheck must have passed first so the joint numbers are
    ''' in range.
    ''' </summary>
    Private Sub NewData2()
        'XdataとYdataは既に定義されているとする
        Dim n1 As Integer

        Dim Rvx, Rvy, Rvxbase, Rvxadd, Rsin, Rcos, Area2 As Single
        Dim X1, Y1, X2, Y2 As Single


        ' This is the shift vector from added joint 1 to base joint 1; with one joint it is the
        ' whole fit.
        Rvx = Xdata1(KPbase(1)) - Xdata2(KPadd(1))
        Rvy = Ydata1(KPbase(1)) - Ydata2(KPadd(1))

        For n1 = 1 To Npoint2
            Xdata2(n1) = Xdata2(n1) + Rvx
            Ydata2(n1) = Ydata2(n1) + Rvy
        Next n1


        If KindAssem = 2 Then
            Rvx = Xdata1(KPbase(1)) - Xdata1(KPbase(2))
            Rvy = Ydata1(KPbase(1)) - Ydata1(KPbase(2))
            Rvxbase = Sqrt(Rvx * Rvx + Rvy * Rvy)
            Rvx = Xdata2(KPadd(1)) - Xdata2(KPadd(2))
            Rvy = Ydata2(KPadd(1)) - Ydata2(KPadd(2))
            Rvxadd = Sqrt(Rvx * Rvx + Rvy * Rvy)
            Rvx = Xdata1(KPbase(2)) - Xdata2(KPadd(2))
            Rvy = Ydata1(KPbase(2)) - Ydata2(KPadd(2))
            Rvx = Sqrt(Rvx * Rvx + Rvy * Rvy)

            ' Applies the law of cosines in the triangle base1, base2, moved add2: Rvxbase and
            ' Rvxadd are the sides from the shared corner and Rvx is the third side. Example:
            ' base2 at (10,0) and add2 at (0,10) about (0,0) give cosine 0 and sine 1. The area
            ' test then makes the sine -1, which maps (0,10) to (10,0).
            Rvy = Rvxbase * Rvxbase + Rvxadd * Rvxadd - Rvx * Rvx
            Rcos = CSng(0.5 * Rvy / (Rvxbase * Rvxadd))
            ' Only the size of the sine comes from the cosine. Its sign is set from the area test
            ' below. When the added structure is already in line, rounding can put the cosine just
            ' past 1, so the square is kept at 0 or more.
            Rsin = CSng(Sqrt(Max(0, 1 - Rcos * Rcos)))

            X1 = Xdata1(KPbase(1)) : Y1 = Ydata1(KPbase(1))
            X2 = Xdata1(KPbase(2)) : Y2 = Ydata1(KPbase(2))
            Rvx = Xdata2(KPadd(2)) : Rvy = Ydata2(KPadd(2))
            ' Area2 receives twice the signed area of triangle base1, base2, moved add2. A positive
            ' value means add2 lies counter-clockwise of the line base1 to base2, so the turn must
            ' be clockwise and the sine is negated.
            AreaCalc(Area2, X1, Y1, X2, Y2, Rvx, Rvy)
            If Area2 > 0 Then
                Rsin = -Rsin
            End If

            '回転処理と平行移動

            For n1 = 1 To Npoint2
                Rvx = Xdata2(n1) - X1                '節点座標の原点を１点目へ
                Rvy = Ydata2(n1) - Y1
                ' The rotation acts on offsets from joint 1, so joint 1 stays fixed at (X1, Y1).
                Xdata2(n1) = X1 + Rvx * Rcos - Rvy * Rsin
                Ydata2(n1) = Y1 + Rvx * Rsin + Rvy * Rcos

            Next n1
        End If

    End Sub

    ''' <summary>
    ''' Reloads the base file into the shared arrays and draws it in PictureBox1 with its joint
    ''' nodes marked. Joint numbers are checked against Npoint of that file. With KindAssem 0, n1
    ''' and n2 stay 0 and no joint is circled. The load replaces whatever the shared arrays held
    ''' before.
    ''' </summary>
    Private Sub Picture1Draw()

        Dim ioff, n1, n2 As Integer


        If System.IO.File.Exists(Fm) Then
            ioff = 0
            Try
                DfileInputU(Fm)
            Catch ex As Exception
                ioff = -1
            End Try

            If ioff < 0 Then
                KfileOK = 0
                MsgBox("ベース構造ファイルを読み込めません！", , "ファイルエラー")
                Exit Sub
            End If
            If KindAssem > 0 Then
                n1 = KPbase(1)
                If n1 < 1 Or n1 > Npoint Then
                    ioff = 1
                End If
                If KindAssem = 2 Then
                    n2 = KPbase(2)
                    If n2 < 1 Or n2 > Npoint Then
                        ioff = 1
                    End If
                End If
                If ioff > 0 Then
                    MsgBox("結合点の節点番号にエラーがあります！", , "結合点設定エラー")
                    Exit Sub
                End If
            End If

            ' The graphics are made only here, so the returns above leave none undisposed.
            Dim gr As Graphics = PictureBox1.CreateGraphics()
            gr.Clear(Color.White)

            DrawExecute(n1, n2, gr)
            gr.Dispose()

        Else
            KfileOK = 0
            MsgBox("ベースファイルが開けません！", , "オープンエラー")

        End If


    End Sub

    ''' <summary>
    ''' Follows the same steps as Picture1Draw for the added file, using KPadd and PictureBox2.
    ''' </summary>
    Private Sub Picture2Draw()

        Dim ioff, n1, n2 As Integer


        If System.IO.File.Exists(Fadd) Then
            ioff = 0
            Try
                DfileInputU(Fadd)
            Catch ex As Exception
                ioff = -1
            End Try

            If ioff < 0 Then
                KfileOK = 0
                MsgBox("追加構造ファイルを読み込めません！", , "ファイルエラー")
                Exit Sub
            End If

            If KindAssem > 0 Then
                n1 = KPadd(1)
                If n1 < 1 Or n1 > Npoint Then
                    ioff = 1
                End If
                If KindAssem = 2 Then
                    n2 = KPadd(2)
                    If n2 < 1 Or n2 > Npoint Then
                        ioff = 1
                    End If
                End If
                If ioff > 0 Then
                    MsgBox("結合点の節点番号にエラーがあります！", , "結合点設定エラー")
                    Exit Sub
                End If
            End If
            Dim gr As Graphics = PictureBox2.CreateGraphics()
            gr.Clear(Color.White)

            DrawExecute(n1, n2, gr)
            gr.Dispose()

        Else
            KfileOK = 0
            MsgBox("追加ファイルが開けません！", , "オープンエラー")

        End If


    End Sub

    ''' <summary>
    ''' Builds the merged node list in X and Y. Base nodes keep numbers 1 to Npoint1. Each added
    ''' node either reuses the first base node lying within Rlim in both x and y or is appended with
    ''' the next number, and the result goes to NumPoint2. Rlim is a tenth of rlenb: with rlenb 5 it
    ''' is 0.5, so an added node at (10.3, 0.2) reuses a base node at (10, 0).
    ''' </summary>
    Private Sub ReNumPoint(ByVal rlenb As Single)
        Dim n1, n2, nc, n10 As Integer
        Dim Ra, Rb, Rc, Rd, Rlim As Single

        Rlim = CSng(rlenb * 0.1)
        Npoint = Npoint1 + Npoint2
        ReDim NumPoint2(Npoint2)    '構造追加の際の新しい節点番号(添え字：追加構造の節点番号)
        ReDim X(Npoint)
        ReDim Y(Npoint)
        For n1 = 1 To Npoint1
            X(n1) = Xdata1(n1)
            Y(n1) = Ydata1(n1)
        Next n1
        ' X and Y were sized for the case of no shared nodes; Npoint restarts here and ends as the
        ' real merged count.
        Npoint = Npoint1
        For n1 = 1 To Npoint2
            Ra = Xdata2(n1) : Rb = Ydata2(n1)
            nc = 0
            ' Only base nodes are searched, so two added nodes at the same place both get new
            ' numbers; the test is a square box, not a circle.
            For n2 = 1 To Npoint1
                Rc = Abs(Ra - X(n2))
                Rd = Abs(Rb - Y(n2))
                If Rc < Rlim And Rd < Rlim Then
                    n10 = n2 : nc = 1 : Exit For
                End If
            Next n2
            If nc = 0 Then
                Npoint = Npoint + 1
                X(Npoint) = Ra : Y(Npoint) = Rb
                n10 = Npoint
            End If
            NumPoint2(n1) = n10
        Next n1
    End Sub

    ''' <summary>
    ''' Lowers rlenmin to the smallest squared distance between node positions 1-3, 3-5, 5-7 and 7-1
    ''' of any element in the shared arrays. ik stays 0 until the first value is taken. Because both
    ''' arguments are ByRef, a second call with the same variables continues the minimum rather than
    ''' restarting. The caller takes the square root.
    ''' </summary>
    Private Sub SLengthCalc(ByRef ik As Integer, ByRef rlenmin As Single)

        Dim n1, n2, i2, n1a, n2a As Integer
        Dim Ra, Rb, Rr1 As Single

        '要素内長さ計算
        For n1 = 1 To Nelem
            For n2 = 1 To 8 Step 2
                n1a = NNelem(n1, n2)
                i2 = n2 + 2
                If i2 > 8 Then
                    i2 = 1
                End If
                n2a = NNelem(n1, i2)
                Ra = X(n1a) - X(n2a)
                Rb = Y(n1a) - Y(n2a)
                Rr1 = Ra * Ra + Rb * Rb
                If ik = 0 Then
                    ik = 1
                    rlenmin = Rr1
                ElseIf Rr1 < rlenmin Then
                    rlenmin = Rr1
                End If

            Next n2
        Next n1

    End Sub

    ''' <summary>
    ''' Runs the whole merge, and the order of steps matters. Each DfileInputU replaces the shared
    ''' data, so DataStore1 must copy the base before the added file is loaded. NewData2 needs the
    ''' checked joints, Assemble needs NumPoint2 from ReNumPoint, and DfilePrep needs the merged
    ''' node count. A failed step shows a message and returns, though any loads done by then have
    ''' already changed the shared arrays.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim n1, ioff, Nbase As Integer
        Dim Rlenbase As Single

        Fm = TextBox1.Text : Fadd = TextBox2.Text

        'ファイル確認
        Try
            Dim sr1 As New System.IO.StreamReader(Fm)
            sr1.Close()
        Catch
            KfileOK = 0
            MsgBox("ベース構造ファイルが開けません！", , "オープンエラー")
            Exit Sub
        End Try

        Try
            Dim sr1 As New System.IO.StreamReader(Fadd)
            sr1.Close()
        Catch
            KfileOK = 0
            MsgBox("追加構造ファイルが開けません！", , "オープンエラー")
            Exit Sub
        End Try

        ioff = 0
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            ioff = -1
        End Try

        If ioff < 0 Then
            KfileOK = 0
            MsgBox("ベース構造ファイルを読み込めません！", , "ファイルエラー")
            Exit Sub
        End If

        n1 = 0
        ' n1 starts at 0 and is left at 1 by this call, so the call after the second load
        ' continues the minimum over both structures.
        Call SLengthCalc(n1, Rlenbase)

        Call DataStore1()
        ' Ntype as set by the base load is kept so it can be compared with the added file's value
        ' after that load.
        Nbase = Ntype

        ioff = 0
        Try
            DfileInputU(Fadd)
        Catch ex As Exception
            ioff = -1
        End Try

        If ioff < 0 Then
            KfileOK = 0
            MsgBox("追加構造ファイルを読み込めません！", , "ファイルエラー")
            Exit Sub
        End If

        If Nbase <> Ntype Then
            MsgBox("２つの構造で問題のタイプが違います！", , "ファイル指定エラー")
            Exit Sub
        End If

        Call SLengthCalc(n1, Rlenbase)  '２番目データの節点間長さ
        ' Rlenbase is now the shortest measured length across both meshes and sets the
        ' node-merging tolerance in ReNumPoint.
        Rlenbase = CSng(Sqrt(Rlenbase))

        Call DataStore2()

        If KindAssem > 0 Then
            ' Val reads the leading number and gives 0 for text with none, which KPerrorCheck then
            ' rejects as out of range.
            KPbase(1) = CInt(Val(TextBox3.Text))     '  結合点節点番号の読み取り
            KPadd(1) = CInt(Val(TextBox4.Text))
            If KindAssem = 2 Then
                KPbase(2) = CInt(Val(TextBox5.Text))     '  結合点節点番号の読み取り
                KPadd(2) = CInt(Val(TextBox6.Text))
            End If
            Call KPerrorCheck(ioff)
            If ioff = 1 Then
                MsgBox("結合点の節点番号にエラーがあります！", , "結合点設定エラー")
                Exit Sub
            ElseIf ioff = 2 Then
                MsgBox("結合点２個所の長さが合致しません！", , "結合点設定エラー")
                Exit Sub
            End If

            Call NewData2()

        End If

        ' With KindAssem 0 the added structure stays at its own coordinates and joins the base
        ' only where nodes already coincide.
        Call ReNumPoint(Rlenbase)

        Call Assemble()  '合成構造, 一部の節点, 材料インデックスの修正

        Call DfilePrep()

        KdataChange = 1

        ' The answer is held in the Integer ioff and compared with vbYes; the form closes whether
        ' or not output is chosen.
        ioff = MsgBox("合成構造を解析用データファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認")
        If ioff = vbYes Then
            InOut = 1
            Dim dlg3 = New AnalDat6
            dlg3.Show()
        End If

        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止

        Me.Close()

    End Sub

    ''' <summary>
    ''' KfileOK is cleared before the dialog and set to 1 only by OpenFileDialog1_FileOk, so a
    ''' cancelled dialog leaves Fm and the text box unchanged.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'ベースファイル名呼び出し

        KfileOK = 0
        OpenFileDialog1.Filter = _
            "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        '[ダイアログボックスを表示する]
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
        End If

    End Sub

    ''' <summary>
    ''' Uses the same pattern as Button3_Click for the added file name Fadd.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '追加ファイル選定

        KfileOK = 0
        OpenFileDialog1.Filter = _
            "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fadd
        '[ダイアログボックスを表示する]
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fadd = OpenFileDialog1.FileName
            TextBox2.Text = Fadd
        End If

    End Sub

    ''' <summary>
    ''' When no base file name is held yet, TmpFileIn is called before the names are shown. The form
    ''' always starts in mode 0 with the joint fields hidden.
    ''' </summary>
    Private Sub Th2DDat9_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        If Fm = "" Then
            TmpFileIn()
        End If

        TextBox1.Text = Fm : TextBox2.Text = Fadd

        KindAssem = 0
        RadioButton1.Checked = True
        Label5.Visible = False : Label6.Visible = False : Label7.Visible = False
        TextBox3.Visible = False : TextBox4.Visible = False
        TextBox5.Visible = False : TextBox6.Visible = False

    End Sub

    ''' <summary>
    ''' Loads both files in turn and takes the bounding box of each and their union, so both
    ''' drawings share one scale. It then reads the joint numbers and sets the scale with DrawScale
    ''' from the screen DPI and the drawing box. Finally it redraws each structure; the drawing
    ''' routines reload their files because the shared arrays hold only the last one loaded.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Dim ifh, m1 As Integer
        Dim mm, Fname1 As String
        Dim Xa2, Ya2, Xtmp1, Xtmp2, Ytmp1, Ytmp2, Rh1, Rv1 As Single

        ' XaxisMin and YaxisMin are shared and receive the lower corner directly from AxisCheck2D;
        ' the upper corner goes to the locals Xa2 and Ya2.
        XaxisMin = 0.0 : YaxisMin = 0.0

        Fm = TextBox1.Text : Fadd = TextBox2.Text
        For ifh = 1 To 2

            If ifh = 1 Then
                Fname1 = Fm : mm = "ベース構造ファイルが開けません！"
            Else
                Fname1 = Fadd : mm = "追加構造ファイルが開けません！"
            End If

            If System.IO.File.Exists(Fname1) Then

                Try
                    DfileInputU(Fname1)
                Catch ex As Exception
                    MsgBox(mm, , "ファイルエラー") : Exit Sub
                End Try

                ReDim KdrawElem(Nelem)
                KE1 = 1 : KE2 = Nelem
                For m1 = KE1 To KE2
                    KdrawElem(m1) = 1
                Next m1

                Call AxisCheck2D(1, Nelem, XaxisMin, Xa2, YaxisMin, Ya2)

                If ifh = 1 Then
                    Xtmp1 = XaxisMin : Xtmp2 = Xa2 : Ytmp1 = YaxisMin : Ytmp2 = Ya2
                Else
                    ' On the second file the box is widened to include the first file's box, which
                    ' is held in the Xtmp and Ytmp values.
                    If Xtmp1 < XaxisMin Then
                        XaxisMin = Xtmp1
                    End If
                    If Xtmp2 > Xa2 Then
                        Xa2 = Xtmp2
                    End If
                    If Ytmp1 < YaxisMin Then
                        YaxisMin = Ytmp1
                    End If
                    If Ytmp2 > Ya2 Then
                        Ya2 = Ytmp2
                    End If
                End If


            Else
                MsgBox(mm, , "オープンエラー")
                Exit Sub
            End If
            'ファイル確認　OK
        Next ifh

        If KindAssem > 0 Then
            KPbase(1) = CInt(Val(TextBox3.Text))     '  結合点節点番号の読み取り
            KPadd(1) = CInt(Val(TextBox4.Text))
            If KindAssem = 2 Then
                KPbase(2) = CInt(Val(TextBox5.Text))     '  結合点節点番号の読み取り
                KPadd(2) = CInt(Val(TextBox6.Text))
            End If
        End If

        '座標スケールの設定

        Dim Rdpix1, Rdpiy1 As Single

        Dim g1 As Graphics = PictureBox1.CreateGraphics()

        Rdpix1 = g1.DpiX
        Rdpiy1 = g1.DpiY
        g1.Dispose()

        ' Xlower, Xupper, Ylower and Yupper are set by the picture boxes' Paint handlers.
        Rh1 = Xupper - Xlower  '描画幅
        Rv1 = Yupper - Ylower  '描画の高さ

        Call DrawScale(0, Rdpix1, Rdpiy1, Rh1, Rv1, XaxisMin, Xa2, YaxisMin, Ya2)

        ' Each drawing runs in its own Try, so a failure in one still lets the other be attempted.
        Try
            Picture1Draw()
        Catch ex As Exception
            mm = "ﾍﾞｰｽﾌｧｲﾙの構造図は作画できません！"
            MsgBox(mm, , "作画エラー")
        End Try
        Try
            Picture2Draw()
        Catch ex As Exception
            mm = "追加ﾌｧｲﾙの構造図は作画できません！"
            MsgBox(mm, , "作画エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Sets 20-pixel drawing margins from this box's size and clears it. PictureBox2_Paint writes
    ''' the same shared bounds, so whichever box painted last decides the drawing size given to
    ''' DrawScale.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        Dim gr As Graphics = e.Graphics

        Xlower = 20
        Xupper = PictureBox1.Width - 20
        Ylower = 20
        Yupper = PictureBox1.Height - 20


        gr.Clear(Color.White)

    End Sub

    Private Sub PictureBox2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint

        Dim gr As Graphics = e.Graphics
        Xlower = 20
        Xupper = PictureBox2.Width - 20
        Ylower = 20
        Yupper = PictureBox2.Height - 20

        gr.Clear(Color.White)

    End Sub

    ''' <summary>
    ''' Mode 0 hides both joint-entry rows; the If skips this work when the form is already in mode
    ''' 0.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click

        If KindAssem > 0 Then
            KindAssem = 0
            Label5.Visible = False : Label6.Visible = False : Label7.Visible = False
            TextBox3.Visible = False : TextBox4.Visible = False
            TextBox5.Visible = False : TextBox6.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Mode 1 shows only the first joint pair, TextBox3 and TextBox4.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        If KindAssem <> 1 Then
            KindAssem = 1
            Label5.Visible = True : Label6.Visible = True : Label7.Visible = False
            TextBox3.Visible = True : TextBox4.Visible = True
            TextBox5.Visible = False : TextBox6.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Mode 2 shows both joint pairs, adding TextBox5 and TextBox6 for the second joint.
    ''' </summary>
    Private Sub RadioButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.Click
        If KindAssem < 2 Then
            KindAssem = 2
            Label5.Visible = True : Label6.Visible = True : Label7.Visible = True
            TextBox3.Visible = True : TextBox4.Visible = True
            TextBox5.Visible = True : TextBox6.Visible = True
        End If

    End Sub

    'ファイル選択
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        'ダイアログボックスで[OK]ボタンが押された
        KfileOK = 1
    End Sub

End Class
