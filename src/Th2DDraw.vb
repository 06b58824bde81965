''' <summary>
''' Draws a two-dimensional mesh of eight-node elements from the shared Th2DCom data onto an
''' off-screen bitmap and shows it in PictureBox1, with element, node and material numbers and
''' condition markers switched by check boxes. Every full draw goes through DrawExecute. It reads
''' the controls through ParamInp, rebuilds the marker arrays with CondSet when
''' Th2DCom.KmouseDchange is set, paints the elements and records the view in a nine-slot history
''' indexed by Nstore. Mouse-wheel zoom and middle-button pan only redisplay that bitmap, scaled and
''' shifted by DrawRatio, Xmove and Ymove, and InitDrawExe resets both. A left-drag rectangle either
''' asks to zoom into the selection or, with Ctrl held, opens Th2DDraw1; a right click picks one
''' element and highlights its numbers.
''' </summary>
Public Class Th2DDraw
    ''' <summary>
    ''' Off-screen image that every full draw paints into; it is recreated whenever the picture box
    ''' changes size, and zoom and pan only copy it scaled onto the screen.
    ''' </summary>
    Dim PicImage As Bitmap
    ''' <summary>
    ''' InitFlag 0 makes the next DrawExecute recompute the axis range through AxisCheck, and
    ''' InitDrawExe sets it back to 1. The Kdisp flags hold 0 or 1 as read from the check boxes by
    ''' ParamInp.
    ''' </summary>
    Dim InitFlag, KdispBound, KdispENum, KdispLoad, KdispRad, KdispMNum, KdispPNum As Integer
    ''' <summary>
    ''' KeyCtrl is 1 after Ctrl is pressed and is read on left mouse-up. KmouseDrag is 0 when idle,
    ''' 1 after a left press and 2 while a dashed frame is on screen. KspecR is handed to AxisCheck
    ''' and becomes -1 after a rectangle zoom. Nstore is the history slot the next draw writes, 0 to
    ''' 8.
    ''' </summary>
    Dim KeyCtrl, KmouseDrag, KspecR, Nstore As Integer
    ''' <summary>
    ''' A bitmap pixel p shows on screen at Xmove + DrawRatio * p, and likewise for y. Xm0, Ym0 and
    ''' Xm1, Ym1 are the press point and latest point of a middle drag, and Xmb, Ymb the latest
    ''' point of a left drag.
    ''' </summary>
    Dim DrawRatio, Xm0, Ym0, Xm1, Ym1, Xmb, Ymb, Xmove, Ymove As Single
    Dim XYfocus As Rectangle
    ''' <summary>
    ''' Draw flag of each element per history slot, with the first index 0 to 8; Load sizes it.
    ''' </summary>
    Dim KdrawStore(,) As Integer
    ''' <summary>
    ''' View settings saved per history slot 0 to 8. KpointBound is indexed by node and KelemLoad by
    ''' element, and CondSet marks both.
    ''' </summary>
    Dim KdispBStore(8) As Integer, KdispEStore(8) As Integer, KdispLStore(8) As Integer,
        KdispMStore(8) As Integer, KdispPStore(8) As Integer, KelemLoad() As Integer,
        KE1Store(8) As Integer, KE2Store(8) As Integer, KmouseEStore(8) As Integer,
        KpointBound() As Integer, KRStore(8) As Integer, KsizeStore(8) As Integer
    ''' <summary>
    ''' Indexed by element and side 1 to 4, where side k runs from corner node 2k-1 through node 2k
    ''' to the next corner.
    ''' </summary>
    Dim KsideLoad(,) As Integer, KsideRad(,) As Integer
    ' *******************
    '     ボタンクリック
    ' *******************
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' *****************
        '     画面コピー
        ' *****************
        PrintDocument1.Print()
        ' DoEvents lets the form process pending messages, such as repaints, before the click
        ' handler returns.
        Application.DoEvents()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        '  *****************
        '     全要素再描画
        '  *****************
        Th2DCom.KE1 = 1
        Th2DCom.KE2 = Th2DCom.Nelem
        For i = 1 To Th2DCom.Nelem
            Th2DCom.KdrawElem(i) = 1
        Next
        ' A new history slot is taken, and InitFlag 0 makes AxisCheck refit the axes to the whole
        ' mesh. For example, after a zoom to elements 40 to 60, the range becomes 1 to Nelem
        ' again.
        Nstore = Nstore + 1
        InitFlag = 0
        InitDrawExe()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        '  ******************
        '     要素部分再描画
        '  ******************
        Nstore = Nstore + 1
        ' Redraws in a new history slot with the current axis range, because InitFlag is not
        ' reset; this picks up changes to the check boxes and the number size.
        InitDrawExe()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' ***************
        '     前の描画
        ' ***************
        Dim i As Integer
        ' Steps back one view: slot Nstore - 1 is restored and redrawn, and that redraw stores the
        ' same values back into it. Nothing happens once slot 0 is reached.
        If Nstore > 0 Then
            Nstore = Nstore - 1
            Th2DCom.KE1 = KE1Store(Nstore)
            Th2DCom.KE2 = KE2Store(Nstore)
            KdispENum = KdispEStore(Nstore)
            KdispPNum = KdispPStore(Nstore)
            KdispMNum = KdispMStore(Nstore)
            Th2DCom.KmouseElem = KmouseEStore(Nstore)
            Th2DCom.KnumSize = KsizeStore(Nstore)
            KspecR = KRStore(Nstore)
            KdispBound = KdispBStore(Nstore)
            KdispLoad = KdispLStore(Nstore)
            ' ParamDisp must run before the redraw, because DrawExecute reads the flags back from
            ' the controls through ParamInp; without it the current check boxes would overwrite
            ' the restored flags. KdispRad is not kept in the history, so CheckBox7 keeps its
            ' state.
            ParamDisp()
            ' Only elements in the restored KE1..KE2 range get their flags back, which is the same
            ' range DrawExecute stored.
            For i = Th2DCom.KE1 To Th2DCom.KE2
                Th2DCom.KdrawElem(i) = KdrawStore(Nstore, i)
            Next
            ' InitFlag 0 refits the axes to the restored element range.
            InitFlag = 0
            InitDrawExe()
        End If
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ' ***************
        '   画面サイズ調整
        ' ***************
        If Th2DCom.Kscreen = 0 Then
            Th2DCom.Kscreen = 1
        Else
            Th2DCom.Kscreen = 0
        End If
        Th2DCom.OptFileOut()
        If Th2DCom.Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 216, Me.ClientSize.Height - 104)
        Else
            SetDesktopBounds(0, 0, 832, 595)
            PictureBox1.Size = New Size(600, 450)
        End If
        ' Margins are reset from the new picture size before the bitmap is rebuilt and drawn.
        ' InitFlag stays as it was, so the last fitted axis range is kept, and Nstore is
        ' unchanged, so the redraw overwrites the current history entry.
        DrawAreaSet()
        PicImage.Dispose()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        InitDrawExe()
    End Sub
    ''' <summary>
    ''' Returns twice the signed area of the triangle (x1,y1), (x2,y2), (xb,yb). It is positive when
    ''' the points turn counterclockwise, negative when clockwise and 0 when they are collinear.
    ''' Example: (0,0), (1,0), (0,1) gives 0 - 0 + 1 - 0 + 0 - 0 = 1.
    ''' </summary>
    Private Sub AreaCalc(ByRef area As Single, x1 As Single, y1 As Single,
                         x2 As Single, y2 As Single, xb As Single, yb As Single)
        ' **************
        '   三角形面積
        ' **************
        area = x1 * y2 - y1 * x2 + x2 * yb - y2 * xb + xb * y1 - yb * x1
    End Sub
    ''' <summary>
    ''' Fills the marker arrays that DrawExecute reads. Nodes from Nrest go into KpointBound, sides
    ''' from Kpflux and Kpamb into KsideLoad, sides from Kprad and the MemRad groups into KsideRad,
    ''' and elements from Kelemq into KelemLoad. It only sets entries to 1, so each array must be
    ''' freshly ReDimmed, and so zeroed, before the call, as DrawExecute does.
    ''' </summary>
    Private Sub CondSet()
        ' **************
        '  境界条件設定
        ' **************
        Dim i, j, k0, k1, k2, k3, k4, k5, Nod, N1, N2, N3 As Integer
        If Th2DCom.Nbound > 0 Then
            For i = 1 To Th2DCom.Nbound
                Nod = Th2DCom.Nrest(i)
                KpointBound(Nod) = 1
            Next
        End If
        ' Each side is given as three node numbers: corner, mid-side, corner. They are compared
        ' with every element side in the element's own node order, so a side listed in the reverse
        ' direction is not found and nothing is marked.
        If Th2DCom.Nflux > 0 Then
            For j = 1 To Th2DCom.Nflux
                N1 = Th2DCom.Kpflux(j, 1)
                N2 = Th2DCom.Kpflux(j, 2)
                N3 = Th2DCom.Kpflux(j, 3)
                k0 = 0
                For k1 = 1 To Th2DCom.Nelem
                    ' k2 = 1, 3, 5, 7 are the corner positions. Side k2 takes nodes k2, k2+1 and
                    ' k2+2, and the last side wraps back to node 1, so k2 = 7 gives nodes 7, 8, 1.
                    For k2 = 1 To 7 Step 2
                        k3 = Th2DCom.NNelem(k1, k2)
                        k4 = Th2DCom.NNelem(k1, k2 + 1)
                        If k2 = 7 Then
                            k5 = Th2DCom.NNelem(k1, 1)
                        Else
                            k5 = Th2DCom.NNelem(k1, k2 + 2)
                        End If
                        If (N1 = k3 And N2 = k4 And N3 = k5) Then
                            ' Turns the starting corner into a side number: k2 = 1, 3, 5, 7 gives
                            ' 1, 2, 3, 4.
                            k0 = Int((k2 + 1) / 2)
                            KsideLoad(k1, k0) = 1
                            ' -1 tells the element loop to stop, so only the first element holding
                            ' this side in this order is marked.
                            k0 = -1
                            Exit For
                        End If
                    Next k2
                    If k0 < 0 Then
                        Exit For
                    End If
                Next k1
            Next j
        End If
        ' Same search as for Kpflux, also marking KsideLoad.
        If Th2DCom.Namb > 0 Then
            For j = 1 To Th2DCom.Namb
                N1 = Th2DCom.Kpamb(j, 1)
                N2 = Th2DCom.Kpamb(j, 2)
                N3 = Th2DCom.Kpamb(j, 3)
                k0 = 0
                For k1 = 1 To Th2DCom.Nelem
                    For k2 = 1 To 7 Step 2
                        k3 = Th2DCom.NNelem(k1, k2)
                        k4 = Th2DCom.NNelem(k1, k2 + 1)
                        If k2 = 7 Then
                            k5 = Th2DCom.NNelem(k1, 1)
                        Else
                            k5 = Th2DCom.NNelem(k1, k2 + 2)
                        End If
                        If (N1 = k3 And N2 = k4 And N3 = k5) Then
                            k0 = Int((k2 + 1) / 2)
                            KsideLoad(k1, k0) = 1
                            k0 = -1
                            Exit For
                        End If
                    Next k2
                    If k0 < 0 Then
                        Exit For
                    End If
                Next k1
            Next j
        End If
        ' Same search, with matches marked in KsideRad.
        If Th2DCom.Nrad > 0 Then
            For j = 1 To Th2DCom.Nrad
                N1 = Th2DCom.Kprad(j, 1)
                N2 = Th2DCom.Kprad(j, 2)
                N3 = Th2DCom.Kprad(j, 3)
                k0 = 0
                For k1 = 1 To Th2DCom.Nelem
                    For k2 = 1 To 7 Step 2
                        k3 = Th2DCom.NNelem(k1, k2)
                        k4 = Th2DCom.NNelem(k1, k2 + 1)
                        If k2 = 7 Then
                            k5 = Th2DCom.NNelem(k1, 1)
                        Else
                            k5 = Th2DCom.NNelem(k1, k2 + 2)
                        End If
                        If (N1 = k3 And N2 = k4 And N3 = k5) Then
                            k0 = Int((k2 + 1) / 2)
                            KsideRad(k1, k0) = 1
                            k0 = -1
                            Exit For
                        End If
                    Next k2
                    If k0 < 0 Then
                        Exit For
                    End If
                Next k1
            Next j
        End If
        If Th2DCom.Nqint > 0 Then
            For j = 1 To Th2DCom.Nqint
                ' Each Kelemq entry is used as an index into KelemLoad, which is sized by Nelem.
                Nod = Th2DCom.Kelemq(j)
                KelemLoad(Nod) = 1
            Next
        End If
        ' Group i holds NumRad(i) sides in MemRad(i, j, 1..3), searched the same way as above.
        If Th2DCom.NradG > 0 Then
            For i = 1 To Th2DCom.NradG
                For j = 1 To Th2DCom.NumRad(i)
                    N1 = Th2DCom.MemRad(i, j, 1)
                    N2 = Th2DCom.MemRad(i, j, 2)
                    N3 = Th2DCom.MemRad(i, j, 3)
                    k0 = 0
                    For k1 = 1 To Th2DCom.Nelem
                        For k2 = 1 To 7 Step 2
                            k3 = Th2DCom.NNelem(k1, k2)
                            k4 = Th2DCom.NNelem(k1, k2 + 1)
                            If k2 = 7 Then
                                k5 = Th2DCom.NNelem(k1, 1)
                            Else
                                k5 = Th2DCom.NNelem(k1, k2 + 2)
                            End If
                            If (N1 = k3 And N2 = k4 And N3 = k5) Then
                                k0 = Int((k2 + 1) / 2)
                                KsideRad(k1, k0) = 1
                                k0 = -1
                                Exit For
                            End If
                        Next k2
                        If k0 < 0 Then
                            Exit For
                        End If
                    Next k1
                Next j
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Leaves a 40-pixel margin on every side of the picture. The limits depend on PictureBox1's
    ''' size, so this must run after any resize and before drawing. Example: 600 by 450 gives X 40
    ''' to 560 and Y 40 to 410.
    ''' </summary>
    Private Sub DrawAreaSet()
        Th2DCom.Xlower = 40
        Th2DCom.Xupper = PictureBox1.Width - 40
        Th2DCom.Ylower = 40
        Th2DCom.Yupper = PictureBox1.Height - 40
    End Sub
    ''' <summary>
    ''' Paints the whole view into gr and then records it in history slot Nstore. The marker arrays
    ''' are rebuilt only when KmouseDchange is set, the display flags are read from the controls on
    ''' every call, and the axis range is refitted only when InitFlag is 0.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As Graphics)
        ' ***************
        '    要素の描画
        ' ***************
        Dim Title As String
        Dim i, j, k0, k1, k2, nd0, nd1 As Integer
        Dim dx, dy, Xc, Xcb, Yc, Ycb, X0, Y0, X1, Y1 As Single
        Dim color1 As Color
        Dim shape(8), shapeb(8) As Single
        ' ReDim zeroes each array at the current mesh size. Arrays for conditions with a count of
        ' 0 stay unallocated, and the drawing code checks those counts before indexing them.
        ' Clearing KmouseDchange lets later draws reuse the markers.
        If Th2DCom.KmouseDchange > 0 Then
            If Th2DCom.Nbound > 0 Then
                ReDim KpointBound(Th2DCom.Npoint)
            End If
            If Th2DCom.Nflux > 0 Or Th2DCom.Namb > 0 Then
                ReDim KsideLoad(Th2DCom.Nelem, 4)
            End If
            If Th2DCom.Nrad > 0 Or Th2DCom.NradG > 0 Then
                ReDim KsideRad(Th2DCom.Nelem, 4)
            End If
            If Th2DCom.Nqint > 0 Then
                ReDim KelemLoad(Th2DCom.Nelem)
            End If
            CondSet()
            Th2DCom.KmouseDchange = 0
        End If
        ' Reads the controls, so a restored view must be placed in them with ParamDisp first.
        ParamInp()
        ' Val gives 0 for empty or non-numeric text, and any size below 1 falls back to 8.
        If Th2DCom.KnumSize < 1 Then
            Th2DCom.KnumSize = 8
        End If
        ' Bold numbers are about 1.2 times larger: size 8 gives 8 * 1.2 + 0.5 = 10.1.
        Th2DCom.KnumSb = Th2DCom.KnumSize * 1.2 + 0.5
        Dim fontf1 As New Font("ＭＳ ゴシック", Th2DCom.KnumSize)
        Dim fontf2 As New Font("ＭＳ ゴシック", Th2DCom.KnumSb, FontStyle.Bold)
        Dim fontf3 As New Font("ＭＳ ゴシック", 10)
        Dim brushc1 As Brush = New SolidBrush(Color.Black)
        Dim brushc2 As Brush = New SolidBrush(Color.Violet)
        Dim penc1 As New Pen(Color.Black, 3)
        ' Xc and Yc hold the DPI only for DrawScale. After that they are reused for the
        ' element-number position, and Xcb and Ycb give the material-number position.
        Xc = gr.DpiX
        Yc = gr.DpiY
        dx = Th2DCom.Xupper - Th2DCom.Xlower
        dy = Th2DCom.Yupper - Th2DCom.Ylower
        ' KspecR is -1 after a rectangle zoom, which skips the centre line for Ntype 4 and is
        ' passed on to AxisCheck.
        k0 = KspecR
        If Th2DCom.Ntype = 4 And k0 >= 0 Then
            ' *******************
            '     中心線の描画
            ' *******************
            Call Th2DCom.CenterLine(gr, Th2DCom.Kaxis)
        End If
        If InitFlag = 0 Then
            ' *******************
            '   座標軸の範囲設定
            ' *******************
            Xcb = 1.2
            ' AxisCheck gets the element range KE1..KE2, with 1.2 passed in Xcb; Xcb is reused
            ' later for label positions.
            Th2DCom.AxisCheck(k0, Th2DCom.KE1, Th2DCom.KE2, Xcb, Th2DCom.XaxisMin,
                    Th2DCom.XaxisMax, Th2DCom.YaxisMin, Th2DCom.YaxisMax)
        End If
        ' *******************
        '     draw scale
        ' *******************
        Call Th2DCom.DrawScale(Th2DCom.Kaxis, Xc, Yc, dx, dy, Th2DCom.XaxisMin, Th2DCom.XaxisMax,
        Th2DCom.YaxisMin, Th2DCom.YaxisMax)
        ' An Ntype below 4 labels the axes X and Y, otherwise R and Z; a nonzero Kaxis appends a
        ' note that the view is turned by a right angle.
        If Th2DCom.Ntype < 4 Then
            Title = "X座標 " & Str(Th2DCom.XaxisMin) & "～" & Str(Th2DCom.XaxisMax)
            Title = Title & "    Y座標 " & Str(Th2DCom.YaxisMin) & "～" & Str(Th2DCom.YaxisMax)
        Else
            Title = "R座標 " & Str(Th2DCom.XaxisMin) & "～" & Str(Th2DCom.XaxisMax)
            Title = Title & "    Z座標 " & Str(Th2DCom.YaxisMin) & "～" & Str(Th2DCom.YaxisMax)
        End If
        If Th2DCom.Kaxis > 0 Then
            Title = Title & "      ＜右直角回転で表示＞"
        End If
        gr.DrawString(Title, fontf3, brushc1, 10, 10)
        ' *****************
        '     要素の描画
        ' *****************
        For i = Th2DCom.KE1 To Th2DCom.KE2
            ' Elements in KE1..KE2 whose draw flag is 0 are skipped entirely.
            If Th2DCom.KdrawElem(i) > 0 Then
                ' *****************
                '   要素中心の決定
                ' *****************
                If KdispENum > 0 Then
                    Xc = -0.3
                    Yc = 0.3
                    Call ShapeFuncS(Xc, Yc, shape)
                End If
                If KdispMNum > 0 Then
                    Xc = 0.3
                    Yc = -0.3
                    Call ShapeFuncS(Xc, Yc, shapeb)
                End If
                ' *****************
                '    要素の塗読　
                ' *****************
                If Th2DCom.Nmat > 1 And Th2DCom.NumMat(i) > 1 Then
                    ' Fill applies only when several materials exist, and the colour follows
                    ' (NumMat - 1) Mod 7; material 2 gives 1, which is light blue. Material 1, and
                    ' any that give 0 such as 8, stay unfilled. Xdraw and Ydraw are loaded with
                    ' the eight transformed node positions first.
                    For j = 1 To 8
                        k1 = Th2DCom.NNelem(i, j)
                        Th2DCom.Xdraw(j) = Th2DCom.X(k1)
                        Th2DCom.Ydraw(j) = Th2DCom.Y(k1)
                        Call Th2DCom.XYCalc2(Th2DCom.Kaxis, Th2DCom.Xdraw(j), Th2DCom.Ydraw(j))
                    Next j
                    Select Case (Th2DCom.NumMat(i) - 1) Mod 7
                        Case 1
                            Call Th2DCom.PaintExe(gr, 8, System.Drawing.Color.LightBlue, 0)
                        Case 2
                            Call Th2DCom.PaintExe(gr, 8, System.Drawing.Color.LightGreen, 0)
                        Case 3
                            Call Th2DCom.PaintExe(gr, 8, System.Drawing.Color.LightCyan, 0)
                        Case 4
                            Call Th2DCom.PaintExe(gr, 8, System.Drawing.Color.LightPink, 0)
                        Case 5
                            Call Th2DCom.PaintExe(gr, 8, System.Drawing.Color.LightYellow, 0)
                        Case 6
                            Call Th2DCom.PaintExe(gr, 8, System.Drawing.Color.LightGray, 0)
                    End Select
                End If
                ' Elements marked in KelemLoad are filled red after the material colour, so the
                ' red covers it.
                If KdispLoad > 0 And Th2DCom.Nqint > 0 Then
                    If KelemLoad(i) > 0 Then
                        For j = 1 To 8
                            k1 = Th2DCom.NNelem(i, j)
                            Th2DCom.Xdraw(j) = Th2DCom.X(k1)
                            Th2DCom.Ydraw(j) = Th2DCom.Y(k1)
                            Call Th2DCom.XYCalc2(Th2DCom.Kaxis, Th2DCom.Xdraw(j), Th2DCom.Ydraw(j))
                        Next j
                        color1 = System.Drawing.Color.FromArgb(255, 0, 0)
                        Call Th2DCom.PaintExe(gr, 8, color1, 0)
                    End If
                End If
                ' *******************
                '   要素のライン描画
                ' *******************
                Xc = 0
                Yc = 0
                Xcb = 0
                Ycb = 0
                ' Drawing starts from node 8, so the first segment closes the outline from node 8
                ' to node 1; X1, Y1 then trail one node behind X0, Y0.
                nd1 = Th2DCom.NNelem(i, 8)
                X1 = Th2DCom.X(nd1)
                Y1 = Th2DCom.Y(nd1)
                Call Th2DCom.XYCalc2(Th2DCom.Kaxis, X1, Y1)
                For j = 1 To 8
                    nd0 = Th2DCom.NNelem(i, j)
                    If KdispENum > 0 Then
                        ' Label positions are summed in model coordinates as
                        ' shape-function-weighted node positions and transformed once after the
                        ' loop.
                        Xc = Xc + shape(j) * Th2DCom.X(nd0)
                        Yc = Yc + shape(j) * Th2DCom.Y(nd0)
                    End If
                    If KdispMNum > 0 Then
                        Xcb = Xcb + shapeb(j) * Th2DCom.X(nd0)
                        Ycb = Ycb + shapeb(j) * Th2DCom.Y(nd0)
                    End If
                    ' *****************
                    '   LINE DRAWING
                    ' *****************
                    X0 = Th2DCom.X(nd0)
                    Y0 = Th2DCom.Y(nd0)
                    Call Th2DCom.XYCalc2(Th2DCom.Kaxis, X0, Y0)
                    If KdispPNum > 0 Then
                        ' Node numbers are written at each node of each drawn element, so a shared
                        ' node is written once for every element that holds it.
                        gr.DrawString(LTrim(nd0), fontf1, brushc1, X0, Y0)
                    End If
                    ' *********************
                    '    境界条件の表示
                    ' *********************
                    If KdispBound > 0 And Th2DCom.Nbound > 0 Then
                        If KpointBound(nd0) > 0 Then
                            ' Nodes listed in Nrest get a green circle of radius 4 pixels centred
                            ' on the node.
                            k0 = 4
                            k2 = 2 * k0
                            gr.DrawEllipse(System.Drawing.Pens.Green, X0 - k0, Y0 - k0, k2, k2)
                        End If
                    End If
                    gr.DrawLine(System.Drawing.Pens.Black, X1, Y1, X0, Y0)
                    If KdispLoad > 0 Then
                        ' The segment ending at node j belongs to side Int(j/2), except that j =
                        ' 1, the segment from node 8, is on side 4; j = 3 gives k1 = 2 and side 1.
                        ' A marked side is redrawn over the black line with the 3-pixel pen, in
                        ' red.
                        If Th2DCom.Nflux > 0 Or Th2DCom.Namb > 0 Then
                            If j = 1 Then
                                k1 = 8
                            Else
                                k1 = j - 1
                            End If
                            k1 = Int((k1 + 1) / 2)
                            If KsideLoad(i, k1) > 0 Then
                                penc1.Color = Color.FromArgb(255, 0, 0)
                                gr.DrawLine(penc1, X1, Y1, X0, Y0)
                            End If
                        End If
                    End If
                    ' Same side lookup as for loads, drawn in blue for KsideRad.
                    If KdispRad > 0 Then
                        If Th2DCom.Nrad > 0 Or Th2DCom.NradG > 0 Then
                            If j = 1 Then
                                k1 = 8
                            Else
                                k1 = j - 1
                            End If
                            k1 = Int((k1 + 1) / 2)
                            If KsideRad(i, k1) > 0 Then
                                penc1.Color = Color.FromArgb(0, 0, 255)
                                gr.DrawLine(penc1, X1, Y1, X0, Y0)
                            End If
                        End If
                    End If
                    X1 = X0
                    Y1 = Y0
                Next j
                ' *******************
                '   要素数の表示
                ' *******************
                If KdispENum > 0 Then
                    ' The summed label positions are still in model coordinates, so they are
                    ' transformed here like the node positions.
                    Call Th2DCom.XYCalc2(Th2DCom.Kaxis, Xc, Yc)
                    gr.DrawString(LTrim(i), fontf2, brushc1, Xc, Yc)
                End If
                If KdispMNum > 0 Then
                    Call Th2DCom.XYCalc2(Th2DCom.Kaxis, Xcb, Ycb)
                    gr.DrawString(LTrim(Th2DCom.NumMat(i)), fontf2, brushc2, Xcb, Ycb)
                End If
            End If
        Next i
        ' *****************
        '  要素の右クリック
        ' *****************
        If Th2DCom.KE1 <= Th2DCom.KmouseElem And Th2DCom.KmouseElem <= Th2DCom.KE2 Then
            ' The right-clicked element is drawn last, on top, with all its node, element and
            ' material numbers whatever the check boxes say. A KmouseElem of 0 or outside KE1..KE2
            ' draws nothing.
            i = Th2DCom.KmouseElem
            If Th2DCom.KdrawElem(i) > 0 Then
                Xc = -0.3
                Yc = 0.3
                Call ShapeFuncS(Xc, Yc, shape)
                Xc = 0.3
                Yc = -0.3
                Call ShapeFuncS(Xc, Yc, shapeb)
                Xc = 0
                Yc = 0
                Xcb = 0
                Ycb = 0
                nd1 = Th2DCom.NNelem(i, 8)
                For j = 1 To 8
                    nd0 = Th2DCom.NNelem(i, j)
                    Xc = Xc + shape(j) * Th2DCom.X(nd0)
                    Yc = Yc + shape(j) * Th2DCom.Y(nd0)
                    Xcb = Xcb + shapeb(j) * Th2DCom.X(nd0)
                    Ycb = Ycb + shapeb(j) * Th2DCom.Y(nd0)
                    X0 = Th2DCom.X(nd0)
                    Y0 = Th2DCom.Y(nd0)
                    Call Th2DCom.XYCalc2(Th2DCom.Kaxis, X0, Y0)
                    gr.DrawString(LTrim(nd0), fontf1, brushc1, X0, Y0)
                Next
                Call Th2DCom.XYCalc2(Th2DCom.Kaxis, Xc, Yc)
                gr.DrawString(LTrim(i), fontf2, brushc1, Xc, Yc)
                Call Th2DCom.XYCalc2(Th2DCom.Kaxis, Xcb, Ycb)
                gr.DrawString(LTrim(Th2DCom.NumMat(i)), fontf2, brushc2, Xcb, Ycb)
            End If
        End If
        fontf1.Dispose()
        fontf2.Dispose()
        fontf3.Dispose()
        brushc1.Dispose()
        brushc2.Dispose()
        penc1.Dispose()
        ' *****************
        '   store the view
        ' *****************
        If Nstore > 8 Then
            ' History is full: slots 1 to 8 move down one place, slot 0 is dropped, and the
            ' current view goes into slot 8. For example, Nstore 9 after an increment becomes 8,
            ' and what was in slot 8 is now in slot 7.
            Nstore = 8
            For k1 = 1 To Nstore
                k0 = k1 - 1
                For j = 1 To Th2DCom.Nelem
                    KdrawStore(k0, j) = KdrawStore(k1, j)
                Next
                KE1Store(k0) = KE1Store(k1)
                KE2Store(k0) = KE2Store(k1)
                KdispEStore(k0) = KdispEStore(k1)
                KdispPStore(k0) = KdispPStore(k1)
                KdispMStore(k0) = KdispMStore(k1)
                KmouseEStore(k0) = KmouseEStore(k1)
                KsizeStore(k0) = KsizeStore(k1)
                KRStore(k0) = KRStore(k1)
                KdispBStore(k0) = KdispBStore(k1)
                KdispLStore(k0) = KdispLStore(k1)
            Next k1
        End If
        ' Every call stores the view at Nstore, so a caller that wants a new history entry
        ' increments Nstore first, and any other call overwrites the current entry. Only the flags
        ' in KE1..KE2 are stored.
        For k1 = Th2DCom.KE1 To Th2DCom.KE2
            KdrawStore(Nstore, k1) = Th2DCom.KdrawElem(k1)
        Next
        KE1Store(Nstore) = Th2DCom.KE1
        KE2Store(Nstore) = Th2DCom.KE2
        KdispEStore(Nstore) = KdispENum
        KdispPStore(Nstore) = KdispPNum
        KdispMStore(Nstore) = KdispMNum
        KmouseEStore(Nstore) = Th2DCom.KmouseElem
        KsizeStore(Nstore) = Th2DCom.KnumSize
        KRStore(Nstore) = KspecR
        KdispBStore(Nstore) = KdispBound
        KdispLStore(Nstore) = KdispLoad
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Draws the drag rectangle as a reversible dashed frame, so a second call with the same
    ''' corners erases it. ControlPaint works in screen coordinates, so the picture-box corners are
    ''' converted first, and they are ordered so width and height are never negative.
    ''' </summary>
    Private Sub DrawFocusRect2()
        ' **********************
        '     ｍｏｕｓｅの矩形
        ' **********************
        Dim P2, P3 As Point
        Dim Q As Rectangle
        If Th2DCom.Xmouse(1) <= Th2DCom.Xmouse(2) Then
            P2.X = Th2DCom.Xmouse(1)
            P3.X = Th2DCom.Xmouse(2)
        Else
            P2.X = Th2DCom.Xmouse(2)
            P3.X = Th2DCom.Xmouse(1)
        End If
        If Th2DCom.Ymouse(1) <= Th2DCom.Ymouse(2) Then
            P2.Y = Th2DCom.Ymouse(1)
            P3.Y = Th2DCom.Ymouse(2)
        Else
            P2.Y = Th2DCom.Ymouse(2)
            P3.Y = Th2DCom.Ymouse(1)
        End If
        P2 = PictureBox1.PointToScreen(P2)
        P3 = PictureBox1.PointToScreen(P3)
        Q.X = P2.X
        Q.Y = P2.Y
        Q.Width = P3.X - P2.X
        Q.Height = P3.Y - P2.Y
        ControlPaint.DrawReversibleFrame(Q, Color.DarkGray, FrameStyle.Dashed)
    End Sub
    ''' <summary>
    ''' Full redraw into PicImage: clears it to white, draws, then resets zoom to 1 and pan to 0. It
    ''' sets InitFlag to 1, so later draws keep the axis range until something sets the flag to 0
    ''' again.
    ''' </summary>
    Private Sub InitDrawExe()
        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        Call DrawExecute(gr)
        DrawRatio = 1.0
        InitFlag = 1
        Xmove = 0
        Ymove = 0
        gr.Dispose()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Converts a bitmap pixel (xa, ya) to model coordinates from the axis limits and XYscale. When
    ''' Cfix is below 1 the screen-vertical distance is divided by Cfix, otherwise the
    ''' screen-horizontal one is multiplied by it. With Kaxis nonzero, screen y gives model x and
    ''' screen x gives model y. Example: Kaxis 0, Cfix 1, Xlower 40, XYscale 10, XaxisMin 0 and xa =
    ''' 140 give xb = (140 - 40) / 10 = 10.
    ''' </summary>
    Private Sub MouseCalc(xa As Single, ByRef xb As Single, ya As Single, ByRef yb As Single)
        ' *************
        '  mouseの計算
        ' *************
        If Th2DCom.Cfix < 1.0 Then
            If Th2DCom.Kaxis = 0 Then
                xb = (xa - Th2DCom.Xlower) / Th2DCom.XYscale + Th2DCom.XaxisMin
                yb = (Th2DCom.Yupper - ya) / Th2DCom.XYscale / Th2DCom.Cfix + Th2DCom.YaxisMin
            Else
                xb = (ya - Th2DCom.Ylower) / Th2DCom.XYscale / Th2DCom.Cfix + Th2DCom.XaxisMin
                yb = (xa - Th2DCom.Xlower) / Th2DCom.XYscale + Th2DCom.YaxisMin
            End If
        Else
            If Th2DCom.Kaxis = 0 Then
                xb = Th2DCom.Cfix * (xa - Th2DCom.Xlower) / Th2DCom.XYscale + Th2DCom.XaxisMin
                yb = (Th2DCom.Yupper - ya) / Th2DCom.XYscale + Th2DCom.YaxisMin
            Else
                xb = (ya - Th2DCom.Ylower) / Th2DCom.XYscale + Th2DCom.XaxisMin
                yb = Th2DCom.Cfix * (xa - Th2DCom.Xlower) / Th2DCom.XYscale + Th2DCom.YaxisMin
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns in kx the first drawn element in k1..k2 that contains the model point (xb, yb), or 0
    ''' if there is none. The test treats the outline as eight straight segments and needs the point
    ''' to lie left of, or on, every one, which holds for counterclockwise node order; an element
    ''' numbered clockwise is not found.
    ''' </summary>
    Private Sub MouseElemSearch(k1 As Integer, k2 As Integer, ByRef kx As Integer,
                                xb As Single, yb As Single)
        ' ********************
        '     選択要素の探索
        ' ********************
        Dim i, j, nd1, k0 As Integer
        Dim x1, y1, x2, y2, area As Single
        kx = 0
        For i = k1 To k2
            If Th2DCom.KdrawElem(i) > 0 Then
                k0 = 0
                ' Starting from node 8 makes the first tested segment the closing one, from node 8
                ' to node 1.
                nd1 = Th2DCom.NNelem(i, 8)
                x2 = Th2DCom.X(nd1)
                y2 = Th2DCom.Y(nd1)
                For j = 1 To 8
                    x1 = x2
                    y1 = y2
                    nd1 = Th2DCom.NNelem(i, j)
                    x2 = Th2DCom.X(nd1)
                    y2 = Th2DCom.Y(nd1)
                    Call AreaCalc(area, x1, y1, x2, y2, xb, yb)
                    ' A negative area puts the point right of this segment, so it is outside; a
                    ' point exactly on a segment counts as inside.
                    If area < 0 Then
                        k0 = -1
                        Exit For
                    End If
                Next j
                If k0 = 0 Then
                    kx = i
                    Exit For
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Puts the current size and flags into the text box and check boxes, the reverse of ParamInp;
    ''' any nonzero flag checks its box.
    ''' </summary>
    Private Sub ParamDisp()
        ' *****************
        '     番号表示
        ' *****************
        TextBox1.Text = Str(Th2DCom.KnumSize)
        If KdispENum = 0 Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If
        If KdispPNum = 0 Then
            CheckBox2.Checked = False
        Else
            CheckBox2.Checked = True
        End If
        If KdispMNum = 0 Then
            CheckBox3.Checked = False
        Else
            CheckBox3.Checked = True
        End If
        ' *******************************
        '     ＢＣの表示・非表示パラメタ
        ' *******************************
        If KdispBound = 0 Then
            CheckBox4.Checked = False
        Else
            CheckBox4.Checked = True
        End If
        If KdispLoad = 0 Then
            CheckBox5.Checked = False
        Else
            CheckBox5.Checked = True
        End If
        If KdispRad = 0 Then
            CheckBox7.Checked = False
        Else
            CheckBox7.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Reads the controls into the display flags on every draw, so the controls decide these
    ''' settings. Val stops at the first character it cannot read, so "12a" gives 12.
    ''' </summary>
    Private Sub ParamInp()
        ' ******************
        '   番号表示の設定
        ' ******************
        Th2DCom.KnumSize = Val(TextBox1.Text)
        If CheckBox1.Checked = True Then
            KdispENum = 1
        Else
            KdispENum = 0
        End If
        If CheckBox2.Checked = True Then
            KdispPNum = 1
        Else
            KdispPNum = 0
        End If
        If CheckBox3.Checked = True Then
            KdispMNum = 1
        Else
            KdispMNum = 0
        End If
        ' *******************************
        '     ＢＣの表示・非表示パラメタ
        ' *******************************
        If CheckBox4.Checked = True Then
            KdispBound = 1
        Else
            KdispBound = 0
        End If
        If CheckBox5.Checked = True Then
            KdispLoad = 1
        Else
            KdispLoad = 0
        End If
        If CheckBox7.Checked = True Then
            KdispRad = 1
        Else
            KdispRad = 0
        End If
    End Sub
    ''' <summary>
    ''' Like InitDrawExe, but it keeps zoom, pan and InitFlag: it redraws the bitmap, then paints it
    ''' scaled and shifted onto the control. Nstore is not changed, so the current history entry is
    ''' overwritten.
    ''' </summary>
    Private Sub ReDrawExe()
        ' ***************
        '   要素の再描画
        ' ***************
        Dim ir, jr As Integer
        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        Call DrawExecute(gr)
        gr.Dispose()
        Dim gr1 As Graphics = PictureBox1.CreateGraphics()
        ' Scaled size of the bitmap: DrawRatio 1.21 on a 600-pixel-wide image gives 726.
        jr = CInt(DrawRatio * PicImage.Width)
        ir = CInt(DrawRatio * PicImage.Height)
        gr1.Clear(Color.White)
        gr1.DrawImage(PicImage, Xmove, Ymove, jr, ir)
        gr1.Dispose()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Quadratic eight-node serendipity shape functions at (s, t) in [-1, 1]. Odd nodes are corners
    ''' and even nodes mid-sides, counterclockwise from node 1 at (-1, -1): node 2 at (0, -1), 3 at
    ''' (1, -1), 4 at (1, 0), on to node 8 at (-1, 0). At s = t = 0 the corners get -1/4 and the
    ''' mid-sides 1/2.
    ''' </summary>
    Private Sub ShapeFuncS(s As Single, t As Single, ByRef shapeb() As Single)
        ' *********************
        ' Shape function signS
        ' *********************
        Dim ss, tt, st, ss1, st1 As Single
        ss = s * s
        tt = t * t
        st = s * t
        ss1 = ss * t
        st1 = s * tt
        shapeb(1) = (-1 + st + ss + tt - ss1 - st1) / 4
        shapeb(2) = (1 - t - ss + ss1) / 2
        shapeb(3) = (-1 - st + ss + tt - ss1 + st1) / 4
        shapeb(4) = (1 + s - tt - st1) / 2
        shapeb(5) = (-1 + st + ss + tt + ss1 + st1) / 4
        shapeb(6) = (1 + t - ss - ss1) / 2
        shapeb(7) = (-1 - st + ss + tt + ss1 - st1) / 4
        shapeb(8) = (1 - s - tt + st1) / 2
    End Sub
    ' *************************
    '     マウスボタンを押す
    ' *************************
    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDown
        Dim N0 As Integer
        Dim Xc0, Xc1, Yc0, Yc1 As Single
        Select Case e.Button
            Case MouseButtons.Left
                ' *******************
                '   mouse drag begin
                ' *******************
                If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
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
            Case MouseButtons.Middle
                ' *******************
                '   mouse drag begin
                ' *******************
                If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm0 = e.X
                    Ym0 = e.Y
                    ' The last drag point starts at the press, so a release without a drag pans
                    ' nothing.
                    Xm1 = e.X
                    Ym1 = e.Y
                End If
            Case MouseButtons.Right
                ' ******************
                '    要素の番号表示
                ' ******************
                Xc0 = (e.X - Xmove) / DrawRatio
                Yc0 = (e.Y - Ymove) / DrawRatio
                ' Xc0, Yc0 undo the pan and zoom to give a bitmap pixel, which MouseCalc turns
                ' into model coordinates. Example: e.X 200, Xmove -10 and DrawRatio 1.1 give (200
                ' + 10) / 1.1 ≈ 190.9.
                Call MouseCalc(Xc0, Xc1, Yc0, Yc1)
                Call MouseElemSearch(Th2DCom.KE1, Th2DCom.KE2, N0, Xc1, Yc1)
                ' A hit takes a new history slot and redraws in place with the highlight; a click
                ' on empty space changes nothing.
                If Not N0 = 0 Then
                    Th2DCom.KmouseElem = N0
                    Nstore = Nstore + 1
                    Call ReDrawExe()
                    If CheckBox6.Checked = True Then
                        ' Element mode; Activated, which clears a rectangle's mode, never fires
                        ' under Mono.
                        Th2DCom.KDrawDatMod = 0
                        Dim frmDataInput As New Th2DDraw1
                        frmDataInput.Show()
                    End If
                End If
        End Select
    End Sub
    Private Sub PictureBox1_MouseEnter(sender As Object, e As EventArgs) Handles PictureBox1.MouseEnter
        ' Mouse-wheel messages go to the control with focus, so this lets PictureBox1_MouseWheel
        ' fire while the pointer is over the picture.
        PictureBox1.Select()
    End Sub
    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
        Dim k0, i, j As Integer
        Dim X1, Y1 As Single
        Select Case e.Button
            Case MouseButtons.Left
                ' ********************
                '   mouse drag center
                ' ********************
                If e.X <> Xmb Or e.Y <> Ymb Then
                    ' Moves that repeat the last point, or that leave the picture, are ignored and
                    ' leave the last frame in place.
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        ' The frame from the last move is erased by drawing it again before the
                        ' new one is drawn; KmouseDrag 2 marks that a frame is showing.
                        If KmouseDrag > 1 Then
                            Call DrawFocusRect2()
                            KmouseDrag = 1
                        End If
                        Xmb = e.X
                        Ymb = e.Y
                        ' The corners are ordered afresh from the press point on every move, so a
                        ' drag up or to the left keeps its start corner.
                        Th2DCom.Xmouse(1) = Th2DCom.Xmouse(0)
                        Th2DCom.Ymouse(1) = Th2DCom.Ymouse(0)
                        Th2DCom.Xmouse(2) = Xmb
                        Th2DCom.Ymouse(2) = Ymb
                        If Th2DCom.Xmouse(1) > Th2DCom.Xmouse(2) Then
                            k0 = Th2DCom.Xmouse(1)
                            Th2DCom.Xmouse(1) = Th2DCom.Xmouse(2)
                            Th2DCom.Xmouse(2) = k0
                        End If
                        If Th2DCom.Ymouse(1) > Th2DCom.Ymouse(2) Then
                            k0 = Th2DCom.Ymouse(1)
                            Th2DCom.Ymouse(1) = Th2DCom.Ymouse(2)
                            Th2DCom.Ymouse(2) = k0
                        End If
                        XYfocus.X = Th2DCom.Xmouse(1)
                        XYfocus.Y = Th2DCom.Ymouse(1)
                        XYfocus.Width = Th2DCom.Xmouse(2) - Th2DCom.Xmouse(1)
                        XYfocus.Height = Th2DCom.Ymouse(2) - Th2DCom.Ymouse(1)
                        Call DrawFocusRect2()
                        KmouseDrag = 2
                    End If
                End If
            Case MouseButtons.Middle
                ' Panning waits until the pointer is more than 5 pixels from both the press point
                ' and the last drawn point. Example: after a press at (100, 100), a move to (103,
                ' 104) does nothing.
                k0 = 5
                If (Math.Abs(e.X - Xm0) > k0 Or Math.Abs(e.Y - Ym0) > k0) And
                           (Math.Abs(e.X - Xm1) > k0 Or Math.Abs(e.Y - Ym1) > k0) Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        ' *******************
                        '    mouse dragging
                        ' *******************
                        Xm1 = e.X
                        Ym1 = e.Y
                        ' The offset is only previewed here; MouseUp adds Xm1 - Xm0 to Xmove and
                        ' Ymove.
                        X1 = Xmove + Xm1 - Xm0
                        Y1 = Ymove + Ym1 - Ym0
                        Dim gr1 As Graphics = PictureBox1.CreateGraphics()
                        j = CInt(DrawRatio * PicImage.Width)
                        i = CInt(DrawRatio * PicImage.Height)
                        gr1.Clear(Color.White)
                        gr1.DrawImage(PicImage, X1, Y1, j, i)
                        gr1.Dispose()
                    End If
                End If
        End Select
    End Sub
    Private Sub PictureBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseUp
        Dim k0, i, jb, je, nexp As Integer
        Dim X0, X1, Y0, Y1 As Single
        Select Case e.Button
            Case MouseButtons.Left
                ' ********************
                '   mouse center up
                ' ********************
                Dim gr1 As Graphics = PictureBox1.CreateGraphics()
                nexp = 0
                Th2DCom.DrawFocusRect(gr1)
                X0 = Th2DCom.Xmouse(1)
                Y0 = Th2DCom.Ymouse(1)
                X1 = Th2DCom.Xmouse(2)
                Y1 = Th2DCom.Ymouse(2)
                ' The corners are picture-box pixels; undoing pan and zoom maps them back to
                ' bitmap pixels before MouseCalc2 uses them.
                Th2DCom.Xmouse(1) = (X0 - Xmove) / DrawRatio
                Th2DCom.Ymouse(1) = (Y0 - Ymove) / DrawRatio
                Th2DCom.Xmouse(2) = (X1 - Xmove) / DrawRatio
                Th2DCom.Ymouse(2) = (Y1 - Ymove) / DrawRatio
                Call Th2DCom.MouseCalc2()
                jb = Th2DCom.KE1
                je = Th2DCom.KE2
                ' With Ctrl held, the current draw flags are copied to KdrawElemOld and Th2DDraw1
                ' opens with KDrawDatMod 1, which makes the Activated handler redraw. KeyCtrl is
                ' then cleared, so the next drag asks about zooming.
                If KeyCtrl > 0 Then
                    For i = jb To je
                        Th2DCom.KdrawElemOld(i) = Th2DCom.KdrawElem(i)
                    Next
                    Th2DCom.KDrawDatMod = 1
                    Dim frmDataInput As New Th2DDraw1
                    frmDataInput.Show()
                    KeyCtrl = 0
                Else
                    ' The draw flags and the range are saved so that a zoom finding no element can
                    ' be undone.
                    Dim KdrawSave(Th2DCom.Nelem) As Integer
                    For i = jb To je
                        KdrawSave(i) = Th2DCom.KdrawElem(i)
                    Next
                    k0 = MsgBox("選択領域を拡大しますか？", vbYesNo, "画像の拡大")
                    If k0 = vbYes Then
                        Call Th2DCom.ElemSearch2(Th2DCom.KE1, Th2DCom.KE2)
                        ' A KE1 below 1 after ElemSearch2 means nothing was found; the saved range
                        ' and flags are put back after the warning.
                        If Th2DCom.KE1 < 1 Then
                            k0 = MsgBox("拡大する要素がありません！",
                                    vbOKOnly, "操作エラー")
                            Th2DCom.KE1 = jb
                            Th2DCom.KE2 = je
                            For i = jb To je
                                Th2DCom.KdrawElem(i) = KdrawSave(i)
                            Next
                        Else
                            nexp = 1
                        End If
                    End If
                    ' Answering No, or an empty selection, redraws at the same view. A zoom
                    ' instead takes a new history slot, rebuilds the bitmap and refits the axes
                    ' with KspecR -1.
                    If nexp = 0 Then
                        Call ReDrawExe()
                    Else
                        KspecR = -1
                        Nstore = Nstore + 1
                        KmouseDrag = 0
                        InitFlag = 0
                        PicImage.Dispose()
                        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                        Call InitDrawExe()
                    End If
                    KmouseDrag = 0
                End If
                gr1.Dispose()
            Case MouseButtons.Middle
                ' *****************
                ' mouse middle up
                ' *****************
                Xmove = Xmove + Xm1 - Xm0
                Ymove = Ymove + Ym1 - Ym0
        End Select
    End Sub
    Private Sub PictureBox1_MouseWheel(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseWheel
        ' *****************
        ' Picture scaling
        ' *****************
        If e.Delta <> 0 Then
            ' Each wheel step scales the zoom by 1.1 or 0.9 about the cursor. X0, Y0 are the
            ' cursor's offset from the image corner, and the new offset keeps the same bitmap
            ' pixel under the cursor. Example: Xmove 0, e.X 100 and a zoom in give DrawRatio 1.1
            ' and Xmove = 100 - 110 = -10; (100 + 10) / 1.1 = 100 is the pixel that was there
            ' before.
            Dim ir, jr, X0, Y0 As Integer
            Dim Ratio As Single
            X0 = e.X - Xmove
            Y0 = e.Y - Ymove
            Dim gr1 As Graphics = PictureBox1.CreateGraphics()
            If e.Delta > 0 Then
                ' *****************
                '   positive gain
                ' *****************
                Ratio = 1.1
            Else
                ' *****************
                '   negative gain
                ' *****************
                Ratio = 0.9
            End If
            DrawRatio = Ratio * DrawRatio
            Xmove = e.X - Ratio * X0
            Ymove = e.Y - Ratio * Y0
            ' Only the bitmap is stretched, so lines and text grow with the zoom; nothing is
            ' redrawn from the model.
            jr = CInt(DrawRatio * PicImage.Width)
            ir = CInt(DrawRatio * PicImage.Height)
            gr1.Clear(Color.White)
            gr1.DrawImage(PicImage, Xmove, Ymove, jr, ir)
            gr1.Dispose()
        End If
    End Sub

    Private Sub PrintDocument1_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' ******************
        '   画面をコピーする
        ' ******************
        Dim gr2 As Graphics = e.Graphics
        Dim fontf1 As New Font("ＭＳ ゴシック", 12)
        Dim brushc1 As Brush = New SolidBrush(Color.Black)
        gr2.DrawString(Th2DCom.Title, fontf1, brushc1, 20, 20)
        ' The bitmap is printed without pan or zoom, scaled into 600 by 450 below the title.
        gr2.DrawImage(PictureBox1.Image, 20, 60, 600, 450)
    End Sub

    Private Sub Th2DDraw_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Another form may change the data (KmouseDchange) or the selection (KDrawDatMod). This
        ' redraws in a new history slot and clears KDrawDatMod, while DrawExecute clears
        ' KmouseDchange once the markers are rebuilt.
        If Th2DCom.KmouseDchange > 0 Or Th2DCom.KDrawDatMod > 0 Then
            ' *****************
            '   データの変更有
            ' *****************
            Nstore = Nstore + 1
            InitDrawExe()
            Th2DCom.KDrawDatMod = 0
        End If
    End Sub

    Private Sub Th2DDraw_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If (e.Modifiers And Keys.Control) = Keys.Control Then
            ' The flag stays set until any key is released or a left drag uses it.
            KeyCtrl = 1
        End If
    End Sub

    Private Sub Th2DDraw_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' *******************
        '   右クリックの解除
        ' *******************
        If e.KeyChar = ChrW(27) And Th2DCom.KmouseElem > 0 Then
            ' Escape clears the right-click highlight and redraws at the same view, overwriting
            ' the current history entry.
            Th2DCom.KmouseElem = 0
            Call ReDrawExe()
        End If
    End Sub

    Private Sub Th2DDraw_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp
        KeyCtrl = 0
    End Sub

    Private Sub Th2DDraw_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Index 0..2; slot 0 holds the press point of a left drag, slots 1 and 2 the corners.
        Th2DCom.Xmouse = New Single(2) {}
        Th2DCom.Ymouse = New Single(2) {}
        ' These Th2DCom arrays are sized from the current mesh, with sides again numbered 1 to 4.
        ReDim Th2DCom.KAppPoint(Th2DCom.Npoint)
        ReDim Th2DCom.KAppSide(Th2DCom.Nelem, 4)
        ReDim Th2DCom.KdrawElemOld(Th2DCom.Nelem)
        If Th2DCom.Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 216, Me.ClientSize.Height - 104)
        Else
            SetDesktopBounds(0, 0, 832, 595)
            PictureBox1.Size = New Size(600, 450)
        End If
        Label1.Text = Th2DCom.Title
        ' The controls are filled before the first draw, because DrawExecute reads its flags back
        ' from them.
        Call ParamDisp()
        ' Nine history slots, 0 to 8, each with one flag per element.
        ReDim KdrawStore(8, Th2DCom.Nelem)
        Nstore = 0
        ' KmouseDchange 1 makes the first draw build the marker arrays, and InitFlag 0 makes it
        ' fit the axes.
        Th2DCom.KmouseDchange = 1
        Th2DCom.KmouseElem = 0
        KmouseDrag = 0
        InitFlag = 0
        ' The picture box is sized first, because the margins and the bitmap both take their size
        ' from it.
        DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    Private Sub CheckBox1_Click(sender As Object, e As EventArgs) Handles CheckBox1.Click
        ' The flag changes at once but nothing redraws, and ParamInp reads the box again on the
        ' next draw anyway. CheckBox4, 5 and 7 have no such handler and act only through ParamInp.
        If CheckBox1.Checked = True Then
            KdispENum = 1
        Else
            KdispENum = 0
        End If
    End Sub

    Private Sub CheckBox2_Click(sender As Object, e As EventArgs) Handles CheckBox2.Click
        If CheckBox2.Checked = True Then
            KdispPNum = 1
        Else
            KdispPNum = 0
        End If
    End Sub

    Private Sub CheckBox3_Click(sender As Object, e As EventArgs) Handles CheckBox3.Click
        If CheckBox3.Checked = True Then
            KdispMNum = 1
        Else
            KdispMNum = 0
        End If
    End Sub

    Private Sub Th2DDraw_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        ' Resizing is ignored until the first draw, and when the picture keeps its size (a move
        ' also ends here). The form is held to at least 832 by 595, and InitFlag 0 reframes the
        ' axes for the new size.
        If InitFlag > 0 And PictureBox1.Size <> New Size(Me.ClientSize.Width - 216, Me.ClientSize.Height - 104) Then
            If Me.Width < 832 Then
                Me.Width = 832
            End If
            If Me.Height < 595 Then
                Me.Height = 595
            End If
            PictureBox1.Size = New Size(Me.ClientSize.Width - 216, Me.ClientSize.Height - 104)
            InitFlag = 0
            PicImage.Dispose()
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
            ' Margins follow the new size before drawing. The steps match InitDrawExe, except that
            ' Nstore is not changed, so the current history entry is overwritten.
            DrawAreaSet()
            gr.Clear(Color.White)
            Call DrawExecute(gr)
            DrawRatio = 1.0
            Xmove = 0
            Ymove = 0
            gr.Dispose()
            InitFlag = 1
        End If
    End Sub
End Class
