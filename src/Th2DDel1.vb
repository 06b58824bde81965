''' <summary>
''' Deletes the elements named by number. Nodes no remaining element uses go too, with their
''' fixed temperatures and the boundary sides that touch them; everything left is renumbered.
''' </summary>
Public Class Th2DDel1
    '
    '  要素の削除
    '
    ''' <summary>
    ''' Moves entry i of a to knew(i) when knew(i) &gt; 0 and drops it otherwise; a is sized to n.
    ''' The old array stays in buf, since ReDim clears.
    ''' </summary>
    Private Sub Pack(Of T)(ByRef a() As T, ByVal knew() As Integer, ByVal n As Integer)
        Dim i As Integer
        Dim buf() As T = a
        ReDim a(n)
        For i = 1 To UBound(knew)
            If knew(i) > 0 Then a(knew(i)) = buf(i)
        Next
    End Sub

    ''' <summary>
    ''' The same for rows of a table with m columns.
    ''' </summary>
    Private Sub Pack(Of T)(ByRef a(,) As T, ByVal knew() As Integer, ByVal n As Integer, ByVal m As Integer)
        Dim i, j As Integer
        Dim buf(,) As T = a
        ReDim a(n, m)
        For i = 1 To UBound(knew)
            If knew(i) > 0 Then
                For j = 1 To m
                    a(knew(i), j) = buf(i, j)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps the nx entries of kx whose number kmap still maps, renumbered; ks returns where each
    ''' entry went and n how many are left.
    ''' </summary>
    Private Sub Renum(ByRef kx() As Integer, ByVal nx As Integer, ByVal kmap() As Integer, ByRef ks() As Integer, ByRef n As Integer)
        Dim i As Integer
        ReDim ks(nx)
        n = 0
        For i = 1 To nx
            If kmap(kx(i)) > 0 Then
                n = n + 1 : ks(i) = n
                kx(i) = kmap(kx(i))
            End If
        Next
        Pack(kx, ks, n)
    End Sub

    ''' <summary>
    ''' The same for sides, kept only when all three nodes remain.
    ''' </summary>
    Private Sub SideRenum(ByRef kx(,) As Integer, ByVal nx As Integer, ByVal kmap() As Integer, ByRef ks() As Integer, ByRef n As Integer)
        Dim i, j As Integer
        ReDim ks(nx)
        n = 0
        For i = 1 To nx
            If kmap(kx(i, 1)) > 0 And kmap(kx(i, 2)) > 0 And kmap(kx(i, 3)) > 0 Then
                n = n + 1 : ks(i) = n
                For j = 1 To 3
                    kx(i, j) = kmap(kx(i, j))
                Next
            End If
        Next
        Pack(kx, ks, n, 3)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, j, k, m, n As Integer
        Dim cbuf() As String
        Dim ke(), kp(), ks(0) As Integer
        '削除する要素の指定
        ReDim Kdel(Nelem)
        Ndel = 0
        cbuf = TextBox1.Text.Split(","c)
        For i = 0 To UBound(cbuf)
            ' A blank entry gives 0 and is skipped.
            k = CInt(Val(cbuf(i)))
            If k < 0 Or k > Nelem Then
                MsgBox("要素番号が間違っています！", , "データエラー")
                Exit Sub
            End If
            If k > 0 And Kdel(k) = 0 Then
                Kdel(k) = 1 : Ndel = Ndel + 1
            End If
        Next
        If Ndel = 0 Then
            MsgBox("削除する要素が指定されていません！", , "データエラー")
            Exit Sub
        ElseIf Ndel = Nelem Then
            MsgBox("全ての要素を削除することはできません！", , "データエラー")
            Exit Sub
        End If
        If MsgBox(Str(Ndel) & "個の要素を削除しますか？", MsgBoxStyle.YesNo, "要素削除の確認") <> MsgBoxResult.Yes Then
            Exit Sub
        End If
        '残る要素と節点の新番号（0は削除）
        ReDim ke(Nelem), kp(Npoint)
        n = 0
        For i = 1 To Nelem
            If Kdel(i) = 0 Then
                n = n + 1 : ke(i) = n
                For j = 1 To 8
                    kp(NNelem(i, j)) = 1
                Next
            End If
        Next
        m = 0
        For i = 1 To Npoint
            If kp(i) > 0 Then
                m = m + 1 : kp(i) = m
            End If
        Next
        For i = 1 To Nelem
            For j = 1 To 8
                NNelem(i, j) = kp(NNelem(i, j))
            Next
        Next
        Pack(NNelem, ke, n, 8) : Pack(NumMat, ke, n)
        Nelem = n
        Pack(X, kp, m) : Pack(Y, kp, m) : Pack(TempInit, kp, m)
        Npoint = m
        '内部発熱・温度固定・熱流束・熱伝達・熱放射
        Renum(Kelemq, Nqint, ke, ks, n)
        Pack(Qint, ks, n, Nstep)
        Nqint = n : Nqintb = n
        Renum(Nrest, Nbound, kp, ks, n)
        Pack(TempFix, ks, n, Nstep)
        Nbound = n : Nboundb = n
        SideRenum(Kpflux, Nflux, kp, ks, n)
        Pack(Pnorm, ks, n, Nstep)
        Nflux = n : Nfluxb = n
        SideRenum(Kpamb, Namb, kp, ks, n)
        Pack(Alpha, ks, n, Nstep) : Pack(TempAmb, ks, n, Nstep)
        Namb = n : Nambb = n
        SideRenum(Kprad, Nrad, kp, ks, n)
        Pack(RadRate, ks, n, Nstep) : Pack(TempRad, ks, n, Nstep)
        Nrad = n : Nradb = n
        ' Radiation groups are compacted in place, as RadGDupCheck does: sides move down within
        ' the group and groups left without sides are dropped.
        n = 0
        For i = 1 To NradG
            k = 0
            For j = 1 To NumRad(i)
                If kp(MemRad(i, j, 1)) > 0 And kp(MemRad(i, j, 2)) > 0 And kp(MemRad(i, j, 3)) > 0 Then
                    k = k + 1
                    For m = 1 To 3
                        MemRad(n + 1, k, m) = kp(MemRad(i, j, m))
                    Next
                    EpsRad(n + 1, k) = EpsRad(i, j)
                End If
            Next
            If k > 0 Then
                n = n + 1 : NumRad(n) = k
            End If
        Next
        NradG = n : NradGb = n
        KdataChange = 1
        Call Elem2DPrep()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    Private Sub Th2DDel1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Label3.Text = "要素数：" & Str(Nelem)

    End Sub

End Class
