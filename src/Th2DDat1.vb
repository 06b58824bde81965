''' <summary>
''' Hub of data entry: shows the title, problem type and counts of the model in memory (all 0 in a
''' fresh program). 設定 sizes the shared arrays to the counts entered and opens Th2DDat2; Th2DDat2,
''' Th2DDat3 and Th2DDat4 come back here.
''' </summary>
Public Class Th2DDat1

    ''' <summary>
    ''' Resizes a(,) to (n1, n2), keeping the entries both sizes hold. ReDim Preserve can change
    ''' only the last dimension, so the entries go through a buffer. A Nothing array counts as
    ''' empty.
    ''' </summary>
    Private Sub ArrayResize2(Of T)(ByRef a(,) As T, ByVal n1 As Integer, ByVal n2 As Integer)
        Dim i, j As Integer
        Dim buf(n1, n2) As T
        If a IsNot Nothing Then
            For i = 1 To Math.Min(n1, UBound(a, 1))
                For j = 1 To Math.Min(n2, UBound(a, 2))
                    buf(i, j) = a(i, j)
                Next
            Next
        End If
        a = buf
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim aa, msg As String
        Dim i, ntp, np, ne, nb, nm, ns, nf, na, nr, nq, ng As Integer
        ntp = CInt(Val(TextBox2.Text)) : np = CInt(Val(TextBox3.Text))
        ne = CInt(Val(TextBox4.Text)) : nb = CInt(Val(TextBox5.Text))
        nm = CInt(Val(TextBox6.Text)) : ns = CInt(Val(TextBox7.Text))
        nf = CInt(Val(TextBox8.Text)) : na = CInt(Val(TextBox9.Text))
        nr = CInt(Val(TextBox10.Text)) : nq = CInt(Val(TextBox11.Text))
        ng = CInt(Val(TextBox12.Text))
        ' The limits DataCheck sets on the counts, and no count below 0.
        msg = "になっています！" & vbCrLf : aa = ""
        If ntp <> 2 And ntp <> 4 Then aa = aa & "問題のタイプの番号が間違っています！" & vbCrLf
        If np < 8 Then aa = aa & "節点数が不足です！" & vbCrLf
        If ne < 1 Then aa = aa & "要素数が" & Str(ne) & msg
        If nm < 1 Then aa = aa & "材料データ数が" & Str(nm) & msg
        If ns < 1 Then aa = aa & "時間ステップ数が" & Str(ns) & msg
        If nb < 0 Or nf < 0 Or na < 0 Or nr < 0 Or nq < 0 Or ng < 0 Then
            aa = aa & "境界条件のデータ数が負" & msg
        End If
        If aa <> "" Then
            MsgBox(aa, MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        Nboundb = Nbound : Nfluxb = Nflux : Nambb = Namb : Nradb = Nrad : Nqintb = Nqint : NradGb = NradG
        Title = TextBox1.Text : Ntype = ntp : Npoint = np : Nelem = ne : Nbound = nb : Nmat = nm
        Nstep = ns : Nflux = nf : Namb = na : Nrad = nr : Nqint = nq : NradG = ng
        InitData = CInt(Val(TextBox13.Text))
        ' Every array takes the new counts, changed or not, since after a FEM2D import some arrays
        ' do not match theirs. The entries both sizes hold are kept.
        ReDim Preserve X(Npoint), Y(Npoint), TempInit(Npoint), NumMat(Nelem), Nrest(Nbound)
        ReDim Preserve TimeStep(Nstep), Kelemq(Nqint), NMdiv(Nmat), Rou(Nmat)
        ArrayResize2(NNelem, Nelem, 8)
        ArrayResize2(TempFix, Nbound, Nstep)
        ArrayResize2(Kpflux, Nflux, 3) : ArrayResize2(Pnorm, Nflux, Nstep)
        ArrayResize2(Kpamb, Namb, 3) : ArrayResize2(Alpha, Namb, Nstep) : ArrayResize2(TempAmb, Namb, Nstep)
        ArrayResize2(Kprad, Nrad, 3) : ArrayResize2(RadRate, Nrad, Nstep) : ArrayResize2(TempRad, Nrad, Nstep)
        ArrayResize2(Qint, Nqint, Nstep)
        ' A material without property ranges (a new one) gets one, as in Th2DDraw2.MDatSet2.
        NMdivMax = 0
        For i = 1 To Nmat
            If NMdiv(i) = 0 Then NMdiv(i) = 1
            If NMdiv(i) > NMdivMax Then NMdivMax = NMdiv(i)
        Next
        ArrayResize2(Cspec, Nmat, NMdivMax) : ArrayResize2(Rlamda, Nmat, NMdivMax) : ArrayResize2(TempMat, Nmat, NMdivMax)
        ' RGdatAddG keeps the groups both counts hold and sets NumRmax; new groups get two sides
        ' when none was kept.
        i = 0
        If NumRad IsNot Nothing Then i = Math.Min(UBound(NumRad), NradG)
        RGdatAddG(i)
        If Ngaus = 0 Then Ngaus = 3
        KdataChange = 1
        Dim TF As New Th2DDat2
        TF.Show()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Th2DDat1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = Title
        TextBox2.Text = CStr(Ntype) : TextBox3.Text = CStr(Npoint) : TextBox4.Text = CStr(Nelem)
        TextBox5.Text = CStr(Nbound) : TextBox6.Text = CStr(Nmat) : TextBox7.Text = CStr(Nstep)
        TextBox8.Text = CStr(Nflux) : TextBox9.Text = CStr(Namb) : TextBox10.Text = CStr(Nrad)
        TextBox11.Text = CStr(Nqint) : TextBox12.Text = CStr(NradG) : TextBox13.Text = CStr(InitData)
    End Sub
End Class
