''' <summary>
''' Computes, for each material of a mesh of 8-node quadrilaterals, the integrated volume and mass
''' and the mass centroid, then writes them to a report file. Button1_Click checks the input and
''' report files, loads the data with DfileInputU and calls CalcExe, which loops over materials and
''' elements and passes each element to ElemCalc. At each Gauss point ShapeFunc fills the shared
''' Shape, Ds and Dt arrays and JacobElem then reads them to set XG, YG and the Jacobian
''' determinant, so ShapeFunc must run first for every point. ResFile1U writes the results once all
''' materials are summed.
''' </summary>
Public Class Th2DVol
    Dim Fz As String
    ''' <summary>
    ''' RmTotal and VTotal are sums over all materials, reset at the start of every CalcExe run.
    ''' </summary>
    Dim RmTotal, VTotal As Single
    ''' <summary>
    ''' XGS is the mass-weighted mean of x and YGS the mass-weighted mean of y.
    ''' </summary>
    Dim XGS, YGS As Single
    ''' <summary>
    ''' Arrays are used from index 1; the per-node arrays are overwritten at every Gauss point.
    ''' </summary>
    Dim Ds(8), Dt(8), Dx(8), Dy(8), PosGaus(3), Rmass(), Shape(8) As Single
    ''' <summary>
    ''' XG and YG keep the coordinates of each Gauss point of the current element, numbered 1 to
    ''' Ngaus squared, so nine slots fit three points per direction.
    ''' </summary>
    Dim XG(9), YG(9), Vol() As Single
    '●数中計算実行プロシージャ
    Private Sub CalcExe()
        ' Vol and Rmass are resized on each run and indexed by material number 1 to Nmat.
        ReDim Rmass(Nmat), Vol(Nmat) : Dim Ic, Icount, kt As Integer
        Dim emas, rmsx, rmsy As Single

        ' Three-point Gauss–Legendre rule: points ±0.77459667 and 0, weights 5/9, 8/9, 5/9, which
        ' sum to 2 per direction.
        PosGaus(3) = 0.77459667# : PosGaus(1) = -PosGaus(3) : PosGaus(2) = 0
        WeightG(1) = 5 / 9 : WeightG(3) = WeightG(1) : WeightG(2) = 8 / 9

        RmTotal = 0 : VTotal = 0
        Dim totmx As Single = 0 : Dim totmy As Single = 0
        Icount = 0
        ' Every material scans all elements, so the work grows as Nmat times Nelem, and an element
        ' whose NumMat matches no material is never counted.
        For Ic = 1 To Nmat
            rmsx = 0 : rmsy = 0 : emas = 0
            For kt = 1 To Nelem
                If NumMat(kt) = Ic Then
                    ElemCalc(kt, rmsx, rmsy, emas)
                    ' DoEvents runs once per 100 processed elements, so the form can repaint
                    ' during long runs without pumping messages on every element.
                    If Icount < 99 Then
                        Icount = Icount + 1
                    Else
                        System.Windows.Forms.Application.DoEvents()
                        Icount = 0
                    End If
                End If
            Next kt
            ' rmsx holds the integral of y and rmsy the integral of x, so totmx and totmy are
            ' density-weighted moments in y and x, and each centroid coordinate below divides the
            ' matching one by total mass.
            totmx = totmx + rmsx * Rou(Ic) : totmy = totmy + rmsy * Rou(Ic)
            Vol(Ic) = emas : Rmass(Ic) = Rou(Ic) * emas
            VTotal = VTotal + emas : RmTotal = RmTotal + Rmass(Ic)
        Next Ic
        ' If every density is zero, RmTotal is 0 and the Single divisions give NaN or infinity
        ' rather than raising an error.
        XGS = totmy / RmTotal : YGS = totmx / RmTotal
        ResFile1U()
        Label2.Visible = False
    End Sub
    '●要素体積計算プロシージャ
    Private Sub ElemCalc(ByVal ie As Integer, ByRef rmx As Single, ByRef rmy As Single, ByRef vbuf As Single)
        Dim Ic As Integer = NumMat(ie)
        Dim Kj, Kx, Ky, Nk1, Nki As Integer
        Dim WTGpp, Djacb, Pos1, Pos2, H As Single
        ' The element node count is fixed at 8, and NNElem must list the nodes in the order
        ' ShapeFunc expects.
        Nk1 = 8
        ' H stays 0 when Ntype is 4 or more, but it is used only for Ntype below 4.
        If Ntype < 4 Then
            H = 1
        End If
        For Kj = 1 To Nk1 '形状関数の節点を指定
            Nki = NNElem(ie, Kj)
            XE(Kj) = X(Nki) : YE(Kj) = Y(Nki)
        Next
        Nki = 0
        For Kx = 1 To Ngaus
            Pos1 = PosGaus(Kx)
            For Ky = 1 To Ngaus
                Pos2 = PosGaus(Ky) : Nki = Nki + 1
                ShapeFunc(Pos1, Pos2) '形状関数マトリックスの計算
                JacobElem(ie, Nki, Djacb) '行列Jの計算
                ' For a square with corners (0,0) and (2,2), det J is 1 at every point and the
                ' nine weight products sum to 4, so with H = 1 the element adds a volume of 4.
                WTGpp = Djacb * WeightG(Kx) * WeightG(Ky)
                Select Case Ntype
                    Case Is < 4
                        WTGpp = WTGpp * H
                    Case 4
                        ' For Ntype 4 each weight is scaled by Dpai and the point's x, so Vol
                        ' holds that weighted integral instead of plain area.
                        WTGpp = WTGpp * Dpai * XG(Nki)
                End Select
                ' All three outputs are ByRef running sums over the elements of one material and
                ' are reset only by CalcExe.
                vbuf = vbuf + WTGpp : rmx = rmx + WTGpp * YG(Nki) : rmy = rmy + WTGpp * XG(Nki)
            Next Ky
        Next Kx
    End Sub
    '●形状関数マトリックスの計算プロシージャ
    Private Sub ShapeFunc(ByVal s As Single, ByVal t As Single)
        Dim s2, t2, ss, sst, sts As Single
        ' Shape holds the 8-node quadratic shape functions at (-1,-1), (0,-1), (1,-1), (1,0),
        ' (1,1), (0,1), (-1,1), (-1,0), in that order. Ds and Dt are their derivatives in s and t.
        s2 = s * 2 : t2 = t * 2 : ss = s * s : Dim tt As Single = t * t : Dim st As Single = s * t
        sst = ss * t : sts = s * tt : Dim stst As Single = st * 2
        ' Check at s = t = -1: st, ss and tt are 1 while sst and sts are -1, so Shape(1) =
        ' (-1+1+1+1+1+1)/4 = 1 and Shape(2) = (1+1-1-1)/2 = 0.
        Shape(1) = (-1 + st + ss + tt - sst - sts) / 4
        Shape(2) = (1 - t - ss + sst) / 2
        Shape(3) = (-1 - st + ss + tt - sst + sts) / 4
        Shape(4) = (1 + s - tt - sts) / 2
        Shape(5) = (-1 + st + ss + tt + sst + sts) / 4
        Shape(6) = (1 + t - ss - sst) / 2
        Shape(7) = (-1 - st + ss + tt + sst - sts) / 4
        Shape(8) = (1 - s - tt + sts) / 2
        Ds(1) = (t + s2 - stst - tt) / 4
        Ds(2) = -s + st
        Ds(3) = (-t + s2 - stst + tt) / 4
        Ds(4) = (1 - tt) / 2
        Ds(5) = (t + s2 + stst + tt) / 4
        Ds(6) = -s - st
        Ds(7) = (-t + s2 + stst - tt) / 4
        Ds(8) = (-1 + tt) / 2
        Dt(1) = (s + t2 - ss - stst) / 4
        Dt(2) = (-1 + ss) / 2
        Dt(3) = (-s + t2 - ss + stst) / 4
        Dt(4) = -t - st
        Dt(5) = (s + t2 + ss + stst) / 4
        Dt(6) = (1 - ss) / 2
        Dt(7) = (-s + t2 + ss - stst) / 4
        Dt(8) = -t + st
    End Sub
    '●行列Jの計算プロシージャ
    Private Sub JacobElem(ByVal ie As Integer, ByVal kg As Integer, ByRef dj As Single)
        ' XG(kg) and YG(kg) are interpolated from the node coordinates with the Shape values left
        ' by the last ShapeFunc call.
        XG(kg) = 0.0# : YG(kg) = 0.0# : Dim buf1, buf2, buf3, buf4, MWj11, MWj12, MWj21, MWj22 As Single
        buf1 = 0.0# : buf2 = 0.0# : buf3 = 0.0# : buf4 = 0.0#
        Dim Jqw As Integer 'Jqw=1(四角形２次),Kg:ガウス積分点の番号
        For Jqw = 1 To 8
            XG(kg) = XG(kg) + XE(Jqw) * Shape(Jqw)
            YG(kg) = YG(kg) + YE(Jqw) * Shape(Jqw)
            buf1 = buf1 + Ds(Jqw) * XE(Jqw) : buf2 = buf2 + Ds(Jqw) * YE(Jqw)
            buf3 = buf3 + Dt(Jqw) * XE(Jqw) : buf4 = buf4 + Dt(Jqw) * YE(Jqw)
        Next Jqw
        ' dj = dx/ds·dy/dt − dy/ds·dx/dt; for a 2-by-2 square aligned with s and t it is 1.
        dj = buf1 * buf4 - buf2 * buf3
        ' A zero or negative determinant means a folded or wrongly numbered element; the message
        ' names the element and the point, and End stops the whole program, not only this form.
        If dj <= 0 Then '注意：Ｄｊが０では計算できない。
            Dim msgx As String = "計算実行エラー"
            MsgBox("要素" & LTrim(Str(ie)) & _
                "（ガウス点" & LTrim(Str(kg)) & "）でヤコビアン面積が負か０になりました。", 0, msgx)
            End
        End If
        ' These four terms form the inverse of the 2-by-2 Jacobian, which turns Ds and Dt into the
        ' x and y derivatives stored in Dx and Dy.
        MWj11 = buf4 / dj
        MWj12 = -buf2 / dj
        MWj21 = -buf3 / dj
        MWj22 = buf1 / dj
        For Jqw = 1 To 8
            Dx(Jqw) = MWj11 * Ds(Jqw) + MWj12 * Dt(Jqw)
            Dy(Jqw) = MWj21 * Ds(Jqw) + MWj22 * Dt(Jqw)
        Next Jqw
    End Sub
    '●計算結果ファイル出力プロシージャ
    Private Sub ResFile1U()
        Dim ss, msgx As String
        Dim ic As Integer
        ' StreamWriter replaces any existing file at Fz.
        Dim outFile As New System.IO.StreamWriter(Fz)
        outFile.WriteLine("＜＜体積の計算結果＞＞")
        outFile.WriteLine(Title)
        ss = "［入力データファイル］," & Fm
        outFile.WriteLine(ss)
        outFile.WriteLine("-----------------------------------------------")

        msgx = "材料番号、体積、質量"
        outFile.WriteLine(msgx)
        For ic = 1 To Nmat
            msgx = Str(ic) & ",  " & Str(Vol(ic)) & ",  " & Str(Rmass(ic))
            outFile.WriteLine(msgx)
        Next ic
        ' The total row is written only when there is more than one material, since with one
        ' material it would repeat that row.
        If Nmat > 1 Then
            msgx = "合計,  " & Str(VTotal) & ",  " & Str(RmTotal)
            outFile.WriteLine(msgx)
        End If

        ' For Ntype 4 only YGS is written, under a Z heading, while other types write both
        ' coordinates; Str puts a leading space before non-negative numbers.
        Select Case Ntype
            Case 4
                msgx = "重心のZ座標"
                outFile.WriteLine(msgx)
                outFile.WriteLine(YGS)
            Case Else
                msgx = "重心のX座標、Y座標"
                outFile.WriteLine(msgx)
                msgx = Str(XGS) & ",  " & Str(YGS)
                outFile.WriteLine(msgx)
        End Select
        outFile.WriteLine("END")
        outFile.Close()
    End Sub
    '●設定〜計算実行
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ix As Integer
        Fm = Me.TextBox1.Text : Fz = Me.TextBox2.Text
        Dim smsg As String
        Try
            ' Opening and then closing a reader only proves the path can be opened; on failure
            ' KfileOK is set to 0 and nothing is calculated.
            Dim readFile As New System.IO.StreamReader(Fm)
            readFile.Close()
        Catch ex As Exception
            KfileOK = 0 : smsg = "構造ファイルが開けません！"
            MsgBox(smsg, 0, "オープンエラー") : Exit Sub
        End Try
        Label2.Visible = True
        Dim fileErr As Integer = 0
        Try
            ' Every exception from DfileInputU gets the same message, and Label2 then stays
            ' visible.
            DfileInputU(Fm)
        Catch ex As Exception
            fileErr = -1
        End Try
        If fileErr < 0 Then
            KfileOK = 0 : smsg = "入力データファイルを読み込めません！"
            MsgBox(smsg, 0, "ファイルエラー") : Exit Sub
        End If
        ' The report file is tried here as the input file is above, so an empty or unwritable
        ' name is refused before the calculation and the form stays open.
        Try
            Dim outFile As New System.IO.StreamWriter(Fz)
            outFile.Close()
        Catch ex As Exception
            Label2.Visible = False : smsg = "計算結果ファイルが開けません！"
            MsgBox(smsg, 0, "オープンエラー") : Exit Sub
        End Try

        ' CalcExe pumps messages, so a second press would run it again inside the first.
        Button1.Enabled = False
        CalcExe()
        smsg = "計算が終了しました。"
        smsg = smsg & Cr & "材料番号、体積"
        ' Cr separates the lines of the summary, which lists only volumes; masses go only to the
        ' report.
        For ix = 1 To Nmat
            smsg = smsg & Cr & Str(ix) & ",  " & Str(Vol(ix))
        Next ix
        MsgBox(smsg, 0, "計算確認")
        ' The form closes after every successful run, so Button1 is never enabled again.
        Me.Close()
    End Sub
    '●中止
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
    '●入力ファイル指定
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' KfileOK is cleared before the dialog and set to 1 only by the FileOk handler, so Cancel
        ' leaves Fm and both text boxes unchanged.
        Dim ss As String = "" : KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2 : OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName : Me.TextBox1.Text = Fm
            If Fm <> "" Then
                ' Choosing a new input also resets the report name to the ss returned by FileName
                ' with "-Vol.rep" appended.
                FileName(Fm, ss) : Fz = ss & "-Vol.rep" : Me.TextBox2.Text = Fz
            End If
        End If
    End Sub
    '●出力ファイル指定
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim ss, msgx As String : ss = ""
        If Fm <> "" Then
            ' The suggested name is rebuilt from Fm each time, so an earlier custom report name is
            ' not offered again unless it is picked anew.
            FileName(Fm, ss) : Fz = ss & "-Vol.rep"
        End If
        KfileOK = 0
        msgx = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = msgx & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2 : SaveFileDialog1.FileName = Fz
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fz = SaveFileDialog1.FileName : Me.TextBox2.Text = Fz
        End If
    End Sub
    Private Sub Th2DVol_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Visible = False
        Dim ss As String = ""
        If Fm = "" Then
            ' TmpFileIn is tried only when no input name is set yet; if Fm is still empty
            ' afterwards, the report box is cleared.
            TmpFileIn()
        End If
        Me.TextBox1.Text = Fm
        If Fm <> "" Then
            FileName(Fm, ss) : Fz = ss & "-Vol.rep" : Me.TextBox2.Text = Fz
        Else
            Me.TextBox2.Text = ""
        End If
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        ' As in SaveFileDialog1_FileOk, setting KfileOK tells the button handlers that the user
        ' confirmed a file.
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
