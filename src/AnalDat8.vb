''' <summary>
''' Moves every model point: the button reads a rotation and two shifts. TmatrixCalA builds a 3x3
''' matrix from them, and ModelTrans applies it to the X and Y of points 1 to Npoint. The values
''' stay in fields and are shown when the form loads. After the move the data counts as changed, and
''' the user may save it at once through AnalDat6 with InOut set to 1.
''' </summary>
Public Class AnalDat8
    '
    '  データの座標移動
    '
    Private Xshift, Yshift As Single
    Private Zrot As Single
    Private TransMat(,) As Single

    Private Sub ModelTrans(ByVal nb As Integer)
        '
        '　モデルの平行移動
        '
        Dim i, j, k As Integer
        Dim d1 As Single
        Dim pos(2) As Single
        '
        For i = 1 To nb
            ' Both coordinates are copied first so the new X does not feed the new Y. The third
            ' TransMat row is not used.
            pos(1) = X(i)
            pos(2) = Y(i)
            For j = 1 To 2
                d1 = 0
                For k = 1 To 2
                    d1 = d1 + TransMat(j, k) * pos(k)
                Next k
                d1 = d1 + TransMat(j, 3)
                '
                Select Case j
                    Case 1
                        X(i) = d1
                    Case 2
                        Y(i) = d1
                End Select
            Next j
        Next i

    End Sub
    '
    Private Sub TmatrixCalA(ByVal xs As Single, ByVal ys As Single, ByVal zr As Single)
        '
        '　Affine変換マトリックスの生成　　    2001.4
        '
        Dim x1(,), x2(,) As Single
        Dim i, j, k As Integer
        Dim c1, s1, drad As Single
        Dim zrd1 As Single
        '
        ReDim x1(3, 3), x2(3, 3), TransMat(3, 3)
        drad = Pai / 180.0!
        zrd1 = zr * drad
        For i = 1 To 3
            x1(i, i) = 1
        Next i
        '
        x1(1, 3) = xs
        x1(2, 3) = ys
        '
        c1 = CSng(Math.Cos(zrd1))
        s1 = CSng(Math.Sin(zrd1))
        '
        x2(1, 1) = c1
        x2(1, 2) = -s1
        x2(2, 1) = s1
        x2(2, 2) = c1
        x2(3, 3) = 1

        ' TransMat is the shift matrix times the rotation, so points rotate before they shift.
        ' With cosine 0, sine 1, xs 1 and ys 0, the point (1,0) turns to (0,1) and then moves to
        ' (1,1).
        For i = 1 To 3
            For j = 1 To 3
                c1 = 0
                For k = 1 To 3
                    c1 = c1 + x1(i, k) * x2(k, j)
                Next k
                TransMat(i, j) = c1
            Next j
        Next i
        '

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '
        '  構造モデルの移動　　 2006.1.2
        '
        Xshift = CSng(Val(TextBox1.Text))


        Yshift = CSng(Val(TextBox2.Text))


        Zrot = CSng(Val(TextBox3.Text))
        '
        Call TmatrixCalA(Xshift, Yshift, Zrot)
        Call ModelTrans(Npoint)
        KdataChange = 1
        '
        Dim ms As Integer
        ms = MsgBox("新しい構造データをファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認")

        If ms = MsgBoxResult.Yes Then

            ' With InOut at 1, AnalDat6 takes its save path.
            InOut = 1
            Dim AnalDat6 As New AnalDat6
            AnalDat6.Show()

        End If
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    Private Sub AnalDat8_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        Dim s1 As String = "移動の順序は、原点回りの回転、次に"
        Dim s2 As String = "方向の平行移動となります。"
        '
        If Ntype = 4 Then
            Label6.Text = "Ｒ方向移動量"
            Label7.Text = "Ｚ方向移動量"

            Label3.Text = s1 + "R,Z" + s2

        Else
            Label6.Text = "Ｘ方向移動量"
            Label7.Text = "Ｙ方向移動量"

            Label3.Text = s1 + "X,Y" + s2

        End If

        ' Str puts a space before positive numbers, and LTrim removes it.
        TextBox1.Text = LTrim(Str(Xshift))
        TextBox2.Text = LTrim(Str(Yshift))
        TextBox3.Text = LTrim(Str(Zrot))


    End Sub

End Class
