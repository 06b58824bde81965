' Reads a thermal result file to find the temperature range and collects display settings before
' opening one of two display forms. Load sets control visibility from Mstat and KindPost, shows
' the form, then calls CfileInputU on Fy. CfileInputU skips the file's blocks, each of which
' starts with a marker line, while advancing the progress bar, then reads the min/max section into
' Res and the range. The handlers read and write shared values such as Nstep, Ntime, Ncycle,
' Idcycle, TimeStep, Ktime, Kcycle and Kstep. Activated fills in defaults, the Enter key on the
' text boxes recomputes elapsed time, and Button1 checks and stores the settings.
Imports System.IO
Public Class Th2DPos1

    ''' <summary>
    ''' Holds the heading line and the two min/max lines of the file, joined by Cr, for Button3 to
    ''' display.
    ''' </summary>
    Dim Res As String

    ''' <summary>
    ''' The returned range comes from the min/max section at the end of the file, which overwrites
    ''' any range found while skipping. A file without that section keeps that range (0 to 0 for a
    ''' transient file).
    ''' </summary>
    Private Sub CfileInputU(ByVal fxx As String, ByRef temp1 As Single, ByRef temp2 As Single)
        Dim i, j, k, ns, ncs, nce, id, jj, ncstmax As Integer
        Dim rcycle As Single
        Dim cx As String = ""
        Dim sr As StreamReader = New StreamReader(fxx)
        ' The first three lines are skipped. The fourth line carries the steady/transient flag in
        ' its second comma field, and 0 means steady.
        cx = sr.ReadLine()
        cx = sr.ReadLine()
        cx = sr.ReadLine()
        cx = sr.ReadLine()   '定常/非定常の表示行読み込み
        Mstat = CInt(cx.Split(",")(1))
        k = 0
        If Mstat = 0 Then     '定常
            Do
                cx = sr.ReadLine()
            Loop Until cx = "＜節点番号、温度＞"
            ' k is 0 here, so TempDataU seeds both temp1 and temp2 from the first node's value.
            Call TempDataU(k, temp1, temp2, sr)
            ProgressBar1.Value = 100
        ElseIf Nstep = 1 Then      '非定常でステップ数1
            ' In time-mesh results the next line gives TimeMax in field 1 and Ntime in field 3.
            ' Meshes run 0 to Ntime, so Ntime + 1 blocks are skipped; with Ntime = 4 the bar moves
            ' in steps of 20.
            cx = sr.ReadLine()
            Dim sx() As String = cx.Split(",")
            TimeMax = CSng(sx(1))
            Ntime = CInt(sx(3))
            For nn = 0 To Ntime
                Do
                    cx = sr.ReadLine()
                Loop Until cx = "＜節点番号、温度＞"
                ProgressBar1.Value = CInt(100 * (1 + nn) / (Ntime + 1))
                ' DoEvents lets the bar repaint during the long read. Load calls Me.Show before
                ' this method so the bar is visible.
                System.Windows.Forms.Application.DoEvents()
            Next
        Else                         '非定常で全サイクルチェック
            cx = sr.ReadLine()
            Dim sx() As String = cx.Split(",")
            ' In cycle results field 1 is the cycle count and field 3 is the output interval.
            Ncycle = CInt(sx(1))             '計算サイクル数読み込み
            Idcycle = CInt(sx(3))            '出力サイクル間隔
            id = 0
            ' rcycle counts output cycles for the progress bar. With Ncycle = 12 and Idcycle = 5
            ' it is 3.4, and cycles 0, 5 and 10 give 29, 59 and 88 percent.
            rcycle = CSng(Ncycle / Idcycle + 1)
            For i = 0 To Ncycle Step Idcycle    '(i)サイクル数0=定常計算
                ' Cycle 0 holds exactly one block (j runs 0 to 0). Every later output cycle holds
                ' Nstep blocks (1 to Nstep), so Ncycle = 12, Idcycle = 5 and Nstep = 3 give 1 + 3
                ' + 3 blocks in this loop.
                If i = 0 Then                 '計算サイクル0の時のステップ数
                    ncstmax = 0
                    ncs = 0
                Else
                    ncstmax = Nstep
                    ncs = 1
                End If
                For j = ncs To ncstmax            '(j)出力ステップ数=(i)=0定常
                    Do
                        cx = sr.ReadLine()
                    Loop Until cx = "＜節点番号、温度＞"
                Next
                id += 1
                ProgressBar1.Value = CInt(100 * id / rcycle)
                System.Windows.Forms.Application.DoEvents()
            Next
            ' The final cycle is written even when it is not a multiple of the interval. In the
            ' example 12 Mod 5 = 2, so three more blocks are skipped and the bar is set to 100.
            If (Ncycle Mod Idcycle > 0) Then           '終了サイクルが出力サイクルに含まれない場合
                For j = 1 To Nstep                    '出力ステップは全て出力
                    Do
                        cx = sr.ReadLine()
                    Loop Until cx = "＜節点番号、温度＞"
                Next
                ProgressBar1.Value = 100
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
        '温度データの最大値と最小値の位置をリード
        Do
            cx = sr.ReadLine()
        Loop Until cx Is Nothing OrElse cx = "＜最低・最高温度データ＞"
        If cx Is Nothing Then
            sr.Close()
            MsgBox("最低・最高温度データがありません！", , "データエラー")
            Exit Sub
        End If
        cx = sr.ReadLine()       '見出し行
        Res = cx
        For i = 1 To 2
            cx = sr.ReadLine
            Res = Res & Cr & cx
            Dim sx() As String = cx.Split(",")   '読み込みは行毎に変数が異なるのでこのままリードする
            If i = 1 Then
                ' Val returns 0 for a non-numeric field instead of throwing, so a malformed line
                ' gives a range end of 0.
                temp1 = CSng(Val(sx(1)))    '1行目が最小値
            Else
                temp2 = CSng(Val(sx(1)))    '2行目が最大値'
            End If
        Next
        sr.Close()
    End Sub

    ''' <summary>
    ''' Reads Npoint comma-separated pairs from open file number ii, discards the first field and
    ''' stores the second in Tu(i). ic = 0 means no value is seen yet; it becomes 1 after the first
    ''' value, so repeated calls extend one running range. Because temp1 ≤ temp2 always holds once
    ''' seeded, the ElseIf cannot miss a new extreme.
    ''' </summary>
    Private Sub TempData(ByRef ic As Integer, ByVal ii As Integer, ByRef temp1 As Single, ByRef temp2 As Single)
        Dim n As Integer
        For i = 1 To Npoint
            Input(ii, n)                   '何かの番号はいらない
            Input(ii, Tu(i))
            If ic = 0 Then
                temp1 = Tu(i)
                temp2 = temp1
                ic = 1
            Else
                If Tu(i) < temp1 Then
                    temp1 = Tu(i)
                ElseIf Tu(i) > temp2 Then
                    temp2 = Tu(i)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same as TempData but reads from the StreamReader. Exactly Npoint "node,temperature" lines
    ''' must follow the marker, and CSng throws on a non-numeric value.
    ''' </summary>
    Private Sub TempDataU(ByRef ic As Integer, ByRef temp1 As Single, ByRef temp2 As Single, ByVal sr As StreamReader)
        Dim scx() As String
        For i = 1 To Npoint
            scx = sr.ReadLine.Split(",")
            Tu(i) = CSng(scx(1))
            If ic = 0 Then
                temp1 = Tu(i)
                temp2 = temp1
                ic = 1
            Else
                If Tu(i) < temp1 Then
                    temp1 = Tu(i)
                ElseIf Tu(i) > temp2 Then
                    temp2 = Tu(i)
                End If
            End If
        Next
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim mes As String = ""

        VdispMin = CType(Val(TextBox1.Text), Single)
        VdispMax = CType(Val(TextBox2.Text), Single)
        ' Val gives 0 for empty or non-numeric text, so blank boxes become 0 rather than errors.
        NDisp = CInt(Val(TextBox3.Text))
        If CheckBox1.Checked = True Then
            Kcolorfill = 1
        Else
            Kcolorfill = 0
        End If
        ' More than 20 divisions switches to 256 levels and forces colour fill on. For example, 25
        ' becomes 256 with Kcolorfill = 1.
        If NDisp > 20 Then
            NDisp = 256
            Kcolorfill = 1
        End If

        ' Time and cycle input is checked here for KindPost 1. Only upper limits are tested.
        If Mstat > 0 And KindPost = 1 Then
            Dim err As Integer = 0
            ' With one step per cycle, TextBox4 is a time-mesh number. Otherwise TextBox4 is the
            ' cycle and TextBox5 the step. On error the sub exits before any form opens, but the
            ' rejected numbers stay stored in Ktime, Kcycle or Kstep.
            If Nstep = 1 Then  '時間メッシュ
                Ktime = CInt(Val(TextBox4.Text))
                If Ktime > Ntime Then
                    mes = "指定の計算メッシュ番号がオーバーです！"
                    err = 1
                End If
            Else
                Kcycle = CInt(Val(TextBox4.Text))
                Kstep = CInt(Val(TextBox5.Text))
                If Kcycle > Ncycle Then
                    mes = "指定のサイクル番号がオーバーです！"
                    err = 1
                ElseIf Kstep > Nstep Then
                    mes = "指定のステップ番号がオーバーです！"
                    err = 1
                End If
                ' Only output cycles and the last cycle exist in the file. With Idcycle = 5 and
                ' Ncycle = 12, cycles 10 and 12 pass and 11 is refused.
                If Idcycle > 1 Then    '出力間隔が2以上の場合
                    If Kcycle Mod Idcycle > 0 And Kcycle <> Ncycle Then
                        mes = "指定のサイクル番号は出力されていません！"
                        err = 1
                    End If
                End If
            End If
            If err > 0 Then
                MsgBox(mes, , "入力エラー")
                Exit Sub
            End If
        End If

        ' Only KindPost 1 uses the point-marking option and Th2DPos2. Any other kind opens
        ' Th2DPos3 with the shared values as set above.
        If KindPost = 1 Then
            If CheckBox2.Checked = True Then
                KcontourPoint = 1
            Else
                KcontourPoint = 0
            End If
            Dim Th2 As New Th2DPos2
            Th2.Show()
        Else
            Dim Th3 As New Th2DPos3
            Th3.Show()
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Res is empty until CfileInputU has read the min/max section.
        MsgBox(Res, , "最低・最高温度データ")
    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim mes As String = ""
        If e.KeyChar = Chr(Keys.Enter) Then
            Dim err As Integer = 0
            If Nstep = 1 Then   '時間メッシュ数1の場合
                Ktime = CInt(Val(TextBox4.Text))
                If Ktime > Ntime Then
                    mes = "指定の計算メッシュ番号がオーバーです！"
                    err = 1
                Else
                    ' Time is linear in the mesh number. TimeMax = 100 and Ntime = 20 with Ktime =
                    ' 5 give 25.
                    Dim t As Single = TimeMax * Ktime / Ntime
                    Label12.Text = "左記指定時の時間は" & Str(t)
                End If
            Else
                '時間メッシュ数1以外の場合
                Kcycle = CInt(Val(TextBox4.Text))
                Kstep = CInt(Val(TextBox5.Text))
                If Kcycle > Ncycle Then
                    mes = "指定のサイクル番号がオーバーです！"
                    err = 1
                ElseIf Kstep > Nstep Then
                    mes = "指定のステップ番号がオーバーです！"
                    err = 1
                Else
                    '計算サイクル(=1)の時間を加算
                    Dim t As Single = 0
                    ' Elapsed time is one cycle's length (the sum of all TimeStep values) times
                    ' the Kcycle − 1 completed cycles, plus the first Kstep steps of the current
                    ' cycle. TimeStep 2, 3, 5 with Kcycle 4 and Kstep 2 give 10 × 3 + 5 = 35. The
                    ' same formula appears in TextBox5_KeyPress and Activated, so a change must be
                    ' made in all three.
                    For i = 1 To Nstep
                        t = t + TimeStep(i)
                    Next
                    '前までの計算サイクル(=Kcycle-1)の時間を加算
                    t = t * (Kcycle - 1)
                    '上記計算サイクル(=Kcycle)の時間を加算
                    For i = 1 To Kstep
                        t = t + TimeStep(i)
                    Next
                    Label14.Text = "左記終了の時間は" & Str(t)
                End If
            End If
            If err > 0 Then
                MsgBox(mes, , "入力エラー")
            End If
        End If
    End Sub

    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim mes As String = ""
        If e.KeyChar = Chr(Keys.Enter) Then
            Dim err As Integer = 0
            '１サイクル以上の時
            If Nstep > 1 Then    '終了時間の再計算
                Kcycle = CInt(Val(TextBox4.Text))
                Kstep = CInt(Val(TextBox5.Text))
                If Kcycle > Ncycle Then
                    mes = "指定のサイクル番号がオーバーです！"
                    err = 1
                ElseIf Kstep > Nstep Then
                    mes = "指定のステップ番号がオーバーです！"
                    err = 1
                Else
                    '計算サイクル(=1)の時間を加算
                    Dim t As Single = 0
                    For i = 1 To Nstep
                        t = t + TimeStep(i)
                    Next
                    '前までの計算サイクル(=Kcycle-1)の時間を加算
                    t = t * (Kcycle - 1)
                    '上記計算サイクル(=Kcycle)の時間を加算
                    For i = 1 To Kstep
                        t = t + TimeStep(i)
                    Next
                    Label14.Text = "左記終了の時間は" & Str(t)
                End If
            End If
            If err > 0 Then
                MsgBox(mes, , "入力エラー")
            End If
        End If
    End Sub

    Private Sub Th2DPos1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Runs on every activation, not just the first. Unset (0) or out-of-range selections are
        ' reset to the last mesh, cycle or step. Values already in range are kept.
        If Mstat > 0 And KindPost = 1 Then      '非定常コンターの場合
            '時間数とステップ数の表示
            Dim l1, l2 As String
            If Nstep = 1 Then     '時間メッシュの場合
                l1 = "出力時間メッシュ数は" & Str(Ntime)
                l2 = "計算打切り時間は" & Str(TimeMax)
                Label10.Text = l1 & "      " & l2
                ' Load sets Ktime to 0 after reading, so the first activation always selects the
                ' last time mesh.
                If Ktime = 0 Or Ktime > Ntime Then   '値が設定されていない場合
                    Ktime = Ntime                    '出力値を最大値に設定
                End If
                TextBox4.Text = LTrim(Str(Ktime))
                Dim t As Single = TimeMax * Ktime / Ntime '計算経過時間
                Label12.Text = "左記指定時の時間は" & Str(t)
            Else
                'ステップ別時間ステップメッシュ数の表示
                l1 = "計算サイクル数は" & Str(Ncycle)
                l2 = "境界条件のステップ数は" & Str(Nstep)
                Label10.Text = l1 & "      " & l2
                If Kcycle = 0 Or Kcycle > Ncycle Then   '値が設定されていない場合
                    Kcycle = Ncycle                     '出力値を最大値に設定
                End If
                If Kstep = 0 Or Kstep > Nstep Then   '値が設定されていない場合
                    Kstep = Nstep                    '出力値を最大値に設定
                End If
                TextBox4.Text = LTrim(Str(Kcycle))
                TextBox5.Text = LTrim(Str(Kstep))
                '計算サイクル(=1)の時間を加算
                Dim t As Single = 0
                For i = 1 To Nstep
                    t = t + TimeStep(i)
                Next
                '前までの計算サイクル(=Kcycle-1)の時間を加算
                t = t * (Kcycle - 1)
                '上記計算サイクル(=Kcycle)の時間を加算
                For i = 1 To Kstep
                    t = t + TimeStep(i)
                Next
                ' In cycle mode Label12 shows the output interval, while the elapsed time goes to
                ' Label14. In time-mesh mode Label12 shows the time.
                Label12.Text = "出力サイクル間隔は" & Str(Idcycle)
                Label14.Text = "左記終了の時間は" & Str(t)
            End If
        End If
    End Sub

    Private Sub Th2DPos1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label10.Text = ""
        Label11.Text = ""
        Label12.Text = ""
        Label14.Text = ""
        ' Steady results and kinds other than 1 hide all time/cycle controls. Time-mesh results
        ' hide only the step box and its labels.
        If Mstat = 0 Or KindPost > 1 Then
            Label10.Visible = False
            Label11.Visible = False
            Label12.Visible = False
            Label13.Visible = False
            Label14.Visible = False
            TextBox4.Visible = False
            TextBox5.Visible = False
        Else
            Label10.Visible = True
            Label11.Visible = True
            Label12.Visible = True
            TextBox4.Visible = True
            If Nstep = 1 Then   '非定常でステップ数1の場合
                Label13.Visible = False
                Label14.Visible = False
                TextBox5.Visible = False
                Label11.Text = "時間メッシュ番号"
            Else
                Label13.Visible = True
                Label14.Visible = True
                TextBox5.Visible = True
                Label11.Text = "サイクル番号"
            End If
        End If

        Me.Show()
        '全節点の温度の最小値・最大値を求める
        Dim temp1, temp2 As Single
        '温度データを読み込み
        Call CfileInputU(Fy, temp1, temp2)
        ' The label shows the range as read, before Rounding is applied to temp1 and temp2 below.
        Label3.Text = "温度範囲は" & Str(temp1) & "～" & Str(temp2)
        '温度のデフォルト値を設定
        VdispMin = 0     '青（クリックして行番号でもとめる）
        VdispMax = 0     '赤（クリックして行番号でもとめる）
        NDisp = 0        '等温線分割数'
        Ktime = 0        '時間メッシュ'

        Call Rounding(0, 1, temp1)    '最小値を整数に
        Call Rounding(1, 1, temp2)    '最大値を整数に
        ' The limits were just zeroed, so the range from the file always becomes the default blue
        ' and red limits here.
        If VdispMin = 0 And VdispMax = 0 Then
            VdispMin = temp1   '青（クリックして行番号でもとめる）
            VdispMax = temp2   '赤（クリックして行番号でもとめる）
        End If
        TextBox1.Text = CStr(VdispMin)
        TextBox2.Text = CStr(VdispMax)
        If NDisp = 0 Then    '初期値が設定されていない場合
            NDisp = 10       '等温線分割数'
        End If
        TextBox3.Text = CStr(NDisp)
        '初期値を設定
        Kcolorfill = 1
        KcontourPoint = 1
        CheckBox1.Checked = True
        '非定常での表示の場合は節点位置を表示する
        If KindPost = 1 Then '非定常の時
            CheckBox2.Checked = True
        Else
            ' The point-marking option exists only for KindPost 1, so it is hidden and disabled
            ' for other kinds.
            CheckBox2.Visible = False
            CheckBox2.Enabled = False
        End If

    End Sub

End Class
