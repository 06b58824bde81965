''' <summary>
''' Shows a two-dimensional field of nodal values (the title calls them temperatures) on 8-node
''' elements, either as colour-filled bands or as contour lines. It also steps through the stored
''' time or cycle/step results, zooms on a dragged rectangle, prints the picture and saves frames as
''' JPEG. CfileInp2SU and CfileInp3SU scan the result file Th2DCom.Fy forward to one block and load
''' its node values into Th2DCom.Tu. DrawExecute (interactive view with scale) or DrawExecute2
''' (slides) then calls IsoDraw, which builds the level table, draws the legend, splits each element
''' into eight triangles and passes each to ElemDraw. ElemDraw walks the levels from low to high,
''' keeping the current and previous level's side crossings in form fields that the shape routines
''' read and rewrite, so one triangle is processed at a time in that fixed order.
''' </summary>
Public Class Th2DPos3
    ''' <summary>
    ''' Back-buffer bitmap that InitDrawExe, ReDrawExe and the slide code draw into and assign to
    ''' PictureBox1.Image; it is replaced whenever the box size changes.
    ''' </summary>
    Dim PicImage As Bitmap
    ''' <summary>
    ''' JPEG name chosen with Button7; Button8 uses it as the base for numbered frame files and sets
    ''' it back to base plus ".jpg" when it finishes.
    ''' </summary>
    Dim Fx As String
    ''' <summary>
    ''' InitFlag becomes 1 after a first full drawing and gates ResizeEnd. KfileOK is set only by
    ''' the dialog's FileOk event. KmouseDrag is 0 when idle, 1 after a press and 2 while a drag
    ''' frame is on screen. KspecR is 0 normally and -1 after a zoom.
    ''' </summary>
    Dim InitFlag, KfileOK, KmouseDrag, KspecR As Integer
    ''' <summary>
    ''' TimeAnal is the time read with the current result block and shown in the title; TimeWait is
    ''' the pause between slides in seconds.
    ''' </summary>
    Dim TimeAnal, TimeWait As Single
    ''' <summary>
    ''' Last mouse position, so MouseMove can ignore events that carry no movement.
    ''' </summary>
    Dim Xmb, Ymb As Single
    ''' <summary>
    ''' Ordered drag rectangle in box coordinates, refreshed on each drag move.
    ''' </summary>
    Dim XYfocus As System.Drawing.Rectangle

    ''' <summary>
    ''' Per-triangle scratch shared by IsoDraw, ElemDraw and the shape routines, used from index 1.
    ''' Knum holds the triangle's node numbers, where 0 is the element centre. Ksnum holds the side
    ''' number of each crossing of the current level, and Ksnumb those of the previous level. Side i
    ''' runs from vertex i to vertex i+1, and side 3 from vertex 3 back to 1. Kstd maps a level
    ''' index to a colour index from 0 to 511.
    ''' </summary>
    Dim Knum(3), Ksnum(3), Ksnumb(2), Kstd() As Integer
    ''' <summary>
    ''' Xbuf/Ybuf are the triangle's vertices in screen pixels, Xdumy/Ydumy in model coordinates;
    ''' Xside/Yside are the current level's crossing points and Xsideb/Ysideb the previous level's.
    ''' </summary>
    Dim Xbuf(3), Xdumy(3), Xside(3), Xsideb(2) As Single
    ''' <summary>
    ''' Zdumy holds the three vertex values; Zstd holds the level values for indices 0 to NDisp.
    ''' </summary>
    Dim Ybuf(3), Ydumy(3), Yside(3), Ysideb(2), Zdumy(3), Zstd() As Single

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Printing goes through PrintDocument1_PrintPage, which copies PictureBox1.Image, so the
        ' page shows whatever was last drawn into the back buffer.
        PrintDocument1.Print()
        Application.DoEvents()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Resets the view to all elements, undoing a zoom (KspecR = 0 lets the centre line show again).
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim i As Integer
        KspecR = 0
        Th2DCom.KE1 = 1
        Th2DCom.KE2 = Th2DCom.Nelem
        ' Every element is marked for drawing again, undoing the subset that ElemSearch2 chose in
        ' MouseUp.
        For i = 1 To Th2DCom.Nelem
            Th2DCom.KdrawElem(i) = 1
        Next
        ' The box size has not changed, so the existing PicImage is reused.
        InitDrawExe()
    End Sub
    ''' <summary>
    ''' Reads every stored block in file order through one reader and draws each as a slide, pausing
    ''' TimeWait seconds before each one.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' スライドショーの実行（自動モード）
        Dim Font As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim Brush_b As New SolidBrush(Color.Green)
        Dim i, j, k, m, n As Integer
        Dim date1, date2 As Date
        Dim Fid As IO.StreamReader

        ' Val returns 0 for text that does not begin with a number, and 0 turns the pause off.
        TimeWait = Val(TextBox1.Text)
        ' The print button is hidden while slides run and restored after the show.
        Button1.Enabled = False
        Button1.Visible = False

        ' One reader stays open for the whole show. The block readers only scan forward, so blocks
        ' must be requested in the order they appear in the file, which the ascending loops
        ' ensure.
        Fid = New IO.StreamReader(Th2DCom.Fy)
        ' Nstep = 1 marks results indexed by time alone; otherwise results are indexed by cycle
        ' and step.
        If Th2DCom.Nstep = 1 Then
            ' If the user has stepped away from block 0, the show restarts at 0; if block 0 is
            ' already on screen, the show starts at 1.
            If Th2DCom.Ktime > 0 Then
                k = 0
            Else
                k = 1
            End If
            For j = k To Th2DCom.Ntime
                ' The clock is read before the block is read, so reading counts toward the pause.
                ' The loop below then spins until TimeLap exceeds TimeWait.
                If TimeWait > 0 Then date1 = Now()
                CfileInp2SU(j, Fid)
                If TimeWait > 0 Then
                    Do
                        date2 = Now()
                    Loop Until TimeLap(date1, date2) > TimeWait
                End If

                ' 描画前にＢｉｔｍａｐをクリア
                PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                ' PictureBox1のImgeプロパティに割り当てる
                PictureBox1.Image = PicImage
                ' Imageオブジェクトを作成
                Dim g As Graphics = Graphics.FromImage(PictureBox1.Image)
                ' 背景色をクリア
                g.Clear(Color.White)

                ' グラフィックオブジェクトを参照
                DrawExecute2(g)

                ' オブジェクト破棄
                g.Dispose()
            Next
        Else
            ' As for time mode: restart at cycle 0 only when the display has moved away from it.
            If Th2DCom.Kcycle > 0 Then
                k = 0
            Else
                k = 1
            End If
            For j = k To Th2DCom.Ncycle
                ' Only cycles that are multiples of Idcycle are shown, plus the last cycle. For
                ' Ncycle = 7 and Idcycle = 3, that means cycles 0, 3, 6 and 7.
                If j Mod Th2DCom.Idcycle = 0 Or j = Th2DCom.Ncycle Then
                    ' Cycle 0 holds a single block with step 0; every other shown cycle has steps
                    ' 1 to Nstep.
                    If j = 0 Then
                        m = 0
                        n = 0
                    Else
                        m = 1
                        n = Th2DCom.Nstep
                    End If
                    For i = m To n
                        If TimeWait > 0 Then date1 = Now()
                        CfileInp3SU(j, i, Fid)
                        If TimeWait > 0 Then
                            Do
                                date2 = Now()
                            Loop Until TimeLap(date1, date2) > TimeWait
                        End If

                        ' 描画前にＢｉｔｍａｐをクリア
                        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                        ' PictureBox1のImgeプロパティに割り当てる
                        PictureBox1.Image = PicImage
                        ' Imageオブジェクトを作成
                        Dim g As Graphics = Graphics.FromImage(PictureBox1.Image)
                        ' 背景色をクリア
                        g.Clear(Color.White)

                        ' グラフィックオブジェクトを参照
                        DrawExecute2(g)

                        ' オブジェクト破棄
                        g.Dispose()
                    Next
                End If
            Next
        End If
        Fid.Close()

        Button1.Enabled = True
        Button1.Visible = True
        MsgBox("スライドショーが終了しました！", MsgBoxStyle.OkOnly, "動作終了")

        ' The position is left at the last block, so the manual buttons continue from the end of
        ' the show.
        If Th2DCom.Nstep = 1 Then
            Th2DCom.Ktime = Th2DCom.Ntime
        Else
            Th2DCom.Kcycle = Th2DCom.Ncycle
            Th2DCom.Kstep = Th2DCom.Nstep
        End If
        Exit Sub
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' スライドショーの実行（手動モード、前スライド）
        Dim kx As Integer
        If Th2DCom.Nstep = 1 Then
            ' Stepping back goes through CfileInp2, which reopens the file, because the scan can
            ' only move forward.
            If Th2DCom.Ktime > 0 Then
                kx = 1
                Th2DCom.Ktime = Th2DCom.Ktime - 1
                CfileInp2(Th2DCom.Ktime, Th2DCom.Fy)
            End If
        Else
            ' In cycle mode, step back within the cycle. When the step reaches 0, move to the
            ' previous shown cycle at its last step.
            If Th2DCom.Kcycle > 0 Then
                kx = 1
                Th2DCom.Kstep = Th2DCom.Kstep - 1
                If Th2DCom.Kstep = 0 Then
                    If Th2DCom.Kcycle > 1 Then
                        ' Walks down to the previous multiple of Idcycle. With Idcycle = 3, Kcycle
                        ' = 7 and Kstep = 1, this gives cycle 6 at step Nstep. From cycle 3 at
                        ' step 1, it reaches 0 and jumps to cycle 0, step 0, the only block of
                        ' cycle 0.
                        Do
                            Th2DCom.Kcycle = Th2DCom.Kcycle - 1
                            If Th2DCom.Kcycle = 0 Then
                                Th2DCom.Kstep = 0
                                GoTo M100
                            End If
                        Loop While Th2DCom.Kcycle Mod Th2DCom.Idcycle <> 0
                        Th2DCom.Kstep = Th2DCom.Nstep
                    Else
                        ' From cycle 1 the only earlier block is cycle 0, step 0.
                        Th2DCom.Kcycle = 0
                        Th2DCom.Kstep = 0
                    End If
                End If
M100:
                CfileInp3(Th2DCom.Kcycle, Th2DCom.Kstep, Th2DCom.Fy)
            End If
        End If

        ' kx stays 0 at the first block, so nothing is read or redrawn there.
        If kx > 0 Then
            ' 描画前にＢｉｔｍａｐをクリア
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            ' PictureBox1のImgeプロパティに割り当てる
            PictureBox1.Image = PicImage
            ' Imageオブジェクトを作成
            Dim g As Graphics = Graphics.FromImage(PictureBox1.Image)
            ' 背景色をクリア
            g.Clear(Color.White)

            ' グラフィックオブジェクトを参照
            DrawExecute2(g)

            ' オブジェクト破棄
            g.Dispose()
        End If
        Exit Sub
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' スライドショーの実行（手動モード、次スライド）

        Dim kx As Integer
        If Th2DCom.Nstep = 1 Then
            If Th2DCom.Ktime < Th2DCom.Ntime Then
                kx = 1
                Th2DCom.Ktime = Th2DCom.Ktime + 1
                CfileInp2(Th2DCom.Ktime, Th2DCom.Fy)
            End If
        Else
            ' Advances unless the display is already at the last step of the last cycle.
            If Th2DCom.Kcycle < Th2DCom.Ncycle Or Th2DCom.Kstep < Th2DCom.Nstep Then
                kx = 1
                ' From cycle 0 the next shown cycle is Idcycle, capped at Ncycle, and step
                ' numbering restarts at 1.
                If Th2DCom.Kcycle = 0 Then
                    Th2DCom.Kcycle = Th2DCom.Idcycle
                    If Th2DCom.Kcycle > Th2DCom.Ncycle Then Th2DCom.Kcycle = Th2DCom.Ncycle
                    Th2DCom.Kstep = 1
                Else
                    If Th2DCom.Kstep < Th2DCom.Nstep Then
                        Th2DCom.Kstep = Th2DCom.Kstep + 1
                    Else
                        ' Past the last step, jump Idcycle cycles ahead, capped so that the final
                        ' cycle is still shown. With Ncycle = 7 and Idcycle = 3, cycle 6 is
                        ' followed by cycle 7.
                        Th2DCom.Kcycle = Th2DCom.Kcycle + Th2DCom.Idcycle
                        If Th2DCom.Kcycle > Th2DCom.Ncycle Then Th2DCom.Kcycle = Th2DCom.Ncycle
                        Th2DCom.Kstep = 1
                    End If
                End If
                CfileInp3(Th2DCom.Kcycle, Th2DCom.Kstep, Th2DCom.Fy)
            End If
        End If

        If kx > 0 Then
            ' 描画前にＢｉｔｍａｐをクリア
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            ' PictureBox1のImgeプロパティに割り当てる
            PictureBox1.Image = PicImage
            ' Imageオブジェクトを作成
            Dim g As Graphics = Graphics.FromImage(PictureBox1.Image)
            ' 背景色をクリア
            g.Clear(Color.White)

            ' グラフィックオブジェクトを参照
            DrawExecute2(g)

            ' オブジェクト破棄
            g.Dispose()
        End If
        Exit Sub
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' 保存ファイル名の設定
        Dim Fcc As String
        Fcc = ""
        ' Th2DCom.FileName is given Fm and fills Fcc; ".jpg" is appended to offer it as the
        ' default name.
        Th2DCom.FileName(Th2DCom.Fm, Fcc)
        Fx = Fcc & ".jpg"
        ' Cleared before ShowDialog. Only SaveFileDialog1_FileOk sets it, so it is 1 afterwards
        ' only when the user confirmed a name.
        KfileOK = 0

        SaveFileDialog1.Filter = "Jpegファイル(*.jpg)|*.jpg"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fx
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True

        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fx = SaveFileDialog1.FileName
        Else
            MsgBox("保存ファイル設定が未実施です！", MsgBoxStyle.OkOnly, "ファイル設定エラー")
        End If
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' 作図のファイル出力(Jpegファイル）
        Dim Font As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim Brush_b As New SolidBrush(Color.Green)
        Dim i, j, k, l, m, n, Nstep_i As Integer
        Dim fb, fxb As String
        fb = ""
        fxb = ""

        ' 出力準備
        Dim ImageOut As New Bitmap(PictureBox1.Width, PictureBox1.Height)
        ' Frames are drawn into this off-screen bitmap of the box's size rather than into
        ' PictureBox1, and each frame is saved from it.
        Dim g As Graphics = Graphics.FromImage(ImageOut)

        If Fx = "" Then
            MsgBox("保存ファイルが設定されていませｎ！", MsgBoxStyle.OkOnly, "保存ファイルエラー")
            g.Dispose()
            ImageOut.Dispose()
            Exit Sub
        End If
        ' fb receives the base name that SfileName numbers for each frame.
        Th2DCom.FileName(Fx, fb)
        Fx = fb & ".jpg"
        ' k counts saved frames. Frame 0 is saved under the base name, and later frames get a
        ' four-digit suffix.
        k = 0 ' ファイル枚数の取得用

        TimeWait = Val(TextBox1.Text)
        Button1.Enabled = False
        Button1.Visible = False
        Label4.Visible = True
        Me.Refresh()
        g.DrawImage(ImageOut, 0, 0, ImageOut.Width, ImageOut.Height)

        Dim Fid As IO.StreamReader
        Fid = New IO.StreamReader(Th2DCom.Fy)
        ' Unlike the slideshow, the export always starts at block 0, so every stored block is
        ' written.
        m = 0
        If Th2DCom.Nstep = 1 Then
            For j = m To Th2DCom.Ntime
                CfileInp2SU(j, Fid)
                ' 描画実行
                g.Clear(Color.White)
                DrawExecute2(g)
                Application.DoEvents()

                ' ファイル名の取得
                SfileName(fb, fxb, i, k)
                ' SfileName returns i = -1 once 9999 frames are exceeded, which ends the export.
                If i < 0 Then GoTo M100
                Fx = fxb
                ' 出力実行
                ImageOut.Save(Fx, System.Drawing.Imaging.ImageFormat.Jpeg)
                k = k + 1
            Next
        Else
            For j = m To Th2DCom.Ncycle
                ' Same selection of shown cycles and steps as the slideshow, so the file numbering
                ' follows the slide order.
                If j Mod Th2DCom.Idcycle = 0 Or j = Th2DCom.Ncycle Then
                    If j = 0 Then
                        n = 0
                        Nstep_i = 0
                    Else
                        n = 1
                        Nstep_i = Th2DCom.Nstep
                    End If
                    For l = n To Nstep_i
                        CfileInp3SU(j, l, Fid)
                        ' 描画実行
                        g.Clear(Color.White)
                        DrawExecute2(g)
                        Application.DoEvents()

                        ' ファイル名の取得
                        SfileName(fb, fxb, i, k)
                        If i < 0 Then GoTo M100
                        Fx = fxb
                        ' 出力実行
                        ImageOut.Save(Fx, System.Drawing.Imaging.ImageFormat.Jpeg)
                        k = k + 1
                    Next
                End If
            Next
        End If
        Fid.Close()

        ' Restores the base name, so a second export numbers from the same base again.
        Fx = fb & ".jpg"
        Label4.Visible = False
        Button1.Enabled = True
        Button1.Visible = True
        MsgBox("スライドのファイル保存が終了しました！", MsgBoxStyle.OkOnly, "動作終了")

        ' オブジェクト破棄
        g.Dispose()
        ImageOut.Dispose()
M100:
        Exit Sub
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' 標準・全面表示の切換

        If Th2DCom.Kscreen = 0 Then
            ' Kscreen 0 fills the working area of the primary screen; 1 uses a fixed 912 by 595
            ' window with a 720 by 450 picture.
            Th2DCom.Kscreen = 1
        Else
            Th2DCom.Kscreen = 0
        End If
        ' Th2DCom.OptFileOut is called after each change of Kscreen or KcomSide made on this form.
        Th2DCom.OptFileOut()
        If Th2DCom.Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            ' The box leaves 176 pixels of the client width and 104 of its height for the other
            ' controls.
            PictureBox1.Size = New Size(ClientSize.Width - 176, ClientSize.Height - 104)
        Else
            Me.SetDesktopBounds(0, 0, 912, 595)
            Me.PictureBox1.Size = New Size(720, 450)
        End If

        ' The plot area and the bitmap both depend on the box size, so both are rebuilt before
        ' redrawing.
        DrawAreaSet()
        ' 描画前にＢｉｔｍａｐをクリア
        PicImage.Dispose()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        InitDrawExe()
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        ' 再描画
        InitDrawExe()
    End Sub
    ''' <summary>
    ''' Opens the result file afresh and loads the block for time index kset. It is used for single
    ''' jumps; the slideshow and the export keep one reader instead.
    ''' </summary>
    Private Sub CfileInp2(ByVal kset As Integer, ByVal fxx As String)
        ' 時間ケースのファイル内容の取り込み
        Dim Fid As IO.StreamReader
        Fid = New IO.StreamReader(fxx)
        CfileInp2SU(kset, Fid)
        Fid.Close()
    End Sub

    ''' <summary>
    ''' Reads lines until it finds a header whose first field is the time-mesh label and whose index
    ''' equals kset. A header carries the index and the time. It is followed by a caption line and
    ''' then Npoint lines, whose second field is the value of node 1 to Npoint. If no block matches,
    ''' ReadLine returns Nothing at the end of the stream and Split throws a NullReferenceException.
    ''' </summary>
    Private Sub CfileInp2SU(ByVal kset As Integer, ByVal sr As System.IO.StreamReader)
        ' 時間ケースのファイル内容の取り込み（ストリーム処理）

        Dim str_s, ts() As String
        Dim i, j As Integer
        Dim ts1 As Single

L010:
        str_s = sr.ReadLine
        ts = str_s.Split(","c)
        If ts(0) = "＜時間メッシュ番号、時間＞" Then
            ' Fields are converted by implicit string conversion; the time reaches TimeAnal only
            ' for the matching block.
            j = ts(1)
            ts1 = ts(2)
            str_s = sr.ReadLine         ' 見出し行
            If j = kset Then
                TimeAnal = ts1
                For i = 1 To Th2DCom.Npoint
                    str_s = sr.ReadLine
                    ts = str_s.Split(","c)
                    Th2DCom.Tu(i) = ts(1)
                Next
            Else
                ' A block for another index is skipped by reading exactly Npoint value lines, so
                ' every block must hold Npoint lines after its caption line.
                For i = 1 To Th2DCom.Npoint
                    str_s = sr.ReadLine
                Next
                GoTo L010
            End If
        Else
            GoTo L010
        End If
    End Sub

    ''' <summary>
    ''' Opens the result file afresh and loads the block for cycle kcb and step ksb.
    ''' </summary>
    Private Sub CfileInp3(ByVal kcb As Integer, ByVal ksb As Integer, ByVal fxx As String)
        ' サイクルケースのファイル内容の取り込み
        Dim Fid As IO.StreamReader
        Fid = New IO.StreamReader(fxx)
        CfileInp3SU(kcb, ksb, Fid)
        Fid.Close()
    End Sub

    ''' <summary>
    ''' Works like CfileInp2SU, but for headers carrying a cycle, a step and a time.
    ''' </summary>
    Private Sub CfileInp3SU(ByVal kcb As Integer, ByVal ksb As Integer, ByVal sr As System.IO.StreamReader)
        ' サイクルケースのファイル内容の取り込み（ストリーム処理）

        Dim str_s, ts() As String
        Dim i, j, k As Integer
        Dim ts1 As Single

L010:
        str_s = sr.ReadLine
        ts = str_s.Split(","c)
        If ts(0) = "＜サイクル番号、ステップ番号、時間＞" Then
            j = ts(1)
            k = ts(2)
            ts1 = ts(3)
            str_s = sr.ReadLine         ' 見出し行
            ' A block matches only when both cycle and step agree; the match also records them in
            ' Th2DCom.Kcycle and Kstep.
            If j = kcb And k = ksb Then
                Th2DCom.Kcycle = kcb
                Th2DCom.Kstep = ksb
                TimeAnal = ts1
                For i = 1 To Th2DCom.Npoint
                    str_s = sr.ReadLine
                    ts = str_s.Split(","c)
                    Th2DCom.Tu(i) = ts(1)
                Next
            Else
                For i = 1 To Th2DCom.Npoint
                    str_s = sr.ReadLine
                Next
                GoTo L010
            End If
        Else
            GoTo L010
        End If
    End Sub

    ''' <summary>
    ''' Maps a colour index from 0 to 511 onto four ranges of 128: dark to bright blue, blue to
    ''' green, green to yellow, and yellow to red. For kdiv = 300, m = 2 and k = 44, giving RGB (88,
    ''' 255, 0). An index outside 0 to 511 matches no case and leaves colorx unchanged.
    ''' </summary>
    Private Sub ColorSet(ByVal kdiv As Integer, ByRef colorx As System.Drawing.Color)
        Dim k, m As Integer

        m = Int(kdiv / 128)
        Select Case m
            Case 0
                ' The Double arguments are converted to Integer by rounding; kdiv = 127 gives
                ' about (0, 95, 254).
                colorx = Color.FromArgb(0, 0.75 * kdiv, 127 + kdiv)
            Case 1
                k = kdiv - 128
                colorx = Color.FromArgb(0, 93 + 1.25 * k, 255 - 2 * k)
            Case 2
                k = kdiv - 256
                colorx = Color.FromArgb(2 * k, 255, 0)
            Case 3
                k = kdiv - 384
                colorx = Color.FromArgb(255, 255 - 2 * k, 0)
        End Select
        Exit Sub
    End Sub

    ''' <summary>
    ''' Used when a level meets three sides, which happens when it passes through a vertex and also
    ''' crosses the opposite side, so two crossings coincide at that vertex. Reorders
    ''' Ksnum/Xside/Yside so the coincident pair sits in entries 1 and 2 and the lone crossing in
    ''' entry 3, the layout that CP3Treat and QuadRangle4 expect.
    ''' </summary>
    Private Sub CP3Prep()
        Dim l1, i, j, kc As Integer
        Dim Korder(3), Ksdumy(3) As Integer
        Dim xsdumy(3), ysdumy(3) As Single

        kc = 0
        ' Korder(1) and Korder(2) receive the first pair of crossings at the same point.
        For i = 1 To 2
            For j = i + 1 To 3
                If Xside(i) = Xside(j) And Yside(i) = Yside(j) Then
                    Korder(1) = i
                    Korder(2) = j
                    kc = 1
                    Exit For
                End If
            Next
            If kc > 0 Then Exit For
        Next

        ' The index left over becomes the third entry.
        For i = 1 To 3
            If i <> Korder(1) And i <> Korder(2) Then
                Korder(3) = i
                Exit For
            End If
        Next

        ' Copies are taken first because the permutation writes into the same arrays it reads
        ' from.
        For i = 1 To 3
            Ksdumy(i) = Ksnum(i)
            xsdumy(i) = Xside(i)
            ysdumy(i) = Yside(i)
        Next

        For i = 1 To 3
            l1 = Korder(i)
            Ksnum(i) = Ksdumy(l1)
            Xside(i) = xsdumy(l1)
            Yside(i) = ysdumy(l1)
        Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Handles a level through vertex kc that also crosses the opposite side at Xside(3). It fills
    ''' the part of the triangle below the level, the triangle kc, Xside(3), kx, where kx is a
    ''' vertex below the level. When kind is 0 or filling is off, it draws the segment instead. It
    ''' then keeps the two crossings that bound the part above, in side order, to serve as the
    ''' previous level.
    ''' </summary>
    Private Sub CP3Treat(ByRef gr As Graphics, ByVal idiv As Integer, ByVal colorx As System.Drawing.Color, ByVal kind As Integer)
        Dim i, j, kc, ns, ks1, ks2, kss, kx As Integer
        Dim Pen_x As New System.Drawing.Pen(colorx)

        ks1 = Ksnum(1)
        ks2 = Ksnum(2)
        ' kc is the vertex shared by the sides of the two coincident crossings, which is the
        ' vertex lying on the level.
        CrossNode(ks1, ks2, kc)
        ' kx is the first other vertex below the level. Because the level crosses the opposite
        ' side, the remaining vertex lies above it.
        For i = 1 To 3
            If i <> kc Then
                If Zdumy(i) < Zstd(idiv) Then
                    kx = i
                    Exit For
                End If
            End If
        Next

        If kind > 0 And Th2DCom.Kcolorfill > 0 Then
            Th2DCom.Xdraw(1) = Xbuf(kc)
            Th2DCom.Xdraw(2) = Xside(3)
            Th2DCom.Xdraw(3) = Xbuf(kx)
            Th2DCom.Ydraw(1) = Ybuf(kc)
            Th2DCom.Ydraw(2) = Yside(3)
            Th2DCom.Ydraw(3) = Ybuf(kx)
            Th2DCom.PaintExe(gr, 3, colorx, 0)
        Else
            gr.DrawLine(Pen_x, Xbuf(kc), Ybuf(kc), Xside(3), Yside(3))
        End If

        ' kss is the side joining kc and kx. Example: with vertex values 10, 20 and 30 at level
        ' 20, sides 1 and 2 meet at vertex 2 and side 3 is crossed at its midpoint. That gives kc
        ' = 2, kx = 1 and kss = 1, so the crossings on sides 2 and 3 remain.
        SideNumber(kc, kx, kss)

        If Ksnum(1) = kss Then
            ns = 1
        Else
            ns = 2
        End If

        ' Drops the crossing on side kss, because that side borders the part already filled.
        Select Case ns
            Case 1
                For i = 1 To 2
                    Ksnum(i) = Ksnum(i + 1)
                    Xside(i) = Xside(i + 1)
                    Yside(i) = Yside(i + 1)
                Next
            Case 2
                Ksnum(2) = Ksnum(3)
                Xside(2) = Xside(3)
                Yside(2) = Yside(3)
        End Select

        ' 格納順の変更
        If Ksnum(1) > Ksnum(2) Then SideChange(1, 2)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns in kc the vertex shared by sides ks1 and ks2. It finds the remaining side j and
    ''' takes the vertex opposite it; for sides 1 and 2, j = 3 and kc = 2. The arguments must be two
    ''' different side numbers from 1 to 3.
    ''' </summary>
    Private Sub CrossNode(ByVal ks1 As Integer, ByVal ks2 As Integer, ByRef kc As Integer)
        Dim i, j As Integer
        For i = 1 To 3
            If i <> ks1 And i <> ks2 Then
                j = i
                Exit For
            End If
        Next
        Select Case j
            Case 1
                kc = 3
            Case 2
                kc = 1
            Case 3
                kc = 2
        End Select
    End Sub

    ''' <summary>
    ''' Finds which levels a triangle spanning zmin to zmax needs. kstart = -1 when the span lies
    ''' wholly below the lowest level or above the highest. Otherwise kstart is the highest level at
    ''' or below zmin (0 if zmin is below the lowest level), and kend is the highest level at or
    ''' below zmax. With levels 0, 10, 20 and 30, zmin = 12 and zmax = 27 give kstart = 1 and kend =
    ''' 2.
    ''' </summary>
    Private Sub DivSet(ByRef kstart As Integer, ByRef kend As Integer, ByVal ndiv As Integer, ByVal zmax As Single, ByVal zmin As Single)
        Dim i, j As Integer

        If zmax < Zstd(0) Then
            kstart = -1
            Exit Sub
        End If

        If zmin > Zstd(ndiv) Then
            kstart = -1
            Exit Sub
        End If

        ' Level kstart usually lies under zmin and does not cross the triangle; it marks the band
        ' the triangle starts in.
        If zmin < Zstd(0) Then
            kstart = 0
        Else
            j = 0
            For i = 1 To ndiv
                If zmin < Zstd(i) Then
                    kstart = i - 1
                    j = 1
                    Exit For
                End If
            Next
            ' Reached only when zmin equals the top level exactly.
            If j = 0 Then kstart = ndiv
        End If

        ' kend is left unchanged only if no level is at or below zmax, which the earlier exits
        ' rule out.
        If zmax >= Zstd(ndiv) Then
            kend = ndiv
            Exit Sub
        End If

        For i = ndiv - 1 To 0 Step -1
            If zmax >= Zstd(i) Then
                kend = i
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Plot area in box pixels: 40-pixel margins on the left, top and bottom, and 160 on the right
    ''' for the legend that IsoDraw places from Xupper + 45.
    ''' </summary>
    Private Sub DrawAreaSet()
        Th2DCom.Xlower = 40
        Th2DCom.Xupper = PictureBox1.Width - 160
        Th2DCom.Ylower = 40
        Th2DCom.Yupper = PictureBox1.Height - 40
    End Sub

    ''' <summary>
    ''' Full drawing for the interactive view: centre line, axis range, title line, scale, bands or
    ''' contours, and outlines.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As Graphics)
        ' 描画の実行、ステータスは
        ' Th2DCom.KE1, Th2DCom.KE2, Th2DCom.Kside などの値よる（大域変数）

        Dim font_t As New System.Drawing.Font("ＭＳ ゴシック", 10, FontStyle.Bold)
        Dim font_brush As System.Drawing.Brush = New SolidBrush(Color.Black)
        Dim s1, s2, s3 As String
        Dim k, kax As Integer
        Dim dpix, dpiy As Single
        Dim WidthG, HeightG, xmaxx, xminx, ymaxx, yminx, zmaxx, zminx As Single

        ' グラフィックオブジェクトから解像度とスクリーンサイズを取得
        dpix = gr.DpiX
        dpiy = gr.DpiY
        WidthG = Th2DCom.Xupper - Th2DCom.Xlower
        HeightG = Th2DCom.Yupper - Th2DCom.Ylower
        ' KspecR is -1 after a zoom, which leaves out the centre line below.
        kax = KspecR

        If Th2DCom.Ntype = 4 And kax >= 0 Then
            ' 軸対象の場合の枠線作画
            Th2DCom.CenterLine(gr, Th2DCom.Kaxis)
        End If

        ' While a drag is active (KmouseDrag not 0), the title and scale are skipped, so a redraw
        ' made during MouseUp shows only bands and outlines.
        If KmouseDrag = 0 Then
            ' 各種計算値の取得
            Th2DCom.AxisCheck(kax, Th2DCom.KE1, Th2DCom.KE2, 1.2, Th2DCom.XaxisMin, xmaxx, Th2DCom.YaxisMin, ymaxx)

            ' タイトルと時刻の表示
            If Th2DCom.Nstep = 1 Then
                s1 = ""
            Else
                s2 = "サイクル番号＝" + Str(Th2DCom.Kcycle)
                s1 = s2 + "、   ステップ番号＝" + Str(Th2DCom.Kstep)
            End If
            s2 = s1 + "    時間＝" + Str(TimeAnal)
            ' The temperature range in the title covers only nodes of elements KE1 to KE2 marked
            ' in KdrawElem.
            RangeCalc(Th2DCom.KE1, Th2DCom.KE2, zmaxx, zminx)
            s1 = "作画範囲の温度＝" + Str(zminx) + "～" + Str(zmaxx)
            s3 = s1 + "    " + s2
            gr.DrawString(s3, font_t, font_brush, 10, 10)

            ' 軸線等の作画
            Th2DCom.DrawScale(Th2DCom.Kaxis, dpix, dpiy, WidthG, HeightG, Th2DCom.XaxisMin, xmaxx, Th2DCom.YaxisMin, ymaxx)
        End If

        ' 等高線を描く
        IsoDraw(gr, Th2DCom.KE1, Th2DCom.KE2, Th2DCom.NDisp, Th2DCom.VdispMin, Th2DCom.VdispMax)

        ' 要素辺アウトラインの作画
        If Th2DCom.KcomSide = 0 Then
            Th2DCom.OutlineDraw(gr, Th2DCom.KE1, Th2DCom.KE2)
        Else
            ElemSideDraw(gr, Th2DCom.KE1, Th2DCom.KE2)
        End If
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Slide version of DrawExecute: title line, bands and outlines only, drawn with the axis and
    ''' scale values Th2DCom already holds.
    ''' </summary>
    Private Sub DrawExecute2(ByRef gr As Graphics)
        ' 描画の実行、ステータスは
        ' Th2DCom.KE1, Th2DCom.KE2, Th2DCom.Kside などの値よる（大域変数）

        Dim font_t As New System.Drawing.Font("ＭＳ ゴシック", 10, FontStyle.Bold)
        Dim font_brush As System.Drawing.Brush = New SolidBrush(Color.Black)
        Dim s1, s2, s3 As String
        Dim zmaxx, zminx As Single

        ' タイトルと時刻の表示
        If Th2DCom.Nstep = 1 Then
            s1 = ""
        Else
            s2 = "サイクル番号＝" + Str(Th2DCom.Kcycle)
            s1 = s2 + "、   ステップ番号＝" + Str(Th2DCom.Kstep)
        End If
        s2 = s1 + "    時間＝" + Str(TimeAnal)
        RangeCalc(Th2DCom.KE1, Th2DCom.KE2, zmaxx, zminx)
        s1 = "作画範囲の温度＝" + Str(zminx) + "～" + Str(zmaxx)
        s3 = s1 + "    " + s2
        gr.DrawString(s3, font_t, font_brush, 10, 10)

        ' 等高線を描く
        IsoDraw(gr, Th2DCom.KE1, Th2DCom.KE2, Th2DCom.NDisp, Th2DCom.VdispMin, Th2DCom.VdispMax)

        ' 要素辺アウトラインの作画
        If Th2DCom.KcomSide = 0 Then
            Th2DCom.OutlineDraw(gr, Th2DCom.KE1, Th2DCom.KE2)
        Else
            ElemSideDraw(gr, Th2DCom.KE1, Th2DCom.KE2)
        End If
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Draws the drag rectangle from corners 1 and 2 of Xmouse/Ymouse with
    ''' ControlPaint.DrawReversibleFrame. That call takes screen coordinates and inverts pixels, so
    ''' a second call with the same corners erases the frame. MouseMove relies on this to remove the
    ''' old frame before drawing the new one.
    ''' </summary>
    Private Sub DrawFocusRect2()
        Dim ptMin, ptMax As System.Drawing.Point
        Dim ptTL As System.Drawing.Rectangle

        'ドラッグされた点を座標点に変換
        If Th2DCom.Xmouse(1) <= Th2DCom.Xmouse(2) Then
            ptMin.X = Th2DCom.Xmouse(1)
            ptMax.X = Th2DCom.Xmouse(2)
        Else
            ptMin.X = Th2DCom.Xmouse(2)
            ptMax.X = Th2DCom.Xmouse(1)
        End If
        If Th2DCom.Ymouse(1) <= Th2DCom.Ymouse(2) Then
            ptMin.Y = Th2DCom.Ymouse(1)
            ptMax.Y = Th2DCom.Ymouse(2)
        Else
            ptMin.Y = Th2DCom.Ymouse(2)
            ptMax.Y = Th2DCom.Ymouse(1)
        End If
        'オブジェクト内座標形式から画面上の座標形式へ変換
        ptMin = Me.PictureBox1.PointToScreen(ptMin)
        ' Both corners are converted separately, so the size is measured in screen pixels.
        ptMax = Me.PictureBox1.PointToScreen(ptMax)

        ptTL.X = ptMin.X
        ptTL.Y = ptMin.Y
        ptTL.Width = ptMax.X - ptMin.X
        ptTL.Height = ptMax.Y - ptMin.Y

        Call System.Windows.Forms.ControlPaint.DrawReversibleFrame(ptTL, Color.DarkGray, FrameStyle.Dashed)
    End Sub

    ''' <summary>
    ''' Draws one triangle with vertices in Xbuf/Ybuf and values in Zdumy, for levels kstart to kend
    ''' from DivSet. With filling on, the band between levels k-1 and k gets colour Kstd(k),
    ''' matching the legend; with filling off, each level's segment is drawn in its colour. Parts
    ''' below Zstd(0) or above Zstd(ndiv) are not filled.
    ''' </summary>
    Private Sub ElemDraw(ByRef gr As Graphics, ByVal kstart As Integer, ByVal kend As Integer, ByVal ndiv As Integer, ByVal zmax As Single, ByVal zmin As Single)
        Dim colorx As System.Drawing.Color

        Dim i, j, n, n1, n2, kb, kc, k1, k2, ns, kd, ke, kst1, kst2, kend1, ks1, ks2 As Integer
        Dim zz, zs1, zs2, zs3, zn As Single

        ' kst1 = 1 when the triangle dips below the lowest level; the part under the first
        ' crossing is then not filled.
        If zmin < Zstd(0) Then
            kst1 = 1
        Else
            kst1 = 0
        End If

        ' kend1 = 1 when the triangle rises above the top level; the part above the last crossing
        ' is then not filled.
        If zmax > Zstd(ndiv) Then
            kend1 = 1
        Else
            kend1 = 0
        End If

        ' ks2 serves here as a flag for a flat triangle, one whose three values are equal. No
        ' level crosses its sides then.
        ks2 = 1
        For i = 1 To 2
            For j = i + 1 To 3
                If Zdumy(i) <> Zdumy(j) Then
                    ks2 = 0
                    Exit For
                End If
            Next
            If ks2 = 0 Then Exit For
        Next

        ' A flat triangle is drawn whole. If it lies exactly on Zstd(kstart), it takes that
        ' level's colour; otherwise, with filling, it takes the colour of the band above. A value
        ' of 15 with levels 0, 10 and 20 gives kstart = 1 and colour Kstd(2).
        If ks2 > 0 Then
            If Zdumy(1) = Zstd(kstart) Then
                ns = 1
            Else
                ns = 0
            End If
            If Th2DCom.Kcolorfill = 0 Or ns > 0 Then
                n2 = kstart
            Else
                If kstart < ndiv Then
                    n2 = kstart + 1
                Else
                    n2 = ndiv
                End If
            End If
            If Th2DCom.Kcolorfill > 0 Or ns > 0 Then
                ColorSet(Kstd(n2), colorx)
                TriAngleE(gr, colorx)
            End If
        Else
            ' kb stays 0 until some level has crossed the triangle. After that, kc holds how many
            ' crossings the previous level kept (1 or 2), and Xsideb/Ysideb hold them.
            kb = 0
            For kd = kstart To kend
                ColorSet(Kstd(kd), colorx)
                Dim Pen_x As New System.Drawing.Pen(colorx)
                n1 = 0
                ' Side i joins vertex i to vertex j, with 3 wrapping to 1. The level crosses when
                ' the product of level minus each end value is 0 or less, which includes touching
                ' an end.
                For i = 1 To 3
                    If i < 3 Then
                        j = i + 1
                    Else
                        j = 1
                    End If
                    If Zdumy(i) <> Zdumy(j) Then
                        zs1 = Zstd(kd) - Zdumy(i)
                        zs2 = Zstd(kd) - Zdumy(j)
                        If zs1 * zs2 <= 0 Then
                            n1 = n1 + 1
                            Ksnum(n1) = i
                            zs3 = Math.Abs(Zdumy(i) - Zdumy(j))
                            ' zz is the fraction along the side from vertex i; values 10 and 30 at
                            ' level 15 give zz = 5 / 20 = 0.25. Snapping to exactly 0 or 1 within
                            ' 0.0001 makes a crossing at a vertex equal that vertex's coordinates,
                            ' which later equality tests against Xbuf rely on.
                            zz = Math.Abs(zs1 / zs3)
                            If zz < 0.0001 Then
                                zz = 0
                            Else
                                If Math.Abs(zz - 1) < 0.0001 Then zz = 1
                            End If
                            zn = 1 - zz
                            Xside(n1) = zn * Xbuf(i) + zz * Xbuf(j)
                            Yside(n1) = zn * Ybuf(i) + zz * Ybuf(j)
                        End If
                    End If
                Next

                If n1 > 0 Then
                    ' ３点を含む場合の処理
                    Select Case n1
                        Case 2
                            ' Two crossings at one point mean the level only touches a vertex, so
                            ' it is treated as a single crossing.
                            If Xside(1) = Xside(2) And Yside(1) = Yside(2) Then n1 = 1
                        ' Three crossings mean the level passes through a vertex and across the
                        ' opposite side.
                        Case 3
                            CP3Prep()
                    End Select

                    ' At the first crossing level, the part of the triangle below it is filled in
                    ' this level's colour.
                    If kb = 0 Then
                        Select Case n1
                            Case 1
                                ' A zero-length line marks the touched vertex.
                                gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(1), Yside(1))
                                If Th2DCom.Kcolorfill > 0 Then
                                    ' If the touched vertex is the highest, the whole triangle
                                    ' lies below this level and is filled in its colour.
                                    ZvalueCheck(ns)
                                    If ns > 0 Then TriAngleE(gr, colorx)
                                End If
                            Case 2
                                If kst1 > 0 Then
                                    gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(2), Yside(2))
                                Else
                                    ' k2 is the vertex shared by the two crossed sides. If it is
                                    ' above the level, the part below is the quadrangle through
                                    ' the other two vertices; otherwise it is the small triangle
                                    ' at k2.
                                    ks1 = Ksnum(1)
                                    ks2 = Ksnum(2)
                                    CrossNode(ks1, ks2, k2)
                                    If Zdumy(k2) > Zstd(kd) Then
                                        QuadRangle2(gr, ks1, ks2, k2, colorx)
                                    Else
                                        TriAngle(gr, k2, colorx)
                                    End If
                                End If
                            Case 3
                                ' n = 0 makes CP3Treat draw a line only, because the region below
                                ' would reach under the lowest level.
                                If kst1 > 0 Then
                                    n = 0
                                Else
                                    n = 1
                                End If
                                CP3Treat(gr, kd, colorx, n)
                                ' CP3Treat and QuadRangle4 both leave two crossings in entries 1
                                ' and 2. n1 therefore becomes 2 for the bookkeeping below, and kc
                                ' never reaches 3.
                                n1 = 2
                        End Select
                    Else
                        ' For later levels, the band between the previous crossings and this
                        ' level's crossings is filled, and its shape depends on how many crossings
                        ' each level has.
                        Select Case kc
                            Case 1
                                Select Case n1
                                    Case 1
                                        gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(1), Yside(1))
                                        If Th2DCom.Kcolorfill > 0 Then TriAngleE(gr, colorx)
                                    Case 2
                                        For i = 1 To 3
                                            ' k1 is the vertex the previous level touched. If it
                                            ' is also the vertex shared by this level's crossed
                                            ' sides, the band is a triangle; otherwise it is a
                                            ' quadrangle.
                                            If Xsideb(1) = Xbuf(i) And Ysideb(1) = Ybuf(i) Then
                                                k1 = i
                                                Exit For
                                            End If
                                        Next
                                        ks1 = Ksnum(1)
                                        ks2 = Ksnum(2)
                                        CrossNode(ks1, ks2, k2)
                                        If k1 = k2 Then
                                            TriAngle(gr, k2, colorx)
                                        Else
                                            QuadRangle2(gr, ks1, ks2, k2, colorx)
                                        End If
                                    Case 3
                                        CP3Treat(gr, kd, colorx, Th2DCom.Kcolorfill)
                                        n1 = 2
                                End Select
                            Case 2
                                Select Case n1
                                    Case 1
                                        ' k2 is the vertex this level touches. If it is the vertex
                                        ' shared by the previous level's sides, the band is a
                                        ' triangle on the previous crossings; otherwise it is a
                                        ' quadrangle through the far ends of those sides.
                                        For i = 1 To 3
                                            If Xside(1) = Xbuf(i) And Yside(1) = Ybuf(i) Then
                                                k2 = i
                                                Exit For
                                            End If
                                        Next
                                        ks1 = Ksnumb(1)
                                        ks2 = Ksnumb(2)
                                        CrossNode(ks1, ks2, k1)
                                        If k2 = k1 Then
                                            TriAngle2(gr, k2, colorx)
                                        Else
                                            QuadRangle3(gr, ks1, ks2, k1, colorx)
                                        End If
                                    Case 2
                                        ' When both levels cross the same two sides, the band is a
                                        ' quadrangle. When they share one side, it is a pentagon
                                        ' that takes in the vertex between the two other sides.
                                        If Ksnum(1) = Ksnumb(1) And Ksnum(2) = Ksnumb(2) Then
                                            QuadRangle(gr, colorx)
                                        Else
                                            Pentagon(gr, colorx)
                                        End If
                                    Case 3
                                        QuadRangle4(gr, colorx)
                                        n1 = 2
                                End Select
                        End Select
                    End If

                    ' After the last level, LastTreat fills the part above it in the next band's
                    ' colour, unless the triangle exceeds the top level.
                    If kd = kend And Th2DCom.Kcolorfill > 0 Then
                        If n1 > 0 And kend1 = 0 Then
                            If kd < ndiv Then
                                ' kc is reused here as a level index.
                                kc = kd + 1
                            Else
                                kc = ndiv
                            End If
                            ColorSet(Kstd(kc), colorx)
                            LastTreat(gr, n1, kd, colorx)
                        End If
                    Else
                        ' Otherwise this level's crossings become the previous ones for the next
                        ' level.
                        kb = 1
                        For i = 1 To n1
                            Ksnumb(i) = Ksnum(i)
                            Xsideb(i) = Xside(i)
                            Ysideb(i) = Yside(i)
                        Next
                        kc = n1
                    End If
                Else
                    ' With no crossing and only one level, the triangle lies inside a single band
                    ' and is filled whole in the colour of the band above kstart.
                    If kstart = kend And Th2DCom.Kcolorfill > 0 Then
                        If kstart < ndiv Then
                            k1 = kstart + 1
                        Else
                            k1 = ndiv
                        End If
                        ColorSet(Kstd(k1), colorx)
                        Th2DCom.Xdraw(1) = Xbuf(1)
                        Th2DCom.Xdraw(2) = Xbuf(2)
                        Th2DCom.Xdraw(3) = Xbuf(3)
                        Th2DCom.Ydraw(1) = Ybuf(1)
                        Th2DCom.Ydraw(2) = Ybuf(2)
                        Th2DCom.Ydraw(3) = Ybuf(3)
                        Th2DCom.PaintExe(gr, 3, colorx, 0)
                    End If
                End If

                Pen_x.Dispose()
            Next
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Draws the outline of each marked element as a closed polygon through its eight nodes in
    ''' order, passing through the midside nodes.
    ''' </summary>
    Private Sub ElemSideDraw(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer)
        Dim i, j, n, ks As Integer
        Dim kx1, kx2 As Integer
        Dim x1, y1, x2, y2 As Single

        For i = k1 To k2
            If Th2DCom.KdrawElem(i) > 0 Then
                ' Starting from node 8 makes the last segment, from node 8 to node 8, close
                ' nothing extra; the first segment runs from node 8 to node 1.
                kx2 = Th2DCom.NNelem(i, 8)
                x1 = Th2DCom.X(kx2)
                y1 = Th2DCom.Y(kx2)
                Th2DCom.XYCalc2(Th2DCom.Kaxis, x1, y1)
                For j = 1 To 8
                    kx1 = Th2DCom.NNelem(i, j)
                    x2 = Th2DCom.X(kx1)
                    y2 = Th2DCom.Y(kx1)
                    Th2DCom.XYCalc2(Th2DCom.Kaxis, x2, y2)
                    gr.DrawLine(System.Drawing.Pens.Black, x1, y1, x2, y2)
                    x1 = x2
                    y1 = y2
                Next
            End If
        Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Draws the full view into PicImage through DrawExecute. The caller must already have created
    ''' PicImage at the current box size.
    ''' </summary>
    Private Sub InitDrawExe()

        ' PictureBox1のImgeプロパティにセット
        PictureBox1.Image = PicImage

        Dim gr As Graphics
        gr = System.Drawing.Graphics.FromImage(PictureBox1.Image)

        ' 領域のクリア
        gr.Clear(Color.White)

        ' 描画実行
        DrawExecute(gr)
        ' From now on ResizeEnd may rebuild the bitmap.
        InitFlag = 1

        ' オブジェクト破棄
        gr.Dispose()

        Application.DoEvents()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds the level table and the legend, then contours every marked element from k1 to k2.
    ''' Each 8-node element is split around a centre point into eight triangles: four corner
    ''' triangles (nodes 1-2-8, 2-3-4, 4-5-6 and 6-7-8) and four inner ones joining consecutive
    ''' midside nodes to the centre. Each triangle gets its level range from DivSet and its screen
    ''' vertices from XYCalc2, and then goes to ElemDraw.
    ''' </summary>
    Private Sub IsoDraw(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal ndiv As Integer, ByVal z1 As Single, ByVal z2 As Single)
        ' 等高線の作画
        ' 入力要素は k1～k2, ndiv 分割線

        Dim s1 As String
        Dim font_t As New System.Drawing.Font("ＭＳ ゴシック", 10, FontStyle.Bold)
        Dim i, j, k, kk1, kk2, n1, n2 As Integer
        Dim y, yy, yyy, zu, zl, ddy, yband, ytop, ybot, ytail, yfont, yf, n, zz As Single
        Dim xp, xl, xr, xlt, xt, yt As Single
        Dim sums, zmax, zmin As Single
        Dim ColorY As System.Drawing.Color

        ' Levels are spaced evenly from z1 to z2, and ndiv must be positive.
        ddy = z2 - z1
        yy = ddy / ndiv

        xlt = Th2DCom.Xupper + 45
        xl = xlt + 40
        xr = xl + 5
        ytop = Th2DCom.Ylower - 5
        ybot = yy
        ' Each legend band is 20 pixels tall, or 1 pixel when there are more than 20 bands. yyy
        ' starts at the bottom and moves up one band per level.
        yband = 20
        If ndiv > 20 Then yband = 1
        yfont = 4
        yyy = ytop + yband * ndiv
        ytail = 0

        ' Level i is z1 + (z2 - z1) * i / ndiv; the last level is set to z2 exactly so rounding
        ' cannot leave the top short.
        For i = 0 To ndiv
            If i < ndiv Then
                zz = z1 + ddy * i / ndiv
            Else
                zz = z2
            End If
            Zstd(i) = zz
            ' Rounded on assignment; ndiv = 10 gives 0, 51, 102, 153 and so on up to 511.
            Kstd(i) = 511 * i / ndiv
            ColorSet(Kstd(i), ColorY)
            Dim Pen_y As New System.Drawing.Pen(ColorY)
            If i = 0 Then
                gr.DrawLine(Pen_y, xlt, yyy, xl, yyy)
            Else
                yyy = yyy - yband
                ' Legend band i spans from this level's y up from the previous level's y (ytail),
                ' in level i's colour. That is the colour ElemDraw gives the band just below level
                ' i.
                If Th2DCom.Kcolorfill > 0 Then
                    Th2DCom.Xdraw(1) = xlt
                    Th2DCom.Xdraw(2) = xl
                    Th2DCom.Xdraw(3) = xl
                    Th2DCom.Xdraw(4) = xlt
                    Th2DCom.Ydraw(1) = yyy
                    Th2DCom.Ydraw(2) = yyy
                    Th2DCom.Ydraw(3) = ytail
                    Th2DCom.Ydraw(4) = ytail
                    Th2DCom.PaintExe(gr, 4, ColorY, 0)
                Else
                    gr.DrawLine(Pen_y, xlt, yyy, xl, yyy)
                End If
            End If

            ' With more than 20 levels, only levels 0, 64, 128, 192 and 256 are labelled.
            If ndiv < 21 Or i = 0 Or i = 64 Or i = 128 Or i = 192 Or i = 256 Then
                s1 = Str(zz)
                yf = yyy - yfont
                gr.DrawString(s1, font_t, Brushes.Black, xr, yf)
            End If
            ytail = yyy
        Next

        ' 坐標の計算
        For k = k1 To k2
            ' Unmarked elements, such as those left out by a zoom, are skipped.
            If Th2DCom.KdrawElem(k) > 0 Then
                xp = 0
                y = 0
                zu = 0
                ' Centre value of the 8-node serendipity element: -1/4 of each corner node (odd j)
                ' plus 1/2 of each midside node. Equal nodal values of 10 give -10 + 20 = 10. The
                ' same weights give the centre's coordinates.
                For j = 1 To 8
                    If j Mod 2 > 0 Then
                        n = -0.25
                    Else
                        n = 0.5
                    End If
                    kk1 = Th2DCom.NNelem(k, j)
                    xp = xp + n * Th2DCom.X(kk1)
                    y = y + n * Th2DCom.Y(kk1)
                    zu = zu + n * Th2DCom.Tu(kk1)
                    ' zl and zmax track the smallest and largest nodal values of the element.
                    If j = 1 Then
                        zl = Th2DCom.Tu(kk1)
                        zmax = zl
                    Else
                        If Th2DCom.Tu(kk1) < zl Then
                            zl = Th2DCom.Tu(kk1)
                        Else
                            If Th2DCom.Tu(kk1) > zmax Then
                                zmax = Th2DCom.Tu(kk1)
                            End If
                        End If
                    End If
                Next
                ' The centre is stored in slot 0 of X, Y and Tu, which Knum(3) = 0 selects for the
                ' four inner triangles.
                Th2DCom.X(0) = xp
                Th2DCom.Y(0) = y
                ' The centre value is clamped into the nodal range, so the interpolation cannot
                ' add levels that no node reaches.
                If zu < zl Then
                    zu = zl
                Else
                    If zu > zmax Then zu = zmax
                End If
                Th2DCom.Tu(0) = zu
                ' Cases 1 to 4 cut off the corners; cases 5 to 8 join consecutive midside nodes to
                ' the centre.
                For j = 1 To 8
                    Select Case j
                        Case 1
                            Knum(1) = Th2DCom.NNelem(k, 1)
                            Knum(2) = Th2DCom.NNelem(k, 2)
                            Knum(3) = Th2DCom.NNelem(k, 8)
                        Case 2
                            Knum(1) = Th2DCom.NNelem(k, 2)
                            Knum(2) = Th2DCom.NNelem(k, 3)
                            Knum(3) = Th2DCom.NNelem(k, 4)
                        Case 3
                            Knum(1) = Th2DCom.NNelem(k, 4)
                            Knum(2) = Th2DCom.NNelem(k, 5)
                            Knum(3) = Th2DCom.NNelem(k, 6)
                        Case 4
                            Knum(1) = Th2DCom.NNelem(k, 6)
                            Knum(2) = Th2DCom.NNelem(k, 7)
                            Knum(3) = Th2DCom.NNelem(k, 8)
                        Case 5
                            Knum(1) = Th2DCom.NNelem(k, 8)
                            Knum(2) = Th2DCom.NNelem(k, 2)
                            Knum(3) = 0
                        Case 6
                            Knum(1) = Th2DCom.NNelem(k, 2)
                            Knum(2) = Th2DCom.NNelem(k, 4)
                            Knum(3) = 0
                        Case 7
                            Knum(1) = Th2DCom.NNelem(k, 4)
                            Knum(2) = Th2DCom.NNelem(k, 6)
                            Knum(3) = 0
                        Case 8
                            Knum(1) = Th2DCom.NNelem(k, 6)
                            Knum(2) = Th2DCom.NNelem(k, 8)
                            Knum(3) = 0
                    End Select
                    TriAngleSet()
                    ' zmax and zmin are reused here for the triangle's own range.
                    LimitValue(zmax, zmin)
                    DivSet(kk1, kk2, ndiv, zmax, zmin)
                    ' kk1 = -1 means the triangle lies wholly outside the level range and is not
                    ' drawn.
                    If kk1 >= 0 Then
                        For i = 1 To 3
                            xt = Xdumy(i)
                            yt = Ydumy(i)
                            Th2DCom.XYCalc2(Th2DCom.Kaxis, xt, yt)
                            Xbuf(i) = xt
                            Ybuf(i) = yt
                        Next
                        ElemDraw(gr, kk1, kk2, ndiv, zmax, zmin)
                    End If
                Next
            End If
        Next
        Application.DoEvents()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Fills the part of the triangle above the last level idiv, using that level's crossings. k
    ''' counts the vertices above the level, and k1 and k2 are the first two. With one crossing
    ''' point (ic = 1), the part is the triangle from the touched vertex to the two higher vertices.
    ''' With two crossings, it is a triangle when one vertex is above and a quadrangle when two are.
    ''' </summary>
    Private Sub LastTreat(ByRef gr As Graphics, ByVal ic As Integer, ByVal idiv As Integer, ByVal colorx As System.Drawing.Color)
        ' 最後の三角形のレベル分画
        Dim i, k, k1, k2, kc, ks As Integer

        k = 0
        For i = 1 To 3
            If Zdumy(i) > Zstd(idiv) Then
                k = k + 1
                If k = 1 Then
                    k1 = i
                Else
                    k2 = i
                End If
            End If
        Next

        If ic = 1 Then
            If k > 0 Then
                Th2DCom.Xdraw(1) = Xside(1)
                Th2DCom.Xdraw(2) = Xbuf(k1)
                Th2DCom.Xdraw(3) = Xbuf(k2)
                Th2DCom.Ydraw(1) = Yside(1)
                Th2DCom.Ydraw(2) = Ybuf(k1)
                Th2DCom.Ydraw(3) = Ybuf(k2)
                Th2DCom.PaintExe(gr, 3, colorx, 0)
            End If
        Else
            Select Case k
                Case 1
                    Th2DCom.Xdraw(1) = Xside(1)
                    Th2DCom.Xdraw(2) = Xside(2)
                    Th2DCom.Xdraw(3) = Xbuf(k1)
                    Th2DCom.Ydraw(1) = Yside(1)
                    Th2DCom.Ydraw(2) = Yside(2)
                    Th2DCom.Ydraw(3) = Ybuf(k1)
                    Th2DCom.PaintExe(gr, 3, colorx, 0)
                Case 2
                    ks = Ksnum(1)
                    ' k1 must lie on the side of crossing 1, so that the quadrangle runs crossing
                    ' 1, crossing 2, k2, k1 without crossing itself; otherwise k1 and k2 are
                    ' swapped.
                    NodeCheck(ks, k1, kc)
                    If kc = 0 Then
                        i = k1
                        k1 = k2
                        k2 = i
                    End If
                    Th2DCom.Xdraw(1) = Xside(1)
                    Th2DCom.Xdraw(2) = Xside(2)
                    Th2DCom.Xdraw(3) = Xbuf(k2)
                    Th2DCom.Xdraw(4) = Xbuf(k1)
                    Th2DCom.Ydraw(1) = Yside(1)
                    Th2DCom.Ydraw(2) = Yside(2)
                    Th2DCom.Ydraw(3) = Ybuf(k2)
                    Th2DCom.Ydraw(4) = Ybuf(k1)
                    Th2DCom.PaintExe(gr, 4, colorx, 0)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Smallest and largest of the three vertex values in Zdumy.
    ''' </summary>
    Private Sub LimitValue(ByRef zmax As Single, ByRef zmin As Single)
        Dim i As Integer
        For i = 1 To 3
            If i = 1 Then
                zmin = Zdumy(1)
                zmax = Zdumy(1)
            Else
                If Zdumy(i) < zmin Then
                    zmin = Zdumy(i)
                Else
                    If Zdumy(i) > zmax Then zmax = Zdumy(i)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' kh = 1 when vertex kb is an end of side ksb, otherwise 0.
    ''' </summary>
    Private Sub NodeCheck(ByVal ksb As Integer, ByVal kb As Integer, ByRef kh As Integer)
        kh = 0
        Select Case ksb
            Case 1
                If kb = 1 Or kb = 2 Then kh = 1
            Case 2
                If kb = 2 Or kb = 3 Then kh = 1
            Case 3
                If kb = 3 Or kb = 1 Then kh = 1
        End Select
        Exit Sub
    End Sub

    ''' <summary>
    ''' For side 3 (vertex 3 to 1) and kc = 3, kx is 1; for side 1 and kc = 1, kx is 2.
    ''' </summary>
    Private Sub OtherNode(ByVal ksb As Integer, ByVal kc As Integer, ByRef kx As Integer)
        ' ksb:辺番号 , kc:基準節点番号,  kx:対抗接点番号(出力）

        Select Case ksb
            Case 1
                If kc = 1 Then
                    kx = 2
                Else
                    kx = 1
                End If
            Case 2
                If kc = 2 Then
                    kx = 3
                Else
                    kx = 2
                End If
            Case 3
                If kc = 3 Then
                    kx = 1
                Else
                    kx = 3
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Band between two levels that share one crossed side. k and m index the shared side in the
    ''' current and previous crossings, and l and n index the other sides. c is the vertex shared by
    ''' the shared side and the current other side, and kx is the far end of that other side, the
    ''' vertex lying inside the band. Without filling, only the current segment is drawn.
    ''' </summary>
    Private Sub Pentagon(ByRef gr As Graphics, ByVal colorx As System.Drawing.Color)
        Dim i, j, k, l, m, n, a, b, c, kx As Integer

        For i = 1 To 2
            For j = 1 To 2
                If Ksnum(i) = Ksnumb(j) Then
                    k = i
                    If k = 1 Then
                        l = 2
                    Else
                        l = 1
                    End If
                    m = j
                    If m = 1 Then
                        n = 2
                    Else
                        n = 1
                    End If
                End If
            Next
        Next

        ' The filled outline runs: current shared-side point, current other point, vertex kx,
        ' previous other point, previous shared-side point.
        a = Ksnum(k)
        b = Ksnum(l)
        CrossNode(a, b, c)
        OtherNode(b, c, kx)
        If Th2DCom.Kcolorfill > 0 Then
            Th2DCom.Xdraw(1) = Xside(k)
            Th2DCom.Xdraw(2) = Xside(l)
            Th2DCom.Xdraw(3) = Xbuf(kx)
            Th2DCom.Xdraw(4) = Xsideb(n)
            Th2DCom.Xdraw(5) = Xsideb(m)
            Th2DCom.Ydraw(1) = Yside(k)
            Th2DCom.Ydraw(2) = Yside(l)
            Th2DCom.Ydraw(3) = Ybuf(kx)
            Th2DCom.Ydraw(4) = Ysideb(n)
            Th2DCom.Ydraw(5) = Ysideb(m)
            Th2DCom.PaintExe(gr, 5, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xside(k), Yside(k), Xside(l), Yside(l))
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Both levels cross the same two sides. Entries are kept in side order, so Xside(i) and
    ''' Xsideb(i) lie on the same side and the outline does not cross itself.
    ''' </summary>
    Private Sub QuadRangle(ByRef gr As Graphics, ByVal colorx As System.Drawing.Color)
        ' 四角形の作画  Xside, Xsideb, Yside, Ysideb
        If Th2DCom.Kcolorfill > 0 Then
            Th2DCom.Xdraw(1) = Xside(1)
            Th2DCom.Xdraw(2) = Xside(2)
            Th2DCom.Xdraw(3) = Xsideb(2)
            Th2DCom.Xdraw(4) = Xsideb(1)
            Th2DCom.Ydraw(1) = Yside(1)
            Th2DCom.Ydraw(2) = Yside(2)
            Th2DCom.Ydraw(3) = Ysideb(2)
            Th2DCom.Ydraw(4) = Ysideb(1)
            Th2DCom.PaintExe(gr, 4, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(2), Yside(2))
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Quadrangle from this level's crossings to the far ends of the two crossed sides. kt1 and kt2
    ''' are the ends of sides ks1 and ks2 other than their shared vertex kc. The outline ends at
    ''' kt1, so its closing edge runs along side ks1 back to Xside(1).
    ''' </summary>
    Private Sub QuadRangle2(ByRef gr As Graphics, ByVal ks1 As Integer, ByVal ks2 As Integer, ByVal kc As Integer, ByVal colorx As System.Drawing.Color)
        ' 四角形の作画（Xbuf の値を使う）
        Dim kt1, kt2 As Integer

        If Th2DCom.Kcolorfill > 0 Then
            OtherNode(ks1, kc, kt1)
            OtherNode(ks2, kc, kt2)
            Th2DCom.Xdraw(1) = Xside(1)
            Th2DCom.Xdraw(2) = Xside(2)
            Th2DCom.Xdraw(3) = Xbuf(kt2)
            Th2DCom.Xdraw(4) = Xbuf(kt1)
            Th2DCom.Ydraw(1) = Yside(1)
            Th2DCom.Ydraw(2) = Yside(2)
            Th2DCom.Ydraw(3) = Ybuf(kt2)
            Th2DCom.Ydraw(4) = Ybuf(kt1)
            Th2DCom.PaintExe(gr, 4, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(2), Yside(2))
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Band between the previous crossings and a level that only touches a vertex away from kc. kt1
    ''' and kt2 are the ends of the previous sides away from their shared vertex kc. Without
    ''' filling, a point at Xside(1) is drawn.
    ''' </summary>
    Private Sub QuadRangle3(ByRef gr As Graphics, ByVal ks1 As Integer, ByVal ks2 As Integer, ByVal kc As Integer, ByVal colorx As System.Drawing.Color)
        Dim kt1, kt2 As Integer

        If Th2DCom.Kcolorfill > 0 Then
            OtherNode(ks1, kc, kt1)
            OtherNode(ks2, kc, kt2)
            Th2DCom.Xdraw(1) = Xbuf(kt1)
            Th2DCom.Xdraw(2) = Xbuf(kt2)
            Th2DCom.Xdraw(3) = Xsideb(2)
            Th2DCom.Xdraw(4) = Xsideb(1)
            Th2DCom.Ydraw(1) = Ybuf(kt1)
            Th2DCom.Ydraw(2) = Ybuf(kt2)
            Th2DCom.Ydraw(3) = Ysideb(2)
            Th2DCom.Ydraw(4) = Ysideb(1)
            Th2DCom.PaintExe(gr, 4, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(1), Yside(1))
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Band between the previous two crossings and a level that runs through a vertex and the
    ''' opposite edge. The previous points are ordered so that the one on Ksnum(3)'s edge follows
    ''' Xside(3). Afterwards the one of the first two entries on the previous line's other edge
    ''' (Ksnumb(k2)) is removed and the order restored, leaving two crossings for the next level.
    ''' </summary>
    Private Sub QuadRangle4(ByRef gr As Graphics, ByVal colorx As System.Drawing.Color)
        Dim i, j, k1, k2 As Integer

        If Ksnumb(1) = Ksnum(3) Then
            k1 = 1
            k2 = 2
        Else
            k1 = 2
            k2 = 1
        End If

        If Th2DCom.Kcolorfill > 0 Then
            Th2DCom.Xdraw(1) = Xside(1)
            Th2DCom.Xdraw(2) = Xside(3)
            Th2DCom.Xdraw(3) = Xsideb(k1)
            Th2DCom.Xdraw(4) = Xsideb(k2)
            Th2DCom.Ydraw(1) = Yside(1)
            Th2DCom.Ydraw(2) = Yside(3)
            Th2DCom.Ydraw(3) = Ysideb(k1)
            Th2DCom.Ydraw(4) = Ysideb(k2)
            Th2DCom.PaintExe(gr, 4, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(3), Yside(3))
        End If

        If Ksnumb(k2) = Ksnum(1) Then
            j = 1
        Else
            j = 2
        End If

        ' Shifting from j copies entry 3 down, so entries 1 and 2 hold the kept crossings
        ' afterwards.
        For i = j To 2
            Ksnum(i) = Ksnum(i + 1)
            Xside(i) = Xside(i + 1)
            Yside(i) = Yside(i + 1)
        Next

        ' 格納順の変更
        If Ksnum(1) > Ksnum(2) Then SideChange(1, 2)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Largest and smallest Tu over every node of the elements from k1 to k2 marked in KdrawElem.
    ''' If no element is marked, zmax and zmin keep the values they came in with.
    ''' </summary>
    Private Sub RangeCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByRef zmax As Single, ByRef zmin As Single)
        ' 解析範囲の最大・最小値を算定する
        Dim i, j, k, kf As Integer

        kf = 0
        For i = k1 To k2
            If Th2DCom.KdrawElem(i) > 0 Then
                For j = 1 To 8
                    k = Th2DCom.NNelem(i, j)
                    If kf = 0 Then
                        kf = 1
                        zmax = Th2DCom.Tu(k)
                        zmin = zmax
                    Else
                        If Th2DCom.Tu(k) < zmin Then
                            zmin = Th2DCom.Tu(k)
                        Else
                            If Th2DCom.Tu(k) > zmax Then zmax = Th2DCom.Tu(k)
                        End If
                    End If
                Next
            End If
        Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Swaps crossing entries k1 and k2, both side number and point; callers use it to keep entries
    ''' in ascending side order.
    ''' </summary>
    Private Sub SideChange(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim ks, kn1, kn2 As Integer
        Dim x, y As Single

        ks = Ksnum(k1)
        x = Xside(k1)
        y = Yside(k1)
        Ksnum(k1) = Ksnum(k2)   ' 節点番号の入れ替え
        Xside(k1) = Xside(k2)
        Yside(k1) = Yside(k2)
        Ksnum(k2) = ks
        Xside(k2) = x
        Yside(k2) = y

        Exit Sub
    End Sub

    ''' <summary>
    ''' Number of the side joining vertices kc and kk: vertices 1-2 give side 1, 2-3 give side 2,
    ''' and 1-3 give side 3.
    ''' </summary>
    Private Sub SideNumber(ByVal kc As Integer, ByVal kk As Integer, ByRef kside As Integer)
        ' 辺の方向性の調整
        Dim k1, k2 As Integer
        If kc < kk Then
            k1 = kc
            k2 = kk
        Else
            k1 = kk
            k2 = kc
        End If
        If k1 = 1 And k2 = 3 Then
            kside = 3
        Else
            kside = k1
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Redraws PicImage and copies it straight onto the box through CreateGraphics, covering any
    ''' drag frame on screen. After a drag, KmouseDrag is still non-zero here, so DrawExecute leaves
    ''' out the title and scale.
    ''' </summary>
    Private Sub ReDrawExe()
        Dim wE, hE As Integer

        PictureBox1.Image = PicImage

        Dim gr As Graphics
        gr = System.Drawing.Graphics.FromImage(PictureBox1.Image)

        ' 領域のクリア
        gr.Clear(Color.White)

        ' 描画実行
        DrawExecute(gr)

        ' オブジェクト破棄
        gr.Dispose()

        ' ビットマップと描画のコピー
        Dim drg As Graphics = PictureBox1.CreateGraphics()
        ' The copy uses the bitmap's own size, which matches the box.
        wE = PicImage.Width
        hE = PicImage.Height
        drg.Clear(Color.White)
        drg.DrawImage(PicImage, 0, 0, wE, hE)
        drg.Dispose()

        Application.DoEvents()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds the file name for frame knum. Frame 0 is fb.jpg, and frames 1 to 9999 get an
    ''' underscore and four digits, so 7 gives fb_0007.jpg and 123 gives fb_0123.jpg. From 10000 on,
    ''' kh is set to -1, a message is shown and fxb is left unchanged.
    ''' </summary>
    Private Sub SfileName(ByVal fb As String, ByRef fxb As String, ByRef kh As Integer, ByVal knum As Integer)
        ' New ファイル名の設定
        Dim ns As String
        kh = 0
        If knum = 0 Then
            fxb = fb & ".jpg"
            Exit Sub
        End If

        ' Str puts a space before positive numbers; LTrim removes it before padding.
        If knum < 10 Then
            ns = "_000" + LTrim(Str(knum))
        ElseIf knum < 100 Then
            ns = "_00" + LTrim(Str(knum))
        ElseIf knum < 1000 Then
            ns = "_0" + LTrim(Str(knum))
        ElseIf knum < 10000 Then
            ns = "_" + LTrim(Str(knum))
        Else    ' 9999枚を越える出力は無し
            kh = -1
            ns = "画像枚数オーバーのため、出力終了！"
            MsgBox(ns, MsgBoxStyle.OkOnly, "画像数エラー")
            Label4.Visible = False
            Exit Sub
        End If

        fxb = fb & ns & ".jpg"
        Exit Sub
    End Sub

    ''' <summary>
    ''' Seconds from date1 to date2, computed from the time of day with milliseconds. A different
    ''' calendar date adds one day to date2. For example, 23:59:59.500 followed by 00:00:00.200 the
    ''' next day gives 86400.2 - 86399.5 = 0.7. Only one day is added, however many days lie between
    ''' the dates.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As Date, ByVal date2 As Date) As Single
        Dim tx1, tx2 As Single

        tx1 = 0
        If date1.Date <> date2.Date Then tx2 = 24 * 3600

        tx1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        tx1 = tx1 + 0.001 * date1.Millisecond
        tx2 = tx2 + 3600 * date2.Hour + 60 * date2.Minute
        tx2 = tx2 + date2.Second
        tx2 = tx2 + 0.001 * date2.Millisecond

        TimeLap = tx2 - tx1
        Exit Function
    End Function

    ''' <summary>
    ''' Triangle from this level's two crossings to vertex kc, the shared vertex of the crossed
    ''' sides. Without filling, only the crossing segment is drawn.
    ''' </summary>
    Private Sub TriAngle(ByRef gr As Graphics, ByVal kc As Integer, ByVal colorx As System.Drawing.Color)
        ' 三角形の作画（Xbuf などを対象）
        If Th2DCom.Kcolorfill > 0 Then
            Th2DCom.Xdraw(1) = Xside(1)
            Th2DCom.Xdraw(2) = Xside(2)
            Th2DCom.Xdraw(3) = Xbuf(kc)
            Th2DCom.Ydraw(1) = Yside(1)
            Th2DCom.Ydraw(2) = Yside(2)
            Th2DCom.Ydraw(3) = Ybuf(kc)
            Th2DCom.PaintExe(gr, 3, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xside(1), Yside(1), Xside(2), Yside(2))
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Triangle from the previous level's two crossings to vertex kc, which the current level
    ''' touches. Without filling, only a point at kc is drawn.
    ''' </summary>
    Private Sub TriAngle2(ByRef gr As Graphics, ByVal kc As Integer, ByVal colorx As System.Drawing.Color)
        ' 三角形の作画（Xbuf などを対象）
        If Th2DCom.Kcolorfill > 0 Then
            Th2DCom.Xdraw(1) = Xsideb(1)
            Th2DCom.Xdraw(2) = Xsideb(2)
            Th2DCom.Xdraw(3) = Xbuf(kc)
            Th2DCom.Ydraw(1) = Ysideb(1)
            Th2DCom.Ydraw(2) = Ysideb(2)
            Th2DCom.Ydraw(3) = Ybuf(kc)
            Th2DCom.PaintExe(gr, 3, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xbuf(kc), Ybuf(kc), Xbuf(kc), Ybuf(kc))
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Draws the whole triangle in one colour, either filled or outlined by its three edges.
    ''' </summary>
    Private Sub TriAngleE(ByRef gr As Graphics, ByVal colorx As System.Drawing.Color)
        ' 三角形の作画２（Xbuf などを対象）
        If Th2DCom.Kcolorfill > 0 Then
            Th2DCom.Xdraw(1) = Xbuf(1)
            Th2DCom.Xdraw(2) = Xbuf(2)
            Th2DCom.Xdraw(3) = Xbuf(3)
            Th2DCom.Ydraw(1) = Ybuf(1)
            Th2DCom.Ydraw(2) = Ybuf(2)
            Th2DCom.Ydraw(3) = Ybuf(3)
            Th2DCom.PaintExe(gr, 3, colorx, 0)
        Else
            Dim Pen_x As New System.Drawing.Pen(colorx)
            gr.DrawLine(Pen_x, Xbuf(1), Ybuf(1), Xbuf(2), Ybuf(2))
            gr.DrawLine(Pen_x, Xbuf(2), Ybuf(2), Xbuf(3), Ybuf(3))
            gr.DrawLine(Pen_x, Xbuf(3), Ybuf(3), Xbuf(1), Ybuf(1))
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Loads coordinates and values for the node numbers in Knum; node 0 is the element centre that
    ''' IsoDraw stored in slot 0.
    ''' </summary>
    Private Sub TriAngleSet()
        ' dumy値のセット
        Dim kx, i As Integer
        For i = 1 To 3
            kx = Knum(i)
            Xdumy(i) = Th2DCom.X(kx)
            Ydumy(i) = Th2DCom.Y(kx)
            Zdumy(i) = Th2DCom.Tu(kx)
        Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' For a level that only touches a vertex: kk is the vertex at Xside(1). icc = 1 when another
    ''' vertex is lower than it, which means the touched vertex is the highest.
    ''' </summary>
    Private Sub ZvalueCheck(ByRef icc As Integer)

        Dim i, kk As Integer

        For i = 1 To 3
            If Xbuf(i) = Xside(1) And Ybuf(i) = Yside(1) Then
                kk = i
                Exit For
            End If
        Next

        ' Comparing one other vertex suffices, because a level touching only a vertex leaves the
        ' other two on the same side of it.
        For i = 1 To 2
            If i <> kk Then
                If Zdumy(i) < Zdumy(kk) Then
                    icc = 1
                Else
                    icc = 0
                End If
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Redraws the whole view on each paint of the box, onto the paint Graphics rather than into
    ''' PicImage. The plot area is first recomputed from the current box size.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim gr As System.Drawing.Graphics = e.Graphics

        ' 領域のセット
        ' Th2DCom.Xlower, Th2DCom.Xupper, Th2DCom.Ylower, Th2DCom.Yupper
        Th2DCom.Xlower = 40
        Th2DCom.Xupper = PictureBox1.Width - 160
        Th2DCom.Ylower = 40
        Th2DCom.Yupper = PictureBox1.Height - 40

        ' 領域のクリア
        gr.Clear(Color.White)

        ' 描画実行
        DrawExecute(gr)
        InitFlag = 1
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' 作図エリアでのマウスボタン押し下げ
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Only presses strictly inside the box start a drag; x or y equal to 0 is excluded
            ' too.
            If e.X > 0 And e.Y > 0 Then
                If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    ' マウス左クリック
                    Xmb = e.X
                    Ymb = e.Y
                    ' Slot 0 keeps the press point for MouseMove. Both corners start there, so a
                    ' click without a drag gives an empty rectangle.
                    Th2DCom.Xmouse(0) = Xmb
                    Th2DCom.Ymouse(0) = Ymb
                    Th2DCom.Xmouse(1) = Xmb
                    Th2DCom.Ymouse(1) = Ymb
                    Th2DCom.Xmouse(2) = Xmb
                    Th2DCom.Ymouse(2) = Ymb
                    KmouseDrag = 1
                End If
            End If
        End If
        Exit Sub
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        Dim k As Integer

        ' 作図エリアでのマウスの移動処理
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Events without a change of position are ignored, so the frame is not erased and
            ' redrawn for nothing.
            If e.X <> Xmb Or e.Y <> Ymb Then
                If e.X > 0 And e.Y > 0 Then
                    If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        ' マウス左ドラック
                        If KmouseDrag > 1 Then
                            ' ドラックの枠表示済みの場合
                            Call DrawFocusRect2()
                            ' A value of 2 marks a frame on screen; drawing it again with the same
                            ' corners erases it, after which the state drops to 1.
                            KmouseDrag = 1
                        End If

                        ' The erase above must use the previous corners, so it has to come before
                        ' the corners are updated. They are ordered afresh from the press point in
                        ' slot 0 on every move, so a drag up or to the left keeps its start corner.
                        Xmb = e.X
                        Ymb = e.Y

                        Th2DCom.Xmouse(1) = Th2DCom.Xmouse(0)
                        Th2DCom.Ymouse(1) = Th2DCom.Ymouse(0)
                        Th2DCom.Xmouse(2) = Xmb
                        Th2DCom.Ymouse(2) = Ymb
                        If Th2DCom.Xmouse(1) > Th2DCom.Xmouse(2) Then
                            ' 格納値逆順の場合は入れ替え
                            k = Th2DCom.Xmouse(1)
                            Th2DCom.Xmouse(1) = Th2DCom.Xmouse(2)
                            Th2DCom.Xmouse(2) = k
                        End If
                        If Th2DCom.Ymouse(1) > Th2DCom.Ymouse(2) Then
                            ' 格納値逆順の場合は入れ替え
                            k = Th2DCom.Ymouse(1)
                            Th2DCom.Ymouse(1) = Th2DCom.Ymouse(2)
                            Th2DCom.Ymouse(2) = k
                        End If

                        ' The ordered rectangle is also kept in XYfocus in box coordinates.
                        XYfocus.X = Th2DCom.Xmouse(1)
                        XYfocus.Y = Th2DCom.Ymouse(1)
                        XYfocus.Width = Th2DCom.Xmouse(2) - Th2DCom.Xmouse(1)
                        XYfocus.Height = Th2DCom.Ymouse(2) - Th2DCom.Ymouse(1)

                        Call DrawFocusRect2()
                        KmouseDrag = 2
                    End If
                End If
            End If
        End If

        Exit Sub
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        ' 作図エリアでのマウスボタン押し上げ
        Dim Gx As System.Drawing.Graphics
        Dim k, m, i, kt1, kt2 As Integer
        Dim x1, x2, y1, y2 As Single
        Dim karray() As Integer

        Gx = PictureBox1.CreateGraphics()
        k = 0

        Th2DCom.DrawFocusRect(Gx)

        ' The ordered corners are saved before the confirmation box and written back before
        ' Th2DCom.MouseCalc2 runs.
        x1 = Th2DCom.Xmouse(1)
        y1 = Th2DCom.Ymouse(1)
        x2 = Th2DCom.Xmouse(2)
        y2 = Th2DCom.Ymouse(2)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' マウス左クリック
            If MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大") = MsgBoxResult.Yes Then
                Th2DCom.Xmouse(1) = x1
                Th2DCom.Ymouse(1) = y1
                Th2DCom.Xmouse(2) = x2
                Th2DCom.Ymouse(2) = y2
                Th2DCom.MouseCalc2()
                kt1 = Th2DCom.KE1
                kt2 = Th2DCom.KE2
                ' 変更前の保存
                ReDim karray(Th2DCom.Nelem)
                ' The marks of the current range are saved so that a selection holding no element
                ' can be undone.
                For i = kt1 To kt2
                    karray(i) = Th2DCom.KdrawElem(i)
                Next
                Th2DCom.ElemSearch2(Th2DCom.KE1, Th2DCom.KE2)
                ' KE1 below 1 after ElemSearch2 means no element fell in the rectangle, so the
                ' range and the marks are restored.
                If Th2DCom.KE1 < 1 Then
                    MsgBox("拡大する要素がありません！", MsgBoxStyle.OkOnly, "操作エラー")
                    Th2DCom.KE1 = kt1
                    Th2DCom.KE2 = kt2
                    For i = kt1 To kt2
                        Th2DCom.KdrawElem(i) = karray(i)
                    Next
                Else
                    k = 1
                End If
            End If

            ' Without a zoom, the view is redrawn to cover the frame. With a zoom, KspecR becomes
            ' -1 and KmouseDrag is cleared first, so DrawExecute draws the title and scale for the
            ' new range into a new bitmap.
            If k = 0 Then
                ReDrawExe()
            Else
                KspecR = -1
                KmouseDrag = 0
                ' 描画前にＢｉｔｍａｐをクリア
                PicImage.Dispose()
                PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                InitDrawExe()
            End If
        End If
        KmouseDrag = 0
        Gx.Dispose()
        Exit Sub
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim s1 As String
        Dim i As Integer
        Dim gr As System.Drawing.Graphics = e.Graphics
        Dim Font As New System.Drawing.Font("ＭＳ ゴシック", 12)
        Dim Font1 As New System.Drawing.Font("ＭＳ ゴシック", 10)
        Dim Brush_b As New SolidBrush(Color.Black)
        ' Mono places text in points whatever PageUnit is. Points scaled by 0.72 are the 1/100 inch
        ' of the default Display unit, so text and picture keep one layout.
        gr.PageUnit = GraphicsUnit.Point
        gr.ScaleTransform(0.72F, 0.72F)
        ' The title goes at the top left, and the note for Kaxis adds one 20-unit line before the
        ' picture.
        gr.DrawString(Th2DCom.Title, Font, Brush_b, 20, 20)
        i = 20
        If Th2DCom.Kaxis > 0 Then
            s1 = "    ＜右直角回転で表示＞"
            i = i + 20
            gr.DrawString(s1, Font1, Brush_b, 20, i)
        End If

        i = i + 20
        ' The picture is placed at a fixed 720 by 450, the standard window's box size, whatever
        ' the box's current size.
        gr.DrawImage(PictureBox1.Image, 20, i, 720, 450)

        Exit Sub
    End Sub

    Private Sub Th2DPos3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim j As Integer
        ' Slots 0 to 2: slot 0 holds the press point, and slots 1 and 2 hold the ordered corners.
        ReDim Th2DCom.Xmouse(2)
        ReDim Th2DCom.Ymouse(2)
        ' Level tables for indices 0 to NDisp, the division count that DrawExecute passes to
        ' IsoDraw.
        ReDim Zstd(Th2DCom.NDisp)
        ReDim Kstd(Th2DCom.NDisp)

        Label4.Visible = False

        ' Same window layout as Button9 uses for the stored Kscreen.
        If Th2DCom.Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(ClientSize.Width - 176, ClientSize.Height - 104)
        Else
            Me.SetDesktopBounds(0, 0, 912, 595)
            Me.PictureBox1.Size = New Size(720, 450)
        End If
        Label1.Text = Th2DCom.Title
        If Th2DCom.Kaxis > 0 Then
            Label3.Visible = True
        Else
            Label3.Visible = False
        End If

        ' Default pause of one second between slides.
        TimeWait = 1.0
        TextBox1.Text = Str(TimeWait)

        ' 初期値の設定
        Th2DCom.Ktime = 0
        Th2DCom.Kcycle = 0
        Th2DCom.Kstep = 0
        If Th2DCom.Nstep = 1 Then
            CfileInp2(Th2DCom.Ktime, Th2DCom.Fy)
        Else
            CfileInp3(Th2DCom.Kcycle, Th2DCom.Kstep, Th2DCom.Fy)
        End If

        If Th2DCom.KcomSide = 0 Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If

        ' A clear drag state lets the first drawing include the title and scale.
        KmouseDrag = 0
        InitFlag = 0

        ' 領域のセット(Xlower...  は大域変数）
        DrawAreaSet()

        ' Graphics用のBitmap作成
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        ' PicImage must exist and the plot area must be set before this first drawing.
        InitDrawExe()
        Exit Sub

    End Sub

    Private Sub Th2DPos3_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        ' Acts only after a first drawing, when PicImage exists to be disposed.
        If InitFlag > 0 Then
            ' Enforces the 912 by 595 minimum of the standard window.
            If Me.Width < 912 Then Me.Width = 912
            If Me.Height < 595 Then Me.Height = 595
            PictureBox1.Size = New Size(ClientSize.Width - 176, ClientSize.Height - 104)

            If Th2DCom.Kaxis > 0 Then
                Label3.Visible = True
            Else
                Label3.Visible = False
            End If
            InitFlag = 0

            ' Graphics用のBitmap作成
            PicImage.Dispose()
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            Dim g As Graphics = Graphics.FromImage(PictureBox1.Image)
            ' The plot area is reset for the new box size before DrawExecute uses it.
            DrawAreaSet()
            ' 背景色をクリア
            g.Clear(Color.White)
            ' クライアント領域の描画
            DrawExecute(g)

            g.Dispose()
            InitFlag = 1
        End If
        Exit Sub
    End Sub


    ''' <summary>
    ''' Raised only when the dialog is confirmed, which is how Button7 tells a confirmation from a
    ''' cancel.
    ''' </summary>
    Private Sub SaveFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
        Exit Sub
    End Sub

    ''' <summary>
    ''' Changes only the stored choice; the view shows it at the next redraw.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        Th2DCom.KcomSide = 0
        Th2DCom.OptFileOut()
        Exit Sub
    End Sub

    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        Th2DCom.KcomSide = 1
        Th2DCom.OptFileOut()
        Exit Sub
    End Sub
End Class
