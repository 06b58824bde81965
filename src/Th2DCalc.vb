''' <summary>
''' The calculation's set-up window (Mstat 0 steady, 1 transient). TextBox1 holds the data file,
''' one a line, and 設定 reads and solves each in turn with Th2DCal4. With KindBatch 1 (Th2DCalB)
''' the dialog picks several files and each result goes to its own FileName & ".rep".
''' </summary>
Public Class Th2DCalc

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '=====================
        '   設定ボタンクリック
        '=====================
        Dim Str0 As String = ""
        Dim FileB() As String = TextBox1.Lines
        Dim kdone As Integer = 0
        Fy = TextBox2.Text
        TimeMax = Val(TextBox3.Text)
        Ntime = Val(TextBox4.Text)
        Ncycle = Val(TextBox5.Text)
        Idcycle = Val(TextBox6.Text)
        DtimeInit = Val(TextBox7.Text)
        DtempMax = Val(TextBox8.Text)
        KmatDumy = Val(TextBox9.Text)
        KdumyStart = Val(TextBox10.Text)
        RateDumy = Val(TextBox11.Text)
        ' Refused here, since Th2DCal4 cannot open a result file without a name, and its time loop
        ' never ends with a time step of 0 or less.
        If KindBatch = 0 And Fy = "" Then
            MsgBox("計算結果ファイルが指定されていません！", , "入力エラー")
            Exit Sub
        End If
        If Mstat > 0 And DtimeInit <= 0 Then
            MsgBox("計算時間間隔の初期値が" & Str(DtimeInit) & "になっています！", , "入力エラー")
            Exit Sub
        End If
        Kfile = FileB.Length
        For Kindex = 1 To Kfile
            Fm = FileB(Kindex - 1)
            If KindBatch > 0 Then
                Call FileName(Fm, Str0)
                Fy = Str0 & ".rep"
            End If
            Try
                DfileInputU(Fm)
            Catch ex0 As Exception
                MsgBox(Fm & Cr & "入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End Try
            ' With one boundary step, nor does it with an end time of 0 or less.
            If Mstat > 0 And Nstep = 1 And TimeMax <= 0 Then
                MsgBox(Fm & Cr & "計算打切り時間が" & Str(TimeMax) & "になっています！", , "入力エラー")
                Exit Sub
            End If
            ' Th2DCal4 solves in its Load and, in batch mode, sets Kfinish instead of a message.
            Kfinish = 0
            Dim Form40 As New Th2DCal4
            Form40.Show()
            kdone = kdone + Kfinish
        Next
        Call TmpFileOut()
        If KindBatch > 0 Then
            MsgBox(kdone & " 個のデータファイルの計算が終了しました。", , "バッチ処理終了")
        End If
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Str0 As String = ""
        '入力データファイル指定
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            TextBox1.Lines = OpenFileDialog1.FileNames
            Call FileName(OpenFileDialog1.FileName, Str0)
            TextBox2.Text = Str0 & ".rep"
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '計算結果ファイル指定ボタンクリック
        KfileOK = 0
        SaveFileDialog1.Filter = "すべてのファイル(*.*)|*.*|計算結果ファイル(*.rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = TextBox2.Text
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            TextBox2.Text = SaveFileDialog1.FileName
        End If
    End Sub

    Private Sub Th2DCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Str0 As String = ""
        If Mstat = 0 Then
            Label1.Text = "定常解析"
        Else
            Label1.Text = "非定常解析"
        End If
        If KindBatch > 0 Then Label1.Text = Label1.Text & "（バッチ処理）"
        GroupBox1.Enabled = (Mstat > 0)
        If Fm = "" Then
            Call TmpFileIn()
        End If
        TextBox1.Text = Fm
        If (Fm <> "") And (Fy = "") Then
            Call FileName(Fm, Str0)
            Fy = Str0 & ".rep"
        End If
        TextBox2.Text = Fy
        ' The settings of the last transient run are offered again (DtimeInit is 0 before the
        ' first). The menu resets the dummy-material values before each transient run.
        If DtimeInit > 0 Then
            TextBox3.Text = TimeMax
            TextBox4.Text = Ntime
            TextBox5.Text = Ncycle
            TextBox6.Text = Idcycle
            TextBox7.Text = DtimeInit
            TextBox8.Text = DtempMax
        End If
        TextBox9.Text = KmatDumy
        TextBox10.Text = KdumyStart
        TextBox11.Text = RateDumy
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk, SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub

End Class
