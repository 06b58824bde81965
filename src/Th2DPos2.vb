' Shows a colour contour plot of nodal values over 8-node elements and lets the user print it,
' zoom it, pan it and pick nodes. Load reads one result set into Tu and sizes the window;
' InitDrawExe then renders into the PicImage bitmap through DrawExecute. In DrawExecute, IsoDraw
' builds the level tables Zstd and Kstd, splits each selected element into eight triangles and
' hands each one to ElemDraw. ElemDraw walks the levels that cross a triangle: the current
' crossing is kept in Ksnum/Xside/Yside and the previous one in Ksnumb/Xsideb/Ysideb, and the
' shape helpers fill the band between the two. Wheel and middle-drag only repaint the finished
' bitmap through DrawRatio, Xmove and Ymove, while a rectangle zoom selects a new element range
' and redraws with InitFlag cleared.
Partial Public Class Th2DPos2
    ''' <summary>
    ''' Off-screen bitmap that every full redraw paints into. Wheel zoom and pan only copy it scaled
    ''' and shifted onto the control. Resize, the screen toggle and a rectangle zoom dispose it and
    ''' create a new one at the current picture box size.
    ''' </summary>
    Dim PicImage As Bitmap

    ''' <summary>
    ''' Label texts built once in Load: Lab4Buf is the cycle and step line for a cyclic run (empty
    ''' otherwise), and Lab5Buf is the time line. LabBuf is the range line rebuilt by DrawExecute.
    ''' All three feed both Label1 and the printed page.
    ''' </summary>
    Dim Lab4Buf As String
    Dim Lab5Buf As String
    Dim LabBuf As String

    ''' <summary>
    ''' InitFlag 0 makes the next DrawExecute recompute axes, range and label; InitDrawExe sets it
    ''' back to 1 after drawing. KmouseDrag is 1 after a left press and 2 once a rubber-band frame
    ''' is on screen, which tells the next move to erase that frame first.
    ''' </summary>
    Dim InitFlag, KmouseDrag As Integer
    ''' <summary>
    ''' Passed to AxisCheck and tested in DrawExecute. It is -1 after a rectangle zoom, which hides
    ''' the centre line for Ntype 4, and 0 after Show All.
    ''' </summary>
    Dim KspecR As Integer

    ''' <summary>
    ''' NodeMin and NodeMax are the nodes holding Zmin and Zmax.
    ''' </summary>
    Dim NodeMin, NodeMax As Integer
    ''' <summary>
    ''' Scale at which PicImage is copied onto the control. Each full redraw resets it to 1, and
    ''' each wheel event multiplies it by 1.1 or 0.9.
    ''' </summary>
    Dim DrawRatio As Single
    ''' <summary>
    ''' Middle-button pan: Xm0, Ym0 is the press point and Xm1, Ym1 the last accepted move point.
    ''' Their difference is added to Xmove, Ymove on release.
    ''' </summary>
    Dim Xm0, Ym0, Xm1, Ym1 As Single
    ''' <summary>
    ''' Last left-button position, used to skip move events that did not change the point.
    ''' </summary>
    Dim Xmb, Ymb As Single
    ''' <summary>
    ''' Screen offset of the scaled bitmap's top-left corner. The mouse handlers map a screen point
    ''' back to bitmap pixels as (e.X - Xmove) / DrawRatio.
    ''' </summary>
    Dim Xmove, Ymove As Single
    ''' <summary>
    ''' Rubber-band rectangle in picture box coordinates, with positive width and height; it is
    ''' refreshed on every left-drag move.
    ''' </summary>
    Dim XYfocus As Rectangle

    ''' <summary>
    ''' Extremes of Tu over the drawn elements, set by RangeCalc and shown in the label and beside
    ''' the min/max markers.
    ''' </summary>
    Dim Zmax, Zmin As Single

    ''' <summary>
    ''' Per-triangle work arrays using slots 1 to 3. Knum holds the triangle's node numbers. For
    ''' each point where the current level cuts an edge, Ksnum holds the edge number, where edge j
    ''' runs from corner j to corner j+1 and edge 3 from corner 3 to corner 1. Ksnumb keeps the two
    ''' entries of the previous level's line.
    ''' </summary>
    Dim Knum(3), Ksnum(3), Ksnumb(2) As Integer
    ''' <summary>
    ''' Colour index from 0 to 511 for each level 0..NDisp. It is sized in Load and filled by
    ''' IsoDraw together with Zstd.
    ''' </summary>
    Dim Kstd() As Integer

    ''' <summary>
    ''' Xbuf/Ybuf are the triangle corners after XYCalc2, and Xdumy/Ydumy/Zdumy the corner values
    ''' copied by TriAngleSet. Xside/Yside are the points where the current level cuts the edges,
    ''' and Xsideb/Ysideb the same points for the previous level.
    ''' </summary>
    Dim Xbuf(3), Xdumy(3), Xside(3), Xsideb(2) As Single
    Dim Ybuf(3), Ydumy(3), Yside(3), Ysideb(2) As Single
    ''' <summary>
    ''' Zstd holds the level values for indexes 0..NDisp; IsoDraw sets the last one exactly to the
    ''' display maximum.
    ''' </summary>
    Dim Zdumy(3), Zstd() As Single

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Prints through PrintDocument1; the page itself is built by PrintDocument1_PrintPage.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        PrintDocument1.Print()

        Call Application.DoEvents()

    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Dim k As Integer

        ' Shows every element again; InitFlag = 0 recomputes axes and range for the full model, and
        ' KspecR = 0 undoes the zoom's -1 so the centre line shows again.
        KspecR = 0
        KE1 = 1
        KE2 = Nelem
        For k = 1 To Nelem
            KdrawElem(k) = 1
        Next k
        InitFlag = 0
        Call InitDrawExe()

    End Sub
    ''' <summary>
    ''' Toggles between a window filling the working area and a fixed 912 by 603 window, then saves
    ''' the choice through OptFileOut. It rebuilds the bitmap at the new picture box size and
    ''' redraws. DrawAreaSet runs before the new bitmap is made so the plot margins follow the new
    ''' size. InitFlag is not cleared here, so the axes and value range from the last computation
    ''' are reused.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        If (Kscreen = 0) Then
            Kscreen = 1
        Else
            Kscreen = 0
        End If

        Call OptFileOut()

        If (Kscreen = 0) Then
            DesktopBounds = Screen.PrimaryScreen.WorkingArea
            ' The picture box leaves 176 pixels of the client width and 112 of its height free;
            ' the fixed layout uses 720 by 450 instead.
            PictureBox1.Size = New Size(ClientSize.Width - 176, ClientSize.Height - 112)
        Else
            SetDesktopBounds(0, 0, 912, 603)
            PictureBox1.Size = New Size(720, 450)
        End If

        Call DrawAreaSet()
        PicImage.Dispose()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)

        Call InitDrawExe()

    End Sub
    ''' <summary>
    ''' Redraws the whole picture at scale 1 with no offset, keeping the current element selection
    ''' and axes.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click

        Call InitDrawExe()

    End Sub
    ''' <summary>
    ''' Reads the kset-th node/value block of file fxx into Tu(1..Npoint), counting blocks from 0.
    ''' It takes the second comma-separated field of each of the next Npoint lines. For example,
    ''' kset = 2 passes the first two block headers and reads after the third.
    ''' </summary>
    Private Sub CfileInp2U(ByVal kset As Integer, ByVal fxx As String)

        Dim strRead, strRed() As String
        Dim i, k As Integer

        Dim sr As System.IO.StreamReader
        sr = New System.IO.StreamReader(fxx)               ' a1

        k = 0
        Do While (True)

            strRead = sr.ReadLine()
            ' Only lines equal to the block header are counted; every other line is read past.
            If (strRead = "＜節点番号、温度＞") Then

                If (k = kset) Then

                    For i = 1 To Npoint
                        strRead = sr.ReadLine()
                        strRed = strRead.Split(",")
                        Tu(i) = CSng(strRed(1))
                    Next i
                    Exit Do
                End If

                k = k + 1

            End If
        Loop

        sr.Close()              ' a1


    End Sub
    ''' <summary>
    ''' Scans fxx for cycle/step header lines, whose second and third fields are the cycle and step
    ''' numbers. After each header it reads on to the next node/value header. If the pair equals
    ''' (kcb, ksb), it then fills Tu(1..Npoint) from field 2 of the following lines.
    ''' </summary>
    Private Sub CfileInp3U(ByVal kcb As Integer, _
                           ByVal ksb As Integer, _
                           ByVal fxx As String)

        Dim strRead, strRed() As String
        Dim i, kc, ks As Integer

        Dim sr As System.IO.StreamReader
        sr = New System.IO.StreamReader(fxx)               ' a1

        Do While (True)

            strRead = sr.ReadLine()
            strRed = strRead.Split(",")
            If (strRed(0) = "＜サイクル番号、ステップ番号、時間＞") Then
                kc = CInt(strRed(1))
                ks = CInt(strRed(2))

                ' Runs to the node/value header even for a block that does not match, so the outer
                ' scan resumes after it and looks for the next cycle header.
                Do While (True)
                    strRead = sr.ReadLine()
                    If (strRead = "＜節点番号、温度＞") Then
                        Exit Do
                    End If
                Loop

                If (kc = kcb And ks = ksb) Then

                    For i = 1 To Npoint
                        strRead = sr.ReadLine()
                        strRed = strRead.Split(",")
                        Tu(i) = CSng(strRed(1))
                    Next i
                    Exit Do
                End If

            End If

        Loop

        sr.Close()              ' a1

    End Sub
    ''' <summary>
    ''' Maps a colour index 0 to 511 onto four bands of 128. Band 0 goes from (0,0,127) toward
    ''' (0,95,254), band 1 from (0,93,255) toward (0,252,1), band 2 from (0,255,0) toward
    ''' (254,255,0), and band 3 from (255,255,0) to (255,1,0). Example: kdiv = 300 gives band 2, kk
    ''' = 44 and colour (88,255,0). Kstd never exceeds 511, so these cases cover every index IsoDraw
    ''' produces.
    ''' </summary>
    Private Sub ColorSet(ByVal kdiv As Integer, ByRef colorx As Color)

        Dim kr As Integer
        kr = Int(kdiv / 128)
        Select Case kr

            Case 3
                Dim kk As Integer
                kk = kdiv - 384
                colorx = Color.FromArgb(255, 255 - 2 * kk, 0)

            Case 2
                Dim kk As Integer
                kk = kdiv - 256
                colorx = Color.FromArgb(2 * kk, 255, 0)

            Case 1
                Dim kk As Integer
                kk = kdiv - 128
                colorx = Color.FromArgb(0, 93 + 1.25 * kk, 255 - 2 * kk)

            Case 0
                colorx = Color.FromArgb(0, 0.75 * kdiv, 127 + kdiv)

        End Select

    End Sub
    ''' <summary>
    ''' Used when a level gave three edge crossings, which happens when the level passes exactly
    ''' through a corner so that both edges at that corner report the same point. It finds the first
    ''' pair of equal points, puts those two entries in slots 1 and 2 and the remaining point in
    ''' slot 3. Ksnum, Xside and Yside are permuted together.
    ''' </summary>
    Private Sub CP3Prep()

        Dim i, j, k As Integer
        Dim ich As Integer
        Dim kold(3), ksum(3) As Integer
        Dim xold(3), yold(3) As Single

        ich = 0
        For j = 1 To 2
            For k = j + 1 To 3
                If (Xside(j) = Xside(k)) And _
                (Yside(j) = Yside(k)) Then
                    kold(1) = j
                    kold(2) = k
                    ich = 1
                    Exit For
                End If
            Next k
            If (ich > 0) Then
                Exit For
            End If
        Next j

        For j = 1 To 3
            If (j <> kold(1)) And _
            (j <> kold(2)) Then
                kold(3) = j
                Exit For
            End If
        Next j

        ' The entries are copied first because the permutation reads and writes the same arrays.
        For j = 1 To 3
            ksum(j) = Ksnum(j)
            xold(j) = Xside(j)
            yold(j) = Yside(j)
        Next j

        For j = 1 To 3
            i = kold(j)
            Ksnum(j) = ksum(i)
            Xside(j) = xold(i)
            Yside(j) = yold(i)
        Next j

    End Sub
    ''' <summary>
    ''' Handles a three-crossing level after CP3Prep, with slots 1 and 2 holding the corner the
    ''' level passes through. CrossNode returns that corner as kc, and kk is the first other corner
    ''' below the level. With fill on and kind &gt; 0, it paints the triangle kc, slot-3 point, kk;
    ''' otherwise it draws the segment from kc to the slot-3 point. It then drops the entry on the
    ''' edge joining kc and kk, leaving two entries sorted by edge number for the next level.
    ''' </summary>
    Private Sub CP3Treat(ByRef gr As Graphics, _
                         ByVal idiv As Integer, _
                         ByVal colorx As Color, _
                         ByVal kind As Integer)

        Dim j As Integer
        Dim kc, kk, ks As Integer
        Dim ks1, ks2 As Integer
        Dim pen1 As New Pen(colorx)

        ks1 = Ksnum(1)
        ks2 = Ksnum(2)
        Call CrossNode(ks1, ks2, kc)

        ' The line from the corner to the slot-3 point splits the triangle in two; kk picks the
        ' half whose free corner lies below this level, which is the half filled in this level's
        ' colour.
        For j = 1 To 3
            If (j <> kc) Then
                If (Zdumy(j) < Zstd(idiv)) Then
                    kk = j
                    Exit For
                End If
            End If
        Next j

        If (kind > 0) And (Kcolorfill > 0) Then
            Xdraw(1) = Xbuf(kc)
            Xdraw(2) = Xside(3)
            Xdraw(3) = Xbuf(kk)
            Ydraw(1) = Ybuf(kc)
            Ydraw(2) = Yside(3)
            Ydraw(3) = Ybuf(kk)
            Call PaintExe(gr, 3, colorx, 0)
        Else
            gr.DrawLine(pen1, Xbuf(kc), Ybuf(kc), Xside(3), Yside(3))
        End If

        Call SideNumber(kc, kk, ks)

        ' If the entry to drop is in slot 1, slots 2 and 3 move down; otherwise only slot 3 moves
        ' into slot 2.
        If (Ksnum(1) = ks) Then
            kc = 1
        Else
            kc = 2
        End If

        Select Case kc

            Case 1
                For j = 1 To 2
                    Ksnum(j) = Ksnum(j + 1)
                    Xside(j) = Xside(j + 1)
                    Yside(j) = Yside(j + 1)
                Next j
            Case 2
                Ksnum(2) = Ksnum(3)
                Xside(2) = Xside(3)
                Yside(2) = Yside(3)
        End Select

        If (Ksnum(1) > Ksnum(2)) Then
            Call SideChange(1, 2)
        End If

    End Sub
    ''' <summary>
    ''' Returns in kc the corner shared by edges ks1 and ks2, which is the corner not on the third
    ''' edge km. Example: edges 1 and 3 leave km = 2 (corners 2 and 3), so kc = 1.
    ''' </summary>
    Private Sub CrossNode(ByVal ks1 As Integer, _
                          ByVal ks2 As Integer, _
                          ByRef kc As Integer)

        Dim j As Integer
        Dim km As Integer

        For j = 1 To 3
            If (j <> ks1) And (j <> ks2) Then
                km = j
                Exit For
            End If
        Next j

        Select Case km

            Case 1
                kc = 3
            Case 2
                kc = 1
            Case 3
                kc = 2

        End Select

    End Sub
    ''' <summary>
    ''' Finds the levels kstart..kend that a triangle with values zmin..zmax spans. kstart is -1
    ''' when the triangle lies wholly below Zstd(0) or above Zstd(ndiv), and the caller skips it.
    ''' Otherwise kstart is the highest level at or below zmin (0 if zmin is below the scale), and
    ''' kend is the highest level at or below zmax. Example: Zstd = 0, 10, 20, 30 with zmin 12 and
    ''' zmax 25 gives kstart 1 and kend 2.
    ''' </summary>
    Private Sub DivSet(ByRef kstart As Integer, _
                       ByRef kend As Integer, _
                       ByVal ndiv As Integer, _
                       ByVal zmax As Single, _
                       ByVal zmin As Single)

        Dim j As Integer

        If (zmax < Zstd(0)) Then
            kstart = -1
            Exit Sub
        ElseIf (zmin > Zstd(ndiv)) Then
            kstart = -1
            Exit Sub
        End If

        If (zmin < Zstd(0)) Then
            kstart = 0
        Else
            Dim icc As Integer
            icc = 0
            For j = 1 To ndiv
                If (zmin < Zstd(j)) Then
                    kstart = j - 1
                    icc = 1
                    Exit For
                End If
            Next j
            ' zmin can reach here equal to Zstd(ndiv), since larger values exited above; kstart is
            ' then the top level.
            If (icc = 0) Then
                kstart = ndiv
            End If
        End If

        If (zmax >= Zstd(ndiv)) Then
            kend = ndiv
        Else
            For j = ndiv - 1 To 0 Step -1
                If (zmax >= Zstd(j)) Then
                    kend = j
                    Exit For
                End If
            Next j
        End If

    End Sub
    ''' <summary>
    ''' Sets the plot margins: 40 pixels on the left, top and bottom and 160 on the right, where
    ''' IsoDraw places the legend 45 pixels beyond Xupper. It must run after any picture box size
    ''' change and before drawing.
    ''' </summary>
    Private Sub DrawAreaSet()

        Xlower = 40
        Xupper = PictureBox1.Width - 160
        Ylower = 40
        Yupper = PictureBox1.Height - 40

    End Sub
    ''' <summary>
    ''' Paints one complete frame: the centre line for Ntype 4, the scales, the contours, the
    ''' element outline or element sides, and the min/max and picked-node markers. Only when
    ''' InitFlag is 0 does it call AxisCheck (scale ratio 1.2) and RangeCalc and rebuild the label
    ''' text. Otherwise the previous axes and range are reused, so callers clear InitFlag whenever
    ''' the element range or drawing area changes.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As Graphics)

        Dim sX, sB As String
        Dim kx As Integer
        Dim dpix, dpiY As Single
        dpix = gr.DpiX
        dpiY = gr.DpiY

        Dim ax, ay As Single
        ax = Xupper - Xlower
        ay = Yupper - Ylower

        ' A negative KspecR, set by a rectangle zoom, suppresses the centre line below.
        kx = KspecR

        If (Ntype = 4) Then
            If (kx >= 0) Then                                              ' 追加．H.30.10.31
                Call CenterLine(gr, Kaxis)
            End If
        End If

        If (InitFlag = 0) Then

            Dim scaleRatio As Single
            scaleRatio = 1.2
            Call AxisCheck(kx, KE1, KE2, scaleRatio, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            Call RangeCalc(KE1, KE2)

            sB = "温度MIN、MAX、分割数＝"
            sB = sB + Str(VdispMin)
            sB = sB + "、" + Str(VdispMax) + "、" + Str(NDisp)

            sX = "        作画範囲の温度＝"
            sX = sX + Str(Zmin) + "～" + Str(Zmax)

            LabBuf = sB + sX
            ' Label1 shows the title and the cycle/step text on its first line, and the range text
            ' with the time text on its second.
            Label1.Text = Title + Space(7) + _
                  Lab4Buf + vbCrLf + LabBuf + Space(7) + Lab5Buf

        End If
        Call DrawScale(Kaxis, dpix, dpiY, ax, ay, _
                       XaxisMin, XaxisMax, YaxisMin, YaxisMax)

        Call IsoDraw(gr, KE1, KE2, NDisp, VdispMin, VdispMax)

        ' KcomSide, set by the radio buttons, chooses between the outline and every element's
        ' sides.
        If (KcomSide = 0) Then
            Call OutlineDraw(gr, KE1, KE2)
        Else
            Call ElemSideDraw(gr, KE1, KE2)
        End If

        If (KcontourPoint > 0) Or (KmousePoint > 0) Then
            Call SpecPointDisp(gr)
        End If

        Call Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Draws the rubber-band frame between Xmouse(1..2) and Ymouse(1..2) with DrawReversibleFrame.
    ''' That call works in screen coordinates and inverts the pixels, so drawing the same rectangle
    ''' a second time removes it; MouseMove and MouseUp rely on this to erase the previous frame.
    ''' </summary>
    Private Sub DrawFocusRect2()

        Dim rc As New Rectangle
        Dim pt0 As Point
        Dim pt As Point

        ' The corners are ordered so the width and height are never negative.
        If (Xmouse(1) <= Xmouse(2)) Then
            pt0.X = Xmouse(1)
            pt.X = Xmouse(2)
        Else
            pt0.X = Xmouse(2)
            pt.X = Xmouse(1)
        End If
        If (Ymouse(1) <= Ymouse(2)) Then
            pt0.Y = Ymouse(1)
            pt.Y = Ymouse(2)
        Else
            pt0.Y = Ymouse(2)
            pt.Y = Ymouse(1)
        End If

        pt0 = PictureBox1.PointToScreen(pt0)
        pt = PictureBox1.PointToScreen(pt)

        rc.X = pt0.X
        rc.Y = pt0.Y
        rc.Width = pt.X - pt0.X
        rc.Height = pt.Y - pt0.Y

        ControlPaint.DrawReversibleFrame _
            (rc, Color.DarkGray, FrameStyle.Dashed)

    End Sub
    ''' <summary>
    ''' Draws one triangle, with corners in Xbuf/Ybuf and values in Zdumy, for the levels
    ''' kstart..kend. For each level it finds where the level cuts the edges by linear
    ''' interpolation. It then draws the contour segment, or with fill on paints the area between
    ''' this level's line and the one below it in this level's colour. The first level that cuts the
    ''' triangle is filled against the triangle corners; later levels are filled against the line
    ''' saved in Ksnumb/Xsideb/Ysideb. With fill on, LastTreat paints the part above the last line
    ''' in the next colour.
    ''' </summary>
    Private Sub ElemDraw(ByRef gr As Graphics, _
                         ByVal kstart As Integer, _
                         ByVal kend As Integer, _
                         ByVal ndiv As Integer, _
                         ByVal zmax As Single, _
                         ByVal zmin As Single)

        Dim j, jd, jk As Integer
        Dim jj, js2, ks1, ks2, ksb As Integer
        Dim j1, j2, jx, jy As Integer
        Dim iyn, ic, iz, jz As Integer
        Dim x0, x1, y0 As Single
        Dim kx, ix, iy As Integer
        Dim colorx As Color


        ' js2 = 1 when the triangle dips below the lowest level; the first line is then only
        ' drawn, so the part below the scale stays unpainted.
        If (zmin < Zstd(0)) Then
            js2 = 1
        Else
            js2 = 0
        End If

        ' jd = 1 when the triangle rises above the top level; LastTreat is then skipped, so the
        ' part above the scale stays unpainted.
        If (zmax > Zstd(ndiv)) Then
            jd = 1
        Else
            jd = 0
        End If

        '  quad-range & same value at node j ---------
        iy = 1
        ' iy stays 1 only when all three corner values are equal, so the triangle is flat.
        For j1 = 1 To 2
            For j2 = j1 + 1 To 3
                If (Zdumy(j1) <> Zdumy(j2)) Then
                    iy = 0
                    Exit For
                End If
            Next j2
            If (iy = 0) Then
                Exit For
            End If
        Next j1

        If (iy > 0) Then

            ' A flat triangle lying exactly on level kstart takes that level's colour and is drawn
            ' even with fill off, outlined by TriAngleE. With fill on, a flat triangle between
            ' levels takes the next level's colour, capped at ndiv. With fill off it draws
            ' nothing. Example: Zstd 0, 10, 20 and all corners 15 give kstart 1 and colour
            ' Kstd(2).
            If (Zdumy(1) = Zstd(kstart)) Then
                iz = 1
            Else
                iz = 0
            End If

            If (Kcolorfill = 0) Or (iz > 0) Then
                jz = kstart
            Else
                If (kstart < ndiv) Then
                    jz = kstart + 1
                Else
                    jz = ndiv
                End If
            End If

            If (Kcolorfill > 0) Or (iz > 0) Then
                Call ColorSet(Kstd(jz), colorx)
                Call TriAngleE(gr, colorx)                   ' triangle-drawing
                Exit Sub
            End If

        Else

            '  end of quad-range & same value at node j --------

            iyn = 0
            ' iyn turns 1 after the first level that cuts the triangle, which switches later
            ' levels to the branches that fill between two lines.
            For j = kstart To kend

                Call ColorSet(Kstd(j), colorx)                   ' Color-setting
                Dim pen1 As New Pen(colorx)

                ix = 0
                For j1 = 1 To 3

                    If (j1 < 3) Then
                        j2 = j1 + 1
                    Else
                        j2 = 1
                    End If

                    ' Edges whose two ends have equal values are skipped. x0 * x1 <= 0 means the
                    ' level lies between the end values, the ends included.
                    If (Zdumy(j1) <> Zdumy(j2)) Then
                        x0 = Zstd(j) - Zdumy(j1)
                        x1 = Zstd(j) - Zdumy(j2)
                        If (x0 * x1 <= 0) Then
                            ix = ix + 1
                            Ksnum(ix) = j1
                            Dim ay As Single, ab As Single
                            ay = Math.Abs(Zdumy(j1) - Zdumy(j2))
                            ' ab is the fraction of the way from corner j1 to corner j2. Values
                            ' within 1e-4 of 0 or 1 snap to the corner, so the same corner found
                            ' from two edges compares equal later. Example: ends 10 and 30 with
                            ' level 15 give ab = 0.25, and the point is 0.75 of corner j1 plus
                            ' 0.25 of corner j2.
                            ab = Math.Abs(x0 / ay)
                            If (ab < 0.0001) Then
                                ab = 0
                            ElseIf (Math.Abs(ab - 1) < 0.0001) Then
                                ab = 1
                            End If
                            y0 = 1 - ab
                            Xside(ix) = y0 * Xbuf(j1) + ab * Xbuf(j2)
                            Yside(ix) = y0 * Ybuf(j1) + ab * Ybuf(j2)
                        End If
                    End If

                Next j1

                If (ix > 0) Then

                    ' Two crossings at the same point mean the level only touches a corner, so
                    ' they count as one. Three mean the level passes through a corner and cuts the
                    ' opposite edge; CP3Prep moves the duplicate pair to slots 1 and 2.
                    Select Case ix
                        Case 2
                            If (Xside(1) = Xside(2)) And (Yside(1) = Yside(2)) Then
                                ix = 1
                            End If
                        Case 3
                            Call CP3Prep()
                    End Select

                    If (iyn = 0) Then

                        Select Case ix

                            ' The level touches one corner only. A zero-length line marks the
                            ' point, and with fill on ZvalueCheck decides whether the whole
                            ' triangle lies below the level and takes this colour.
                            Case 1
                                gr.DrawLine(pen1, Xside(1), Yside(1), Xside(1), Yside(1))
                                If (Kcolorfill > 0) Then
                                    Call ZvalueCheck(iz)
                                    If (iz > 0) Then
                                        Call TriAngleE(gr, colorx)
                                    End If
                                End If
                            Case 2
                                ' jk is the corner shared by the two cut edges, the only corner on
                                ' its side of the line. Unless js2 is set, the part below the line
                                ' is filled in this level's colour: the quadrangle with the other
                                ' two corners when jk is above the level, otherwise the triangle
                                ' at jk.
                                If (js2 > 0) Then
                                    gr.DrawLine(pen1, Xside(1), Yside(1), Xside(2), Yside(2))
                                Else
                                    ks1 = Ksnum(1)
                                    ks2 = Ksnum(2)
                                    Call CrossNode(ks1, ks2, jk)
                                    If (Zdumy(jk) > Zstd(j)) Then            ' 5 みどり
                                        Call QuadRangle2(gr, ks1, ks2, jk, colorx)
                                    Else                                      ' 6 みどり
                                        Call TriAngle(gr, jk, colorx)
                                    End If
                                End If
                            Case 3
                                If (js2 > 0) Then
                                    jy = 0
                                Else
                                    jy = 1
                                End If
                                Call CP3Treat(gr, j, colorx, jy)
                                ' CP3Treat leaves two entries, so ix becomes 2 for the copy into
                                ' the previous-line arrays.
                                ix = 2

                        End Select

                    Else

                        ' For later levels, ic is the crossing count of the previous line and ix
                        ' that of the current one; the pair selects the shape of the band between
                        ' them.
                        Select Case ic

                            Case 1
                                Select Case ix
                                    Case 1                      ' from 1
                                        gr.DrawLine(pen1, Xside(1), Yside(1), Xside(1), Yside(1))
                                        If (Kcolorfill > 0) Then
                                            Call TriAngleE(gr, colorx)
                                        End If
                                    ' kx is the corner the previous level touched. If the current
                                    ' line cuts off that same corner, the band is the triangle at
                                    ' jk; otherwise it is the quadrangle on the other two corners.
                                    Case 2                       ' 4 -> 4+3       <----
                                        For j1 = 1 To 3
                                            If (Xsideb(1) = Xbuf(j1)) And _
                                            (Ysideb(1) = Ybuf(j1)) Then
                                                kx = j1
                                                Exit For
                                            End If
                                        Next j1
                                        ks1 = Ksnum(1)
                                        ks2 = Ksnum(2)
                                        Call CrossNode(ks1, ks2, jk)
                                        If (kx = jk) Then
                                            Call TriAngle(gr, jk, colorx)
                                        Else                     ' 6 -> 4                    magenta
                                            Call QuadRangle2(gr, ks1, ks2, jk, colorx)
                                        End If
                                    Case 3
                                        ' CP3Treat fills against the corner the current level
                                        ' passes through, and its kind argument here is the fill
                                        ' flag itself.
                                        Call CP3Treat(gr, j, colorx, Kcolorfill)  '  white-red
                                        ix = 2
                                End Select
                            Case 2
                                Select Case ix
                                    ' The current level only touches corner jk. If the previous
                                    ' line cut off jk, the band is the triangle between that line
                                    ' and jk; otherwise it is the quadrangle between the previous
                                    ' line and the corners other than kx.
                                    Case 1
                                        For j1 = 1 To 3
                                            If (Xside(1) = Xbuf(j1)) And _
                                            (Yside(1) = Ybuf(j1)) Then
                                                jk = j1
                                                Exit For
                                            End If
                                        Next j1
                                        ks1 = Ksnumb(1)
                                        ks2 = Ksnumb(2)
                                        Call CrossNode(ks1, ks2, kx)
                                        If (jk = kx) Then
                                            Call TriAngle2(gr, jk, colorx)
                                        Else
                                            Call QuadRangle3(gr, ks1, ks2, kx, colorx)
                                        End If
                                    Case 2
                                        ' Both lines cutting the same two edges give a four-point
                                        ' band. When only one edge is shared, the band also takes
                                        ' in a corner and becomes a pentagon.
                                        If (Ksnum(1) = Ksnumb(1)) And _
                                        (Ksnum(2) = Ksnumb(2)) Then
                                            Call QuadRangle(gr, colorx)
                                        Else
                                            Call Pentagon(gr, colorx)
                                        End If
                                    Case 3
                                        ' QuadRangle4 leaves two entries, hence ix = 2.
                                        Call QuadRangle4(gr, colorx)
                                        ix = 2
                                End Select
                        End Select

                    End If

                    ' With fill on, the last level's line is not saved as a previous line. Instead
                    ' the part above it is painted in the next level's colour, capped at ndiv.
                    If (j = kend) And (Kcolorfill > 0) Then          ' 10 みどり
                        If (ix > 0) And (jd = 0) Then      ' 最高値を超えずに停止
                            If (j < ndiv) Then
                                jx = j + 1
                            Else
                                jx = ndiv
                            End If
                            Call ColorSet(Kstd(jx), colorx)
                            Call LastTreat(gr, ix, j, colorx)  ' if_ccol<>1 ---------
                        End If
                    Else
                        ' Otherwise this line becomes the previous line for the next level. Only
                        ' the first ix entries are copied.
                        iyn = 1
                        For jj = 1 To ix
                            Ksnumb(jj) = Ksnum(jj)
                            Xsideb(jj) = Xside(jj)
                            Ysideb(jj) = Yside(jj)
                        Next jj
                        ic = ix
                    End If

                ElseIf (kstart = kend) And (Kcolorfill > 0) Then ' ---               11 みどり

                    If (kstart < ndiv) Then
                        ksb = kstart + 1
                    Else
                        ksb = ndiv
                    End If
                    Call ColorSet(Kstd(ksb), colorx)
                    Xdraw(1) = Xbuf(1)
                    Xdraw(2) = Xbuf(2)
                    Xdraw(3) = Xbuf(3)
                    Ydraw(1) = Ybuf(1)
                    Ydraw(2) = Ybuf(2)
                    Ydraw(3) = Ybuf(3)
                    Call PaintExe(gr, 3, colorx, 0)          ' if_ccol=0  -------

                End If

                pen1.Dispose()
            Next j

        End If

    End Sub
    ''' <summary>
    ''' Draws each selected element's boundary as a closed polyline through its eight nodes in
    ''' order. It starts from node 8, so the last segment closes back to it. Every point passes
    ''' through XYCalc2 before drawing.
    ''' </summary>
    Private Sub ElemSideDraw(ByRef gr As Graphics, _
                             ByVal k1 As Integer, _
                             ByVal k2 As Integer)
        Dim k, i, nn, nd As Integer
        Dim xc, yc, x1, y1 As Single

        For k = k1 To k2
            If (KdrawElem(k) > 0) Then

                nn = NNelem(k, 8)
                xc = X(nn)
                yc = Y(nn)
                Call XYCalc2(Kaxis, xc, yc)

                For i = 1 To 8
                    nd = NNelem(k, i)
                    x1 = X(nd)
                    y1 = Y(nd)
                    Call XYCalc2(Kaxis, x1, y1)
                    gr.DrawLine(Pens.Black, xc, yc, x1, y1)
                    xc = x1
                    yc = y1
                Next i

            End If
        Next k

    End Sub
    ''' <summary>
    ''' Full redraw into PicImage at scale 1: it clears the bitmap, runs DrawExecute, then resets
    ''' DrawRatio, Xmove and Ymove. InitFlag is set only after drawing, so a caller that cleared it
    ''' gets axes and range recomputed once. The picture box shows PicImage itself, unlike the wheel
    ''' and pan handlers, which paint a scaled copy on the control.
    ''' </summary>
    Private Sub InitDrawExe()
        Dim gr As Graphics

        PictureBox1.Image = PicImage
        gr = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)

        Call DrawExecute(gr)         ' initial-drawing

        DrawRatio = 1
        InitFlag = 1

        Xmove = 0
        Ymove = 0

        gr.Dispose()
        Call Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Builds ndiv + 1 level values from z1 to z2 with their colour indexes and draws the legend
    ''' column to the right of the plot. It then splits each selected element into eight triangles
    ''' and draws each one that overlaps the level range with ElemDraw.
    ''' </summary>
    Private Sub IsoDraw(ByRef gr As Graphics, _
                        ByVal k1 As Integer, _
                        ByVal k2 As Integer, _
                        ByVal ndiv As Integer, _
                        ByVal z1 As Single, _
                        ByVal z2 As Single)

        Dim k, i, j, nn As Integer
        Dim sX As String
        Dim fstr As New Font("ＭＳ ゴシック", 9)
        Dim xc, yc, vc, tmax, tmin, xp, wt As Single
        Dim xl, xu, y0, yb, yl, yt, yprev As Single

        Dim vc1, vc2 As Single
        Dim zx As Single
        Dim colorx As Color

        zx = z2 - z1
        xl = Xupper + 45
        xu = xl + 40
        xp = xu + 5

        y0 = Ylower
        ' Each legend step is 20 pixels high, or 1 pixel when there are more than 20 levels. The
        ' column grows upward from Ylower + yb * ndiv, so level 0 is at the bottom.
        yb = 20
        If (ndiv > 20) Then
            yb = 1
        End If

        '  描画凡例の表示 
        yl = 4
        yc = y0 + yb * ndiv

        ' Level k is z1 + (z2 - z1) * k / ndiv, with the last level set to z2 exactly, and its
        ' colour index is 511 * k / ndiv rounded. Example: z1 0, z2 100 and ndiv 4 give levels 0,
        ' 25, 50, 75, 100 and indexes 0, 128, 256, 383, 511.
        For k = 0 To ndiv
            If (k < ndiv) Then      ' 凡例中の最大値はndivではなく zdiv 3.409e ~ 1点
                vc = z1 + zx * k / ndiv
            Else
                vc = z2
            End If
            Zstd(k) = vc
            Kstd(k) = CInt(511 * k / ndiv)             ' kstd  is vc
            Call ColorSet(Kstd(k), colorx)          ' 色域との対応
            Dim pen0 As New Pen(colorx)

            ' Level 0 is a single line. Each higher level either fills the strip between its row
            ' and the previous row (yprev) or, with fill off, draws a line.
            If (k = 0) Then
                gr.DrawLine(pen0, xl, yc, xu, yc)
            Else
                yc = yc - yb
                If (Kcolorfill > 0) Then
                    Xdraw(1) = xl
                    Xdraw(2) = xu
                    Xdraw(3) = xu
                    Xdraw(4) = xl
                    Ydraw(1) = yc
                    Ydraw(2) = yc
                    Ydraw(3) = yprev
                    Ydraw(4) = yprev                   ' 11-18  bug
                    Call PaintExe(gr, 4, colorx, 0)
                Else
                    gr.DrawLine(pen0, xl, yc, xu, yc)
                End If
            End If

            ' With more than 20 levels, only levels 0, 64, 128, 192 and 256 get a value label.
            If (ndiv < 21) Or (k = 0) Or (k = 64) Or (k = 128) Or (k = 192) Or (k = 256) Then

                sX = Str(vc)
                yt = yc - yl
                gr.DrawString(sX, fstr, Brushes.Black, xp, yt)

            End If
            yprev = yc

        Next k

        '  要素を分割して描画 ------------------------
        For i = k1 To k2
            If (KdrawElem(i) > 0) Then
                xc = 0
                yc = 0
                vc = 0
                ' Centre value: odd node positions are weighted -0.25 and even positions 0.5, and
                ' the weights sum to 1. Example: odd nodes all 10 and even nodes all 20 give -10 +
                ' 40 = 30.
                For j = 1 To 8
                    If (j Mod 2 > 0) Then
                        wt = -0.25
                    Else
                        wt = 0.5
                    End If
                    nn = NNelem(i, j)
                    xc = xc + wt * X(nn)
                    yc = yc + wt * Y(nn)
                    vc = vc + wt * Tu(nn)
                    If (j = 1) Then
                        tmin = Tu(nn)
                        tmax = tmin
                    Else
                        If (Tu(nn) < tmin) Then
                            tmin = Tu(nn)
                        ElseIf (Tu(nn) > tmax) Then
                            tmax = Tu(nn)
                        End If
                    End If
                Next j
                ' The centre is stored in slot 0 of X, Y and Tu, so the triangle table below can
                ' refer to it as node 0.
                X(0) = xc
                Y(0) = yc

                ' The centre value is clamped into the element's node range, so the centre never
                ' adds a new extreme. In the example above, 30 becomes 20.
                If (vc < tmin) Then
                    vc = tmin
                ElseIf (vc > tmax) Then
                    vc = tmax
                End If

                Tu(0) = vc
                Dim m, m1, m2 As Integer

                ' Triangles 1 to 4 each cut off the node at an odd position (1, 3, 5, 7) together
                ' with its two neighbours. Triangles 5 to 8 fan the centre over the inner
                ' quadrilateral of even positions. Together the eight cover the element.
                For j = 1 To 8

                    Select Case j
                        Case 1
                            Knum(1) = NNelem(i, 1)
                            Knum(2) = NNelem(i, 2)
                            Knum(3) = NNelem(i, 8)
                        Case 2
                            Knum(1) = NNelem(i, 2)
                            Knum(2) = NNelem(i, 3)
                            Knum(3) = NNelem(i, 4)
                        Case 3
                            Knum(1) = NNelem(i, 4)
                            Knum(2) = NNelem(i, 5)
                            Knum(3) = NNelem(i, 6)
                        Case 4
                            Knum(1) = NNelem(i, 6)
                            Knum(2) = NNelem(i, 7)
                            Knum(3) = NNelem(i, 8)
                        Case 5
                            Knum(1) = NNelem(i, 8)
                            Knum(2) = NNelem(i, 2)
                            Knum(3) = 0
                        Case 6
                            Knum(1) = NNelem(i, 2)
                            Knum(2) = NNelem(i, 4)
                            Knum(3) = 0
                        Case 7
                            Knum(1) = NNelem(i, 4)
                            Knum(2) = NNelem(i, 6)
                            Knum(3) = 0
                        Case 8
                            Knum(1) = NNelem(i, 6)
                            Knum(2) = NNelem(i, 8)
                            Knum(3) = 0
                    End Select

                    Call TriAngleSet()                ' 三角形データ設定
                    ' tmax and tmin are overwritten with the triangle's own range; DivSet then
                    ' picks the levels that range spans.
                    Call LimitValue(tmax, tmin)

                    Call DivSet(m1, m2, ndiv, tmax, tmin)

                    If (m1 >= 0) Then

                        ' Only triangles that overlap the level range are converted to screen
                        ' points and drawn.
                        For m = 1 To 3
                            vc1 = Xdumy(m)
                            vc2 = Ydumy(m)
                            Call XYCalc2(Kaxis, vc1, vc2)
                            Xbuf(m) = vc1
                            Ybuf(m) = vc2
                        Next m

                        Call ElemDraw(gr, m1, m2, ndiv, tmax, tmin) ' element-drawing

                    End If

                Next j
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Paints the part of the triangle above the last level idiv in the given colour. jc counts the
    ''' corners above the level, with jk the first and jx the second. With a single crossing point
    ''' (ic = 1) and corners above, it paints the triangle of that point with jk and jx. With two
    ''' points, one corner above gives a triangle and two give a quadrangle; other counts draw
    ''' nothing.
    ''' </summary>
    Private Sub LastTreat(ByRef gr As Graphics, _
                          ByVal ic As Integer, _
                          ByVal idiv As Integer, _
                          ByVal colorx As Color)

        Dim j As Integer
        Dim jc, jk, jx As Integer

        jc = 0
        For j = 1 To 3
            If (Zdumy(j) > Zstd(idiv)) Then
                jc = jc + 1
                If (jc = 1) Then
                    jk = j
                Else
                    jx = j
                End If
            End If
        Next j

        If (ic = 1) Then
            If (jc > 0) Then
                Xdraw(1) = Xside(1)
                Xdraw(2) = Xbuf(jk)
                Xdraw(3) = Xbuf(jx)
                Ydraw(1) = Yside(1)
                Ydraw(2) = Ybuf(jk)
                Ydraw(3) = Ybuf(jx)
                Call PaintExe(gr, 3, colorx, 0)             ' if_ccol <> 1
            End If
            Exit Sub
        End If

        '------ (jc <> ix) ----- or same-level at least at (ix must be larger than jc)

        Select Case jc

            Case 1
                Xdraw(1) = Xside(1)
                Xdraw(2) = Xside(2)
                Xdraw(3) = Xbuf(jk)
                Ydraw(1) = Yside(1)
                Ydraw(2) = Yside(2)
                Ydraw(3) = Ybuf(jk)
                Call PaintExe(gr, 3, colorx, 0)
                Exit Sub
            Case 2
            Case Else
                Exit Sub
        End Select

        Dim ns, jn, ib As Integer

        ' In the quadrangle, corner jk comes last and closes back to point 1. NodeCheck tests
        ' whether jk lies on point 1's edge; if it does not, jk and jx are swapped so the outline
        ' does not cross itself.
        ns = Ksnum(1)
        Call NodeCheck(ns, jk, jn)
        If (jn = 0) Then
            ib = jk
            jk = jx
            jx = ib
        End If

        Xdraw(1) = Xside(1)
        Xdraw(2) = Xside(2)
        Xdraw(3) = Xbuf(jx)
        Xdraw(4) = Xbuf(jk)
        Ydraw(1) = Yside(1)
        Ydraw(2) = Yside(2)
        Ydraw(3) = Ybuf(jx)
        Ydraw(4) = Ybuf(jk)

        Call PaintExe(gr, 4, colorx, 0)                ' if_ccol<>1

    End Sub
    ''' <summary>
    ''' Sets zmin and zmax to the smallest and largest of the three Zdumy values.
    ''' </summary>
    Private Sub LimitValue(ByRef zmax As Single, _
                           ByRef zmin As Single)

        Dim j As Integer

        For j = 1 To 3
            If (j = 1) Then
                zmin = Zdumy(1)
                zmax = Zdumy(1)
            Else
                If (Zdumy(j) < zmin) Then
                    zmin = Zdumy(j)
                ElseIf (Zdumy(j) > zmax) Then
                    zmax = Zdumy(j)
                End If
            End If
        Next j

    End Sub
    ''' <summary>
    ''' kh = 1 when corner kb is an end of edge ksb (edge 1 joins corners 1 and 2, edge 2 joins 2
    ''' and 3, edge 3 joins 3 and 1), otherwise 0.
    ''' </summary>
    Private Sub NodeCheck(ByVal ksb As Integer, _
                          ByVal kb As Integer, _
                          ByRef kh As Integer)

        kh = 0
        Select Case ksb

            Case 1
                If (kb = 1) Or (kb = 2) Then
                    kh = 1
                End If
            Case 2
                If (kb = 2) Or (kb = 3) Then
                    kh = 1
                End If
            Case 3
                If (kb = 3) Or (kb = 1) Then
                    kh = 1
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Returns the end of edge ksb that is not corner kc. Example: edge 3 joins corners 3 and 1, so
    ''' kc = 3 gives kx = 1. If kc is not an end of the edge, kx is corner ksb.
    ''' </summary>
    Private Sub OtherNode(ByVal ksb As Integer, _
                          ByVal kc As Integer, _
                          ByRef kx As Integer)

        Select Case ksb

            Case 1
                If (kc = 1) Then
                    kx = 2
                Else
                    kx = 1
                End If
            Case 2
                If (kc = 2) Then
                    kx = 3
                Else
                    kx = 2
                End If
            Case 3
                If (kc = 3) Then
                    kx = 1
                Else
                    kx = 3
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Band between a previous and a current line that share exactly one cut edge. js and jk give
    ''' the shared edge's slot in the current and previous pairs, and jo and jn the other slots. kc
    ''' is the corner joining the shared edge and the current line's other edge, and no is the far
    ''' end of that edge, where it meets the previous line's other edge. The outline runs: current
    ''' point on the shared edge, current other point, corner no, previous other point, previous
    ''' point on the shared edge.
    ''' </summary>
    Private Sub Pentagon(ByRef gr As Graphics, ByVal colorx As Color)

        Dim j, k, js, jo, ks1, ks2, jk, jn, kc, no As Integer

        For j = 1 To 2
            For k = 1 To 2
                If (Ksnum(j) = Ksnumb(k)) Then
                    js = j
                    If (js = 1) Then
                        jo = 2
                    Else
                        jo = 1
                    End If
                    jk = k
                    If (jk = 1) Then
                        jn = 2
                    Else
                        jn = 1
                    End If
                End If
            Next k
        Next j

        ks1 = Ksnum(js)
        ks2 = Ksnum(jo)
        Call CrossNode(ks1, ks2, kc)
        Call OtherNode(ks2, kc, no)

        If (Kcolorfill > 0) Then
            Xdraw(1) = Xside(js)
            Xdraw(2) = Xside(jo)
            Xdraw(3) = Xbuf(no)
            Xdraw(4) = Xsideb(jn)
            Xdraw(5) = Xsideb(jk)
            Ydraw(1) = Yside(js)
            Ydraw(2) = Yside(jo)
            Ydraw(3) = Ybuf(no)
            Ydraw(4) = Ysideb(jn)
            Ydraw(5) = Ysideb(jk)
            Call PaintExe(gr, 5, colorx, 0)
        Else                                            ' if_ccol=1    readonly
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xside(js), Yside(js), Xside(jo), Yside(jo))
        End If

    End Sub
    ''' <summary>
    ''' Both lines cut the same two edges. Both pairs are in edge order, so current 1, current 2,
    ''' previous 2, previous 1 traces the band without crossing. With fill off only the current line
    ''' is drawn.
    ''' </summary>
    Private Sub QuadRangle(ByRef gr As Graphics, ByVal colorx As Color)

        If (Kcolorfill > 0) Then
            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(2)
            Xdraw(3) = Xsideb(2)
            Xdraw(4) = Xsideb(1)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(2)
            Ydraw(3) = Ysideb(2)
            Ydraw(4) = Ysideb(1)
            Call PaintExe(gr, 4, colorx, 0)
        Else
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xside(1), Yside(1), Xside(2), Yside(2))
        End If

    End Sub
    ''' <summary>
    ''' Fills below the first line when the lone corner kc is above it: the line's two points plus
    ''' no1 and no2, the ends of cut edges ks1 and ks2 other than kc. They are listed in an order
    ''' that keeps the outline from crossing.
    ''' </summary>
    Private Sub QuadRangle2(ByRef gr As Graphics, _
                            ByVal ks1 As Integer, _
                            ByVal ks2 As Integer, _
                            ByVal kc As Integer, _
                            ByVal colorx As Color)

        Dim no1, no2 As Integer

        If (Kcolorfill > 0) Then
            Call OtherNode(ks1, kc, no1)
            Call OtherNode(ks2, kc, no2)
            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(2)
            Xdraw(3) = Xbuf(no2)
            Xdraw(4) = Xbuf(no1)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(2)
            Ydraw(3) = Ybuf(no2)
            Ydraw(4) = Ybuf(no1)            ' 11-18  bug
            Call PaintExe(gr, 4, colorx, 0)
        Else
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xside(1), Yside(1), Xside(2), Yside(2))
        End If

    End Sub
    ''' <summary>
    ''' Band between the previous two-point line and a current level that only touches corner kc.
    ''' no1 and no2 are the ends of the previous line's edges ks1 and ks2 other than kc, and the
    ''' shape runs no1, no2, previous point 2, previous point 1.
    ''' </summary>
    Private Sub QuadRangle3(ByRef gr As Graphics, _
                            ByVal ks1 As Integer, _
                            ByVal ks2 As Integer, _
                            ByVal kc As Integer, _
                            ByVal colorx As Color)

        Dim no1, no2 As Integer

        If (Kcolorfill > 0) Then
            Call OtherNode(ks1, kc, no1)
            Call OtherNode(ks2, kc, no2)
            Xdraw(1) = Xbuf(no1)
            Xdraw(2) = Xbuf(no2)
            Xdraw(3) = Xsideb(2)
            Xdraw(4) = Xsideb(1)
            Ydraw(1) = Ybuf(no1)
            Ydraw(2) = Ybuf(no2)
            Ydraw(3) = Ysideb(2)
            Ydraw(4) = Ysideb(1)
            Call PaintExe(gr, 4, colorx, 0)
        Else
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xside(1), Yside(1), Xside(1), Yside(1))
        End If

    End Sub
    ''' <summary>
    ''' The previous line has two points and the current one passes through a vertex. This fills
    ''' between them, then drops the duplicate vertex entry on the edge the previous line also cut
    ''' (Ksnumb(j2)), so the current line keeps two entries sorted by edge number.
    ''' </summary>
    Private Sub QuadRangle4(ByRef gr As Graphics, ByVal colorx As Color)

        Dim j, j1, j2, k As Integer

        ' Xsideb(j1) lies on the same edge as the slot-3 point, so it follows that point in the
        ' outline, and Xsideb(j2) closes back to the corner in slot 1.
        If (Ksnumb(1) = Ksnum(3)) Then
            j1 = 1
            j2 = 2
        Else
            j1 = 2
            j2 = 1
        End If

        If (Kcolorfill > 0) Then
            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(3)
            Xdraw(3) = Xsideb(j1)
            Xdraw(4) = Xsideb(j2)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(3)
            Ydraw(3) = Ysideb(j1)
            Ydraw(4) = Ysideb(j2)
            Call PaintExe(gr, 4, colorx, 0)
        Else                                     ' if_ccol=1
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xside(1), Yside(1), Xside(3), Yside(3))
        End If

        If (Ksnumb(j2) = Ksnum(1)) Then
            j = 1
        Else
            j = 2
        End If
        ' The shift starts at slot j: removing slot 1 moves slots 2 and 3 down, while removing
        ' slot 2 moves only slot 3.
        For k = j To 2
            Ksnum(k) = Ksnum(k + 1)
            Xside(k) = Xside(k + 1)
            Yside(k) = Yside(k + 1)
        Next k

        If (Ksnum(1) > Ksnum(2)) Then
            Call SideChange(1, 2)
        End If

    End Sub
    ''' <summary>
    ''' Finds the min and max temperature over all nodes of drawn elements. Because the comparisons
    ''' are strict, NodeMin and NodeMax keep the first node found with that value.
    ''' </summary>
    Private Sub RangeCalc(ByVal k1 As Integer, _
                          ByVal k2 As Integer)

        Dim k, i, n, nn As Integer
        n = 0

        For k = k1 To k2
            If (KdrawElem(k) > 0) Then
                For i = 1 To 8

                    nn = NNelem(k, i)
                    ' n marks that the first node has set both extremes. If no element is flagged,
                    ' Zmin, Zmax, NodeMin and NodeMax keep their earlier values.
                    If (n = 0) Then
                        n = 1
                        Zmax = Tu(nn)
                        Zmin = Zmax
                        NodeMin = nn
                        NodeMax = nn
                    Else
                        If (Tu(nn) < Zmin) Then
                            Zmin = Tu(nn)
                            NodeMin = nn
                        ElseIf (Tu(nn) > Zmax) Then
                            Zmax = Tu(nn)
                            NodeMax = nn
                        End If
                    End If

                Next i
            End If
        Next k

    End Sub
    ''' <summary>
    ''' Re-renders PicImage at scale 1 through DrawExecute, keeping the axes while InitFlag is 1. It
    ''' then paints the bitmap onto the control scaled by DrawRatio and shifted by Xmove, Ymove, so
    ''' the current wheel zoom and pan stay in place after a node pick or Escape.
    ''' </summary>
    Private Sub ReDrawExe()

        PictureBox1.Image = PicImage
        Dim gr As Graphics
        gr = Graphics.FromImage(PictureBox1.Image)

        Call gr.Clear(Color.White)
        Dim hr, wr As Integer
        Call DrawExecute(gr)         ' initial-drawing
        gr.Dispose()

        gr = PictureBox1.CreateGraphics()
        ' hr and wr are the scaled sizes passed to DrawImage.
        hr = DrawRatio * PicImage.Width
        wr = DrawRatio * PicImage.Height

        gr.Clear(Color.White)
        Call gr.DrawImage(PicImage, Xmove, Ymove, hr, wr)
        gr.Dispose()

        Call Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Swaps slots k1 and k2 of Ksnum, Xside and Yside together, so each edge number stays paired
    ''' with its point.
    ''' </summary>
    Private Sub SideChange(ByVal k1 As Integer, _
                           ByVal k2 As Integer)

        Dim ksn As Integer
        Dim x1, y1 As Single

        ksn = Ksnum(k1)
        x1 = Xside(k1)
        y1 = Yside(k1)

        Ksnum(k1) = Ksnum(k2)
        Xside(k1) = Xside(k2)
        Yside(k1) = Yside(k2)

        Ksnum(k2) = ksn
        Xside(k2) = x1
        Yside(k2) = y1

    End Sub
    ''' <summary>
    ''' Returns the edge joining corners kc and kk: edge 1 for corners 1 and 2, edge 2 for 2 and 3,
    ''' edge 3 for 1 and 3. Example: kc = 3, kk = 1 sort to (1, 3) and give 3.
    ''' </summary>
    Private Sub SideNumber(ByVal kc As Integer, _
                           ByVal kk As Integer, _
                           ByRef kside As Integer)

        Dim k1, k2 As Integer

        If (kc < kk) Then
            k1 = kc
            k2 = kk
        Else
            k1 = kk
            k2 = kc
        End If

        If (k1 = 1) And (k2 = 3) Then
            kside = 3
        Else
            kside = k1
        End If

    End Sub
    ''' <summary>
    ''' Marks the min and max nodes (when KcontourPoint is set) and the right-clicked node
    ''' (KmousePoint) with circles of radius 8, and places their value labels above or below them. A
    ''' picked node equal to the min or max node is cleared so it is not shown twice. Each label
    ''' goes above a marker that is above the vertical centre of the axes and below otherwise. When
    ''' the picked node is within 120 by 60 pixels of a min/max marker, the picked node's label and
    ''' that marker's label are put on opposite sides.
    ''' </summary>
    Private Sub SpecPointDisp(ByRef gr As Graphics)

        Dim k, ks, js, iv As Integer
        Dim xa, ya, yc, zx, xc As Single
        Dim x1, y1, x2, y2, r2 As Single
        Dim sNum As String

        Dim vType(2) As String
        Dim pc(2), ispn(2) As Integer
        Dim xd(2), yd(2), zd(2) As Single

        Dim pen1 As New Pen(Color.Purple)
        pen1.Width = 3

        xc = 0.5 * (XaxisMax + XaxisMin)
        yc = 0.5 * (YaxisMax + YaxisMin)
        Call XYCalc2(Kaxis, xc, yc)
        r2 = 8

        If (KcontourPoint > 0) Then
            For k = 1 To 2
                If (k = 1) Then
                    pc(1) = NodeMin
                    zd(1) = Zmin
                    vType(1) = "最低"
                    pen1.Color = Color.Gray
                Else
                    pc(2) = NodeMax
                    zd(2) = Zmax
                    vType(2) = "最高"
                    pen1.Color = Color.Purple
                End If

                ks = pc(k)
                x1 = X(ks)
                y1 = Y(ks)
                Call XYCalc2(Kaxis, x1, y1)
                xd(k) = x1
                yd(k) = y1
                x2 = 2 * r2
                gr.DrawEllipse(pen1, x1 - r2, y1 - r2, x2, x2)
                If (KmousePoint = ks) Then
                    KmousePoint = 0
                End If
            Next k
        End If

        Dim ic As Integer
        ic = 0

        If (KmousePoint > 0) Then
            Dim k1 As Integer

            k1 = KmousePoint
            zx = Tu(k1)

            xa = X(k1)
            ya = Y(k1)
            Call XYCalc2(Kaxis, xa, ya)

            If (KcontourPoint > 0) Then

                ' The max marker is checked before the min marker, and the search stops at the
                ' first close one.
                For k = 2 To 1 Step -1
                    x2 = xa - xd(k)
                    If (Math.Abs(x2) < 120) Then
                        y2 = ya - yd(k)
                        If (Math.Abs(y2) < 60) Then
                            ic = k
                            If (y2 = 0) Then

                                If (y1 < yc) Then
                                    ispn(k) = 1
                                    iv = -1
                                Else
                                    ispn(k) = -1
                                    iv = 1
                                End If
                            ElseIf (y2 > 0) Then
                                ispn(k) = 1
                                iv = -1
                            Else
                                ispn(k) = -1
                                iv = 1
                            End If
                            Exit For
                        End If
                    End If
                Next k

            End If

        End If

        If (KcontourPoint > 0) Then

            For k = 1 To 2

                x1 = xd(k) - r2
                ' A label starting within 121 pixels of Xupper moves left to Xupper - 7 * (4 +
                ' length of its value text) when that is further left. Example: a 6-character
                ' value gives Xupper - 70.
                If (Xupper - x1 < 121) Then
                    js = Len(Str(zd(k)))
                    x2 = Xupper - 7 * (4 + js)
                    If (x2 < x1) Then
                        x1 = x2
                    End If
                End If

                If (ic = 0) Then
                    If (yd(k) < yc) Then
                        ispn(k) = 1
                    Else
                        ispn(k) = -1
                    End If
                End If

                If (ispn(k) = 1) Then
                    y1 = yd(k) - 2 * r2 - 10
                Else
                    y1 = yd(k) + 2 * r2
                End If

                sNum = vType(k) + Str(zd(k))           ' 15-Nov  mod

                If (k = 1) Then
                    Call DrawNodeVar(gr, 1, sNum, x1, y1)
                Else
                    Call DrawNodeVar(gr, 0, sNum, x1, y1)
                End If

            Next k

        End If

        If (KmousePoint > 0) Then

            x2 = 2 * r2
            gr.DrawEllipse(pen1, xa - r2, ya - r2, x2, x2)

            xa = xa - r2
            If (Xupper - xa < 121) Then
                js = Len(Str(zx))
                x2 = Xupper - 7 * (4 + js)
                If (x2 < xa) Then
                    xa = x2
                End If
            End If

            If (ic = 0) Then
                If (ya < yc) Then
                    iv = 1
                Else
                    iv = -1
                End If
            End If

            If (iv = 1) Then
                ya = ya - 2 * r2 - 10
            Else
                ya = ya + 2 * r2
            End If

            sNum = Str(zx)

            Call DrawNodeVar(gr, 0, sNum, xa, ya)

        End If

    End Sub
    ''' <summary>
    ''' Fills below the first line when the lone corner kc lies below it: the line's two points and
    ''' corner kc. With fill off only the line is drawn.
    ''' </summary>
    Private Sub TriAngle(ByRef gr As Graphics, _
                         ByVal kc As Integer, _
                         ByVal colorx As Color)

        If (Kcolorfill > 0) Then

            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(2)
            Xdraw(3) = Xbuf(kc)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(2)
            Ydraw(3) = Ybuf(kc)
            Call PaintExe(gr, 3, colorx, 0)

        Else                                          'if_ccol=1
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xside(1), Yside(1), Xside(2), Yside(2))
        End If

    End Sub
    ''' <summary>
    ''' Fills the band between the previous line and corner kc when the current level only touches
    ''' kc and the previous line had cut kc off.
    ''' </summary>
    Private Sub TriAngle2(ByRef gr As Graphics, _
                          ByVal kc As Integer, _
                          ByVal colorx As Color)

        If (Kcolorfill > 0) Then

            Xdraw(1) = Xsideb(1)
            Xdraw(2) = Xsideb(2)
            Xdraw(3) = Xbuf(kc)
            Ydraw(1) = Ysideb(1)
            Ydraw(2) = Ysideb(2)
            Ydraw(3) = Ybuf(kc)
            Call PaintExe(gr, 3, colorx, 0)

        Else                                          'if_ccol=1
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xbuf(kc), Ybuf(kc), Xbuf(kc), Ybuf(kc))
        End If
    End Sub
    ''' <summary>
    ''' Draws the whole triangle in one colour: painted with fill on, outlined by its three edges
    ''' otherwise.
    ''' </summary>
    Private Sub TriAngleE(ByRef gr As Graphics, _
                          ByVal colorx As Color)

        If (Kcolorfill > 0) Then
            Xdraw(1) = Xbuf(1)
            Xdraw(2) = Xbuf(2)
            Xdraw(3) = Xbuf(3)
            Ydraw(1) = Ybuf(1)
            Ydraw(2) = Ybuf(2)
            Ydraw(3) = Ybuf(3)
            Call PaintExe(gr, 3, colorx, 0)
        Else
            Dim pen1 As New Pen(colorx)
            gr.DrawLine(pen1, Xbuf(1), Ybuf(1), Xbuf(2), Ybuf(2))
            gr.DrawLine(pen1, Xbuf(2), Ybuf(2), Xbuf(3), Ybuf(3))
            gr.DrawLine(pen1, Xbuf(3), Ybuf(3), Xbuf(1), Ybuf(1))
        End If
    End Sub
    ''' <summary>
    ''' Copies X, Y and Tu of the three nodes in Knum into Xdumy, Ydumy and Zdumy. Node 0 is the
    ''' element centre stored by IsoDraw.
    ''' </summary>
    Private Sub TriAngleSet()

        Dim k, m As Integer

        For k = 1 To 3
            m = Knum(k)
            Xdumy(k) = X(m)
            Ydumy(k) = Y(m)
            Zdumy(k) = Tu(m)
        Next k

    End Sub
    ''' <summary>
    ''' For a level touching only the corner at Xside(1), finds that corner j1 and compares it with
    ''' the first other corner among corners 1 and 2. icc = 1 when that corner is lower. Because no
    ''' edge is crossed, the two other corners lie on the same side, so one comparison settles
    ''' whether the triangle lies below the level.
    ''' </summary>
    Private Sub ZvalueCheck(ByRef icc As Integer)

        Dim j, j1 As Integer

        For j = 1 To 3
            If (Xbuf(j) = Xside(1)) And _
            (Ybuf(j) = Yside(1)) Then
                j1 = j
                Exit For
            End If
        Next j


        For j = 1 To 2
            If (j <> j1) Then

                If (Zdumy(j) < Zdumy(j1)) Then
                    icc = 1
                Else
                    icc = 0
                End If
                Exit For
            End If
        Next j

    End Sub
    ''' <summary>
    ''' The left button starts a rubber-band selection and the middle button starts a pan. The right
    ''' button passes the click to MousePointSearch and redraws with the node it returns marked.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown

        Dim zx, zy, vc1, vc2 As Single
        Dim k As Integer

        Select Case e.Button

            Case MouseButtons.Left
                ' The tests are strict, so presses on the edge pixels of the box are ignored.
                If (e.X > 0) And (e.Y > 0) Then
                    If (e.X < PictureBox1.Width) And (e.Y < PictureBox1.Height) Then
                        Xmb = e.X
                        Ymb = e.Y
                        ' Slot 0 keeps the press point for MouseMove. Both corners start there, so a
                        ' click without a drag gives an empty rectangle.
                        Xmouse(0) = Xmb
                        Ymouse(0) = Ymb
                        Xmouse(1) = Xmb
                        Ymouse(1) = Ymb
                        Xmouse(2) = Xmb
                        Ymouse(2) = Ymb
                        KmouseDrag = 1
                    End If
                End If

            Case MouseButtons.Middle
                If (e.X > 0) And (e.Y > 0) Then
                    If (e.X < PictureBox1.Width) And (e.Y < PictureBox1.Height) Then
                        Xm0 = e.X
                        Ym0 = e.Y
                        Xm1 = e.X
                        Ym1 = e.Y
                    End If
                End If

            Case MouseButtons.Right
                ' Undoes the pan and the wheel zoom so MouseCalc receives bitmap pixel
                ' coordinates.
                vc1 = (e.X - Xmove) / DrawRatio
                vc2 = (e.Y - Ymove) / DrawRatio
                Call MouseCalc(vc1, zx, vc2, zy)
                Call MousePointSearch(KE1, KE2, k, zx, zy)
                KmousePoint = k
                Call ReDrawExe()
        End Select
    End Sub
    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, _
                                       ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter

        ' Gives the picture box input focus so its MouseWheel handler receives the wheel.
        PictureBox1.Select()

    End Sub
    ''' <summary>
    ''' On a left drag it erases the previous frame (when KmouseDrag is 2) and draws the new one. On
    ''' a middle drag, once the pointer is more than 5 pixels in x or y away from both the press
    ''' point and the last drawn point, it repaints the scaled bitmap shifted by the drag distance.
    ''' Xmove and Ymove are left unchanged until MouseUp commits them.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, _
               ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        Dim ix, ic As Integer

        If (e.Button = MouseButtons.Left) Then

            If (e.X <> Xmb) Or (e.Y <> Ymb) Then
                If (e.X > 0) And (e.Y > 0) Then
                    If (e.X < PictureBox1.Width) And (e.Y < PictureBox1.Height) Then

                        If (KmouseDrag > 1) Then
                            Call DrawFocusRect2()            '  一足前の矩形を消去
                            KmouseDrag = 1
                        End If

                        Xmb = e.X
                        Ymb = e.Y
                        ' The corners are ordered afresh from the press point on every move, so a
                        ' drag up or to the left keeps its start corner.
                        Xmouse(1) = Xmouse(0)
                        Ymouse(1) = Ymouse(0)
                        Xmouse(2) = Xmb
                        Ymouse(2) = Ymb

                        If (Xmouse(1) > Xmouse(2)) Then
                            ic = Xmouse(1)
                            Xmouse(1) = Xmouse(2)
                            Xmouse(2) = ic
                        End If

                        If (Ymouse(1) > Ymouse(2)) Then
                            ic = Ymouse(1)
                            Ymouse(1) = Ymouse(2)
                            Ymouse(2) = ic
                        End If

                        XYfocus.X = Xmouse(1)
                        XYfocus.Y = Ymouse(1)
                        XYfocus.Width = Xmouse(2) - Xmouse(1)
                        XYfocus.Height = Ymouse(2) - Ymouse(1)

                        Call DrawFocusRect2()

                        KmouseDrag = 2

                    End If
                End If
            End If

        ElseIf (e.Button = MouseButtons.Middle) Then

            ix = 5
            If (Math.Abs(e.X - Xm0) > ix) Or _
            (Math.Abs(e.Y - Ym0) > ix) Then
                If (Math.Abs(e.X - Xm1) > ix) Or _
                (Math.Abs(e.Y - Ym1) > ix) Then
                    If (e.X > 0) And (e.Y > 0) Then
                        If (e.X < PictureBox1.Width) And (e.Y < PictureBox1.Height) Then

                            Xm1 = e.X
                            Ym1 = e.Y

                            Dim xx, yy As Single
                            Dim hr, wr As Integer

                            xx = Xmove + Xm1 - Xm0
                            yy = Ymove + Ym1 - Ym0

                            Dim gr As Graphics
                            gr = PictureBox1.CreateGraphics()
                            hr = DrawRatio * PicImage.Width
                            wr = DrawRatio * PicImage.Height

                            gr.Clear(Color.White)
                            Call gr.DrawImage(PicImage, xx, yy, hr, wr)
                            gr.Dispose()

                        End If
                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' On a left release it erases the frame and asks whether to zoom into the selection. On yes
    ''' the corners are converted to bitmap pixels, and MouseCalc2 and ElemSearch2 choose the
    ''' elements inside. If ElemSearch2 returns KE1 &lt; 1, the earlier range and KdrawElem flags
    ''' are restored from the copy. A zoom rebuilds the bitmap and redraws with InitFlag 0 so the
    ''' axes and range fit the selection; otherwise the current view is simply redrawn. On a middle
    ''' release the pan offset is committed.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, _
                        ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp

        Dim ic, j, i1, i2 As Integer
        Dim vc1, vc2, vc3, vc4 As Single
        Dim gr As Graphics

        If (e.Button = MouseButtons.Left) Then
            gr = PictureBox1.CreateGraphics()

            ic = 0
            Call DrawFocusRect(gr)
            vc1 = Xmouse(1)
            vc2 = Ymouse(1)
            vc3 = Xmouse(2)
            vc4 = Ymouse(2)

            Dim ist As Integer
            ist = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")

            If (ist = MsgBoxResult.Yes) Then

                Xmouse(1) = (vc1 - Xmove) / DrawRatio
                Ymouse(1) = (vc2 - Ymove) / DrawRatio
                Xmouse(2) = (vc3 - Xmove) / DrawRatio
                Ymouse(2) = (vc4 - Ymove) / DrawRatio

                Call MouseCalc2()
                i1 = KE1
                i2 = KE2

                ' Saves the flags of the current range so they can be put back if the search finds
                ' no element.
                Dim kx(Nelem) As Integer
                For j = i1 To i2
                    kx(j) = KdrawElem(j)
                Next j

                Call ElemSearch2(KE1, KE2)

                If (KE1 < 1) Then
                    MsgBox("拡大する要素がありません！", , "操作エラー")
                    KE1 = i1
                    KE2 = i2
                    For j = i1 To i2
                        KdrawElem(j) = kx(j)
                    Next j
                Else
                    ic = 1
                End If

            End If

            If (ic = 0) Then
                Call ReDrawExe()
            Else
                ' KspecR = -1 hides the centre line in the zoomed view until Show All resets it.
                KspecR = -1
                KmouseDrag = 0
                InitFlag = 0
                PicImage.Dispose()
                PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                Call InitDrawExe()
            End If

            KmouseDrag = 0
            gr.Dispose()

        ElseIf (e.Button = MouseButtons.Middle) Then
            Xmove = Xmove + Xm1 - Xm0
            Ymove = Ymove + Ym1 - Ym0
        End If

    End Sub
    ''' <summary>
    ''' Scales the shown bitmap by 1.1 or 0.9 per wheel event, whatever the size of Delta, and keeps
    ''' the bitmap pixel under the cursor in place. The offset becomes e.X - zb * (e.X - Xmove).
    ''' Example: Xmove 0, cursor at 100 and a forward turn give Xmove = -10, and pixel 100 drawn at
    ''' 1.1 scale lands at 100 again. The bitmap is not re-rendered.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel

        If (e.Delta <> 0) Then

            Dim ix, iy As Integer
            Dim zb As Single

            ix = e.X - Xmove
            iy = e.Y - Ymove

            Dim gr As Graphics
            gr = PictureBox1.CreateGraphics()

            If (e.Delta > 0) Then
                zb = 1.1
            Else
                zb = 0.9
            End If

            DrawRatio = zb * DrawRatio
            Xmove = e.X - zb * ix
            Ymove = e.Y - zb * iy

            Dim hr, wr As Integer

            hr = DrawRatio * PicImage.Width
            wr = DrawRatio * PicImage.Height

            gr.Clear(Color.White)
            Call gr.DrawImage(PicImage, Xmove, Ymove, hr, wr)
            gr.Dispose()

        End If

    End Sub
    ''' <summary>
    ''' Prints the title, the range line, the cycle/step and time lines when results are loaded
    ''' (Mstat &gt; 0), and the rotation note when Kaxis &gt; 0. Below the text it prints the
    ''' picture at 720 by 450.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, _
                             ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim str As String
        Dim gr As Graphics
        Dim y As Integer

        gr = e.Graphics
        ' Mono places text in points whatever PageUnit is. Points scaled by 0.72 are the 1/100 inch
        ' of the default Display unit, so text and picture keep one layout.
        gr.PageUnit = GraphicsUnit.Point
        gr.ScaleTransform(0.72F, 0.72F)

        Dim fontH As New Font("ＭＳ ゴシック", 12)
        Dim font1 As New Font("ＭＳ ゴシック", 10)
        Dim brush As New SolidBrush(Color.Black)


        gr.DrawString(Title, fontH, brush, 20, 20)
        gr.DrawString(LabBuf, font1, brush, 20, 40)

        y = 40

        If (Mstat > 0) Then
            ' The cycle and step line is printed for a cyclic run (Nstep > 1), as on screen.
            If (Nstep > 1) Then
                str = Lab4Buf
                y = y + 20
                gr.DrawString(str, font1, brush, 20, y)
            End If
            str = Lab5Buf
            y = y + 20
            gr.DrawString(str, font1, brush, 20, y)
        End If

        If (Kaxis > 0) Then
            str = "    ＜右直角回転で表示＞"
            y = y + 20
            gr.DrawString(str, font1, brush, 20, y)
        End If


        y = y + 20
        ' Each printed line adds 20 to y, so the picture starts below the last line. It is the
        ' bitmap as rendered, without wheel zoom or pan.
        gr.DrawImage( _
                  PictureBox1.Image, 20, y, 720, 450)

    End Sub
    Private Sub Th2DPos2_KeyPress(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Escape (character 27) clears the picked-node marker and redraws.
        If (AscW(e.KeyChar) = 27) And (KmousePoint > 0) Then
            KmousePoint = 0
            Call ReDrawExe()
        End If

    End Sub
    ''' <summary>
    ''' Sizes the mouse arrays and the level tables (NDisp + 1 entries), lays out the window and
    ''' loads the nodal values for the selected result. It then builds the label texts, creates the
    ''' first bitmap and draws it. Mstat 0 loads nothing. With a single step (Nstep = 1) it reads
    ''' block Ktime; otherwise it reads the block for Kcycle and Kstep.
    ''' </summary>
    Private Sub Th2DPos2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim n As Integer
        Dim sX As String
        Dim zx, tx As Single

        ReDim Xmouse(2), Ymouse(2)
        ReDim Zstd(NDisp)
        ReDim Kstd(NDisp)
        sX = ""

        If (Kscreen = 0) Then
            DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(ClientSize.Width - 176, ClientSize.Height - 112)

        Else
            SetDesktopBounds(0, 0, 912, 603)
            PictureBox1.Size = New Size(720, 450)
        End If

        Label1.Text = Title

        If (Kaxis > 0) Then        ' check mark-----      <-- add   15-Nov
            Label3.Visible = True
        Else
            Label3.Visible = False
        End If

        If (Mstat = 0) Then
            Lab4Buf = ""         'cyc, step
            Lab5Buf = ""         ' time
        ElseIf (Nstep = 1) Then
            ' Example: TimeMax 100, Ktime 3 and Ntime 10 give time 30.
            tx = TimeMax * Ktime / Ntime
            Lab5Buf = "時間＝" + Str(tx)
            Call CfileInp2U(Ktime, Fy)
            Lab4Buf = ""
        Else
            ' Elapsed time for a cyclic run is the sum of all step lengths times the completed
            ' cycles, plus the steps done in the current cycle. Example: steps 2, 3, 5 with Kcycle
            ' 3 and Kstep 2 give 10 * 2 + 5 = 25.
            zx = 0
            For n = 1 To Nstep
                zx = zx + TimeStep(n)
            Next n
            zx = zx * (Kcycle - 1)
            For n = 1 To Kstep
                zx = zx + TimeStep(n)
            Next n
            Lab5Buf = "時間＝" + Str(zx)
            sX = "サイクル番号＝" + Str(Kcycle)
            Call CfileInp3U(Kcycle, Kstep, Fy)
            Lab4Buf = sX + "、   ステップ番号＝" + Str(Kstep)
        End If

        If (KcomSide = 0) Then            ' add 15-Nov
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If

        KmouseDrag = 0
        InitFlag = 0
        KmousePoint = 0

        ' DrawAreaSet sets the margins before the first draw, and the bitmap matches the picture
        ' box size chosen above.
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)

        Call InitDrawExe()

    End Sub
    ''' <summary>
    ''' After the first draw, enforces a 912 by 603 minimum window, resizes the picture box and
    ''' rebuilds the bitmap. It redraws with InitFlag 0 so the axes fit the new area, and resets
    ''' zoom and pan. The InitFlag test skips resize events that arrive before InitDrawExe has
    ''' finished once.
    ''' </summary>
    Private Sub Th2DPos2_ResizeEnd(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) Handles Me.ResizeEnd

        Dim gr As Graphics

        If (InitFlag > 0) Then
            If (Width < 912) Then
                Width = 912
            End If
            If (Height < 603) Then
                Height = 603
            End If
            PictureBox1.Size = New Size(ClientSize.Width - 176, ClientSize.Height - 112)
            If (Kaxis > 0) Then
                Label3.Visible = True
            Else
                Label3.Visible = False
            End If
            InitFlag = 0
            PicImage.Dispose()
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            gr = Graphics.FromImage(PictureBox1.Image)
            Call DrawAreaSet()
            gr.Clear(Color.White)
            Call DrawExecute(gr)
            DrawRatio = 1
            Xmove = 0
            Ymove = 0
            gr.Dispose()
            InitFlag = 1

        End If

    End Sub
    ''' <summary>
    ''' Selects outline drawing (KcomSide 0) and saves the option through OptFileOut. The picture
    ''' changes at the next redraw.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) Handles RadioButton1.Click

        KcomSide = 0
        Call OptFileOut()

    End Sub
    ''' <summary>
    ''' Selects drawing of every element's sides (KcomSide 1) and saves the option. The picture
    ''' changes at the next redraw.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) Handles RadioButton2.Click

        KcomSide = 1
        Call OptFileOut()

    End Sub
End Class
