' Main menu form of a two-dimensional thermal analysis program. Each menu item sets shared mode
' values such as InOut, Mstat, KindBatch or KindPost and then opens the form that reads them, so
' those values must be assigned before Show. Many items first call DataStoreCheck and stop when it
' returns vbNo, leaving the shared state as it was. On load the form fills the description label,
' seeds and reads the three options, and builds the six recent-file entries; each option toggle
' writes the options back. A batch tool sets the initial temperature of every node of the elements
' of one chosen material.
Imports System.ComponentModel

Public Class Th2DMenu

    Private Sub MatTempSet()
        Dim sTitle, sMsg As String
        Dim iMatB, iElem, NodeNo, iNode As Integer
        Dim TBtemp As Single
        Dim SDummy As String
        '（メニュー）材料番号による初期温度の一括設定
        sMsg = "一括設定する材料番号を入力してください。"
        sTitle = "材料番号の指定"
        Try
            SDummy = InputBox(sMsg, sTitle)
            If SDummy = "" Then
                Exit Sub
            End If
            ' Val reads the leading number and CInt rounds it, so "2.6" selects material 3. Text
            ' with no leading digits gives 0, which the range check below rejects. A value too
            ' large for Integer lands in Catch, and the sub exits with no message.
            iMatB = CInt(Val(SDummy))
        Catch
            Exit Sub
        End Try
        If iMatB < 1 Or iMatB > Nmat Then
            MsgBox("材料番号が間違っています！", , "データエラー")
            Exit Sub
        End If
        sMsg = "一括設定の初期温度を入力してください。"
        sTitle = "初期温度の入力"
        Try
            SDummy = InputBox(sMsg, sTitle)
            If SDummy = "" Then
                Exit Sub
            End If
            ' The temperature is not range-checked. A blank entry cancels, but text such as "abc"
            ' sets a temperature of 0 because Val returns 0.
            TBtemp = Val(SDummy)
        Catch
            Exit Sub
        End Try
        ' The assignment is made per node, so a node shared with an element of another material
        ' also receives TBtemp. A node visited twice simply gets the same value again.
        For iElem = 1 To Nelem
            If NumMat(iElem) = iMatB Then
                ' Each element has 8 nodes.
                For iNode = 1 To 8
                    NodeNo = NNelem(iElem, iNode)
                    TempInit(NodeNo) = TBtemp
                Next iNode
            End If
        Next iElem
        ' Marking the data as changed makes MenuEnd warn before quitting without a save.
        KdataChange = 1
        MsgBox("指定材料の初期温度を一括設定しました！", , "設定完了")
    End Sub

    Private Sub RoundTreat(ByVal kind As Integer,
                           ByVal nb As Integer, ByRef zb As Single)
        'データの丸め処理
        '   入力：
        '       kind(Integer): =0丸め処理（小数点）    =1:10のn乗設定（nは正整数、負整数）
        '       nb(Integer)  : kind=0 nの場合は、-5<n<0, kind=1 nの場合（-5<n<5)
        '   入出力：
        '       zb(Single)   : 入力された数値
        Dim Im As Integer
        ' Both branches scale zb so the kept digits become whole, round with CInt, then scale
        ' back. CInt rounds ties to the even integer. Kind 0 uses -nb as the exponent and kind 1
        ' uses nb, so kind=0, nb=-2 matches kind=1, nb=2. Example: 3.14159 becomes 314.159, then
        ' 314, then 3.14; 0.125 becomes 12.5, then 12, then 0.12. The scaled value must fit in an
        ' Integer, or CInt throws.
        If kind = 0 Then
            'nb：小数点以下有効桁数８桁以内
            Im = CInt(CSng(zb * 10 ^ (-nb)))
            zb = CSng(Im * 10 ^ (nb))
        Else
            'nb：10の整数乗
            Im = CInt(CSng(zb * 10 ^ (nb)))
            zb = CSng(Im * 10 ^ (-nb))
        End If
        Return
    End Sub

    ''' <summary>
    ''' AnalDat6 takes no arguments, so Fm and InOut must be set before the form is shown. As for
    ''' データファイル読み込み, unsaved changes are confirmed first, and No leaves everything as it was.
    ''' </summary>
    Private Sub UFileBOpen(i As Integer)
        'データファイルを開く（入出力指定なし）
        '『最近使用したファイル』からのデータを読み込みのみ(InOut=0)で設定
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then Exit Sub
        ' Fm comes from slot i of UFileB, so i is 1 to 6. The six UseFileB handlers each pass
        ' their own index, and UFileBtreat disables empty slots, so a blank entry cannot be
        ' clicked.
        Fm = UFileB(i)
        InOut = 0
        Dim Form02 As New AnalDat6
        Form02.Show()
        Return
    End Sub

    ''' <summary>
    ''' Rebuilds the six recent-file items from UFileB(1..6). A filled slot becomes an enabled item
    ''' captioned with its index and path; an empty slot is disabled with no caption. Clearing
    ''' KnewUFileB at the end makes the Popup handler skip the rebuild until the flag is set above 0
    ''' again.
    ''' </summary>
    Private Sub UFileBtreat()
        If UFileB(1) <> "" Then
            UseFileB1.Enabled = True
            UseFileB1.Text = "1: " & UFileB(1)
        Else
            UseFileB1.Enabled = False
            UseFileB1.Text = ""
        End If
        If UFileB(2) <> "" Then
            UseFileB2.Enabled = True
            UseFileB2.Text = "2: " & UFileB(2)
        Else
            UseFileB2.Enabled = False
            UseFileB2.Text = ""
        End If
        If UFileB(3) <> "" Then
            UseFileB3.Enabled = True
            UseFileB3.Text = "3: " & UFileB(3)
        Else
            UseFileB3.Enabled = False
            UseFileB3.Text = ""
        End If
        If UFileB(4) <> "" Then
            UseFileB4.Enabled = True
            UseFileB4.Text = "4: " & UFileB(4)
        Else
            UseFileB4.Enabled = False
            UseFileB4.Text = ""
        End If
        If UFileB(5) <> "" Then
            UseFileB5.Enabled = True
            UseFileB5.Text = "5: " & UFileB(5)
        Else
            UseFileB5.Enabled = False
            UseFileB5.Text = ""
        End If
        If UFileB(6) <> "" Then
            UseFileB6.Enabled = True
            UseFileB6.Text = "6: " & UFileB(6)
        Else
            UseFileB6.Enabled = False
            UseFileB6.Text = ""
        End If
        KnewUFileB = 0
        Return
    End Sub

    Private Sub MenuFile0_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuFile0.Click
        '直前の入出力ファイルを確認後、データファイルを開く
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        ' An iflag of vbNo stops the action before any shared value is changed.
        If iflag = vbNo Then
            Exit Sub
        End If
        ' InOut selects the AnalDat6 mode: 0 here reads, MenuFile3 uses 1 to save and MenuFile9
        ' uses 2 to convert.
        InOut = 0
        Dim Form02 As New AnalDat6
        Form02.Show()
    End Sub

    Private Sub MenuFile1_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuFile1.Click
        '入力データの入力・変更
        Dim Form03 As New Th2DDat1
        Form03.Show()
    End Sub

    Private Sub MenuFile3_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuFile3.Click
        '解析データのファイルへの保存
        InOut = 1
        ' No DataStoreCheck is made here, so the save form opens without the unsaved-change
        ' prompt.
        Dim Form02 As New AnalDat6
        Form02.Show()
    End Sub

    Private Sub MenuFile5_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuFile5.Click
        'Therm2D図形の作成
        Dim Form05 As Th2DDraw
        Call Elem2DPrep() '要素分割の分析を行う
        ' Th2DDraw is created only after Elem2DPrep has run.
        Form05 = New Th2DDraw
        Form05.Show()
    End Sub

    Private Sub MenuFile6_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuFile6.Click
        '構造モデルの移動
        Dim Form06 As New AnalDat8
        Form06.Show()
    End Sub

    Private Sub MenuFile7_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuFile7.Click
        '構造の合成
        Dim Form07 As New Th2DDat9
        Form07.Show()
    End Sub

    Private Sub MenuFile8_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuFile8.Click
        'データチェック
        Dim ier As Integer
        ' Mode 1 is passed to DataCheck; ier is not examined afterwards.
        Call DataCheck(1, ier)
    End Sub

    Private Sub MenuFile9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFile9.Click
        '（メニュー）FEM2Dファイルの読み込みとTherm2Dへの変換
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then
            Exit Sub
        End If
        InOut = 2   '変換のためのConvert2Dが呼び出される（アウトプット有）
        Dim Form05 As New AnalDat6
        Form05.Show()
    End Sub

    Private Sub Th2D_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s0, SFEM, SDATA As String
        DirOpen = Application.StartupPath
        ' Ndim and Mprop are reset to 1 and 3 on every start.
        Ndim = 1
        Mprop = 3
        s0 = "＜問題タイプ＞"
        SDATA = "1)２次元    2)軸対称体"
        SFEM = "定常、非定常とも可"
        Dim SFEM2d, SFEM3d, SBUND As String
        SFEM2d = "四角形８節点ｱｲｿﾊﾟﾗﾒﾄﾘｯｸ要素使用"
        SBUND = "［境界］温度、熱流束、熱伝達、熱放射"
        Cr = vbCrLf
        SFEM = s0 + Cr + SDATA + Cr + SFEM
        Label1.Text = SFEM & Cr & Cr & SFEM2d & Cr & Cr & SBUND &
                      Cr & "        内部発熱も可能"
        '解析オプションの初期化とオプションファイルへの保存
        'Koption構成 Koption(1):バックアップファイル作成（0:作成しない 1:作成する）
        '            Koption(2):要素入力画面の表示（0:表示しない 1:する）
        '            Koption(3):節点入力画面の表示（0:表示しない 1: 〃 ）
        For i = 1 To 3
            ' All three options default to 1 before OptFileIn, so any option it does not overwrite
            ' stays on.
            Koption(i) = 1
        Next i
        Call OptFileIn() ' 初期データの呼び出し）
        If Koption(1) > 0 Then MenuOpt1.Checked = True
        If Koption(2) > 0 Then MenuOpt2.Checked = True
        If Koption(3) > 0 Then MenuOpt3.Checked = True
        '最近使用したデータファイル名(UFileB())を呼び出し、処理
        Call UseFileBIn()
        UFileBtreat()
    End Sub

    Private Sub MenuCal0_Click(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles MenuCal0.Click
        '直前の入出力ファイルを確認後、定常解析作業窓へ
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then
            Exit Sub
        End If
        ' A steady run is refused when Nrad or NradG is positive. The check comes after
        ' DataStoreCheck, so the user may answer the save prompt and still be stopped here.
        If Nrad > 0 Or NradG > 0 Then
            MsgBox("熱放射がある場合は非定常解析になります！", , "条件エラー")
            Exit Sub
        End If
        Mstat = 0
        ' Mstat 0 is steady and 1 is transient; KindBatch 0 opens Th2DCalc and 1 opens Th2DCalB.
        ' The four Cal items cover every pairing.
        KindBatch = 0
        Dim Form10 As New Th2DCalc
        Form10.Show()
    End Sub

    Private Sub MenuCal1_Click(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles MenuCal1.Click
        '直前の入出力ファイルを確認後、非定常解析作業窓へ
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then
            Exit Sub
        End If
        Mstat = 1
        KindBatch = 0
        ' The KmatDumy, KdumyStart and RateDumy settings are reset on each transient start, so
        ' values from an earlier run never carry into the next one.
        KmatDumy = 0
        KdumyStart = 0
        RateDumy = 0.0001
        Dim Form20 As New Th2DCalc
        Form20.Show()
    End Sub

    Private Sub MenuCal2_Click(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles MenuCal2.Click
        '直前の入出力ファイルを確認後、定常解析作業窓（バッチ処理）へ
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then
            Exit Sub
        End If
        ' Refused with radiation, as the interactive steady run in MenuCal0.
        If Nrad > 0 Or NradG > 0 Then
            MsgBox("熱放射がある場合は非定常解析になります！", , "条件エラー")
            Exit Sub
        End If
        Mstat = 0
        KindBatch = 1
        Dim Form10 As New Th2DCalB
        Form10.Show()
    End Sub

    Private Sub MenuCal3_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles MenuCal3.Click
        '直前の入出力ファイルを確認後、非定常解析作業窓へ（バッチ処理）
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then
            Exit Sub
        End If
        Mstat = 1
        KindBatch = 1
        ' Reset to the same values as in MenuCal1, so batch and interactive transient runs start
        ' alike.
        KmatDumy = 0
        KdumyStart = 0
        RateDumy = 0.0001
        Dim Form20 As New Th2DCalB
        Form20.Show()
    End Sub

    Private Sub MenuContour_Click(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles MenuContour.Click
        '最終温度分布の表示
        KindPost = 1
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then Exit Sub
        Dim Form03 As New Th2DPost
        Form03.Show()
    End Sub

    Private Sub MenuContourS_Click(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles MenuContourS.Click
        '温度分布のスライドショー
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then Exit Sub
        KindPost = 2
        Dim Form04 As New Th2DPost
        Form04.Show()
    End Sub

    Private Sub MenuPostKD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPostKD.Click
        '解析結果の主要値表示
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then Exit Sub
        KindPost = 3
        Dim Form13 As New Th2DPost
        Form13.Show()
    End Sub

    Private Sub MenuGraphData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraphData.Click
        '（非定常）グラフ化データの作成
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then Exit Sub
        KindPost = 4
        Dim Form25 As New Th2DPost
        Form25.Show()
    End Sub

    Private Sub MenuEnd_Click(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles MenuEnd.Click
        'メニュー「終了」
        Dim smsg, stitle As String
        ' With unsaved changes, Yes ends the program at once through End, while No returns to the
        ' menu with the data kept. Without changes the program ends without asking.
        If KdataChange > 0 Then
            smsg = Fm & "ファイルが変更されていますが、保存なしでよいですか？"
            stitle = "データ変更の警告"
            If MsgBox(smsg, vbYesNo, stitle) = vbYes Then
                End
            End If
        Else
            End
        End If
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object,
                          ByVal e As System.ComponentModel.CancelEventArgs)
        KfileOK = 1 '共通領域：ファイルが指定された:1
    End Sub

    Private Sub UseFileB1_Click(sender As Object,
                                e As EventArgs) Handles UseFileB1.Click
        Call UFileBOpen(1)
    End Sub

    Private Sub UseFileB2_Click(sender As Object,
                                e As EventArgs) Handles UseFileB2.Click
        Call UFileBOpen(2)
    End Sub

    Private Sub UseFileB3_Click(sender As Object,
                                e As EventArgs) Handles UseFileB3.Click
        Call UFileBOpen(3)
    End Sub

    Private Sub UseFileB4_Click(sender As Object,
                                e As EventArgs) Handles UseFileB4.Click
        Call UFileBOpen(4)
    End Sub

    Private Sub UseFileB5_Click(sender As Object,
                                e As EventArgs) Handles UseFileB5.Click
        Call UFileBOpen(5)
    End Sub

    Private Sub UseFileB6_Click(sender As Object,
                                e As EventArgs) Handles UseFileB6.Click
        Call UFileBOpen(6)
    End Sub

    Private Sub UseFileB_Popup(sender As Object,
                               e As EventArgs) Handles UseFileB.Popup
        ' The list is rebuilt on opening only while KnewUFileB is above 0; UFileBtreat then clears
        ' the flag.
        If KnewUFileB > 0 Then
            Call UFileBtreat()
        End If
    End Sub

    Private Sub MenuVolume_Click(ByVal sender As System.Object,
                                 ByVal e As System.EventArgs) Handles MenuVolume.Click
        '全体体積の計算
        Dim iflag As Integer
        Call DataStoreCheck(iflag)
        If iflag = vbNo Then
            Exit Sub
        Else
            Dim Form06 As New Th2DVol
            Form06.Show()
        End If
    End Sub

    Private Sub MenuOpt1_Click(ByVal sender As System.Object,
                       ByVal e As System.EventArgs) Handles MenuOpt1.Click
        'オプション1：バックアップファイル作成
        If MenuOpt1.Checked = True Then
            MenuOpt1.Checked = False
            Koption(1) = 0
        Else
            MenuOpt1.Checked = True
            Koption(1) = 1
        End If
        ' The options are written out on every toggle, so the stored options match the check marks
        ' immediately.
        Call OptFileOut()
    End Sub

    Private Sub MenuOpt2_Click(ByVal sender As System.Object,
                        ByVal e As System.EventArgs) Handles MenuOpt2.Click
        '「オプション2」要素入力画面の表示の設定（するorしない）
        If MenuOpt2.Checked = True Then
            ' The check mark and Koption(2) are flipped together, keeping menu and option in step.
            MenuOpt2.Checked = False
            Koption(2) = 0
        Else
            MenuOpt2.Checked = True
            Koption(2) = 1
        End If
        Call OptFileOut()
    End Sub

    Private Sub MenuOpt3_Click(ByVal sender As System.Object,
                         ByVal e As System.EventArgs) Handles MenuOpt3.Click
        '「オプション3」節点入力画面の表示の設定（するorしない）
        If MenuOpt3.Checked = True Then
            ' The check mark and Koption(3) are flipped together, keeping menu and option in step.
            MenuOpt3.Checked = False
            Koption(3) = 0
        Else
            MenuOpt3.Checked = True
            Koption(3) = 1
        End If
        Call OptFileOut()
    End Sub

    Private Sub MenuMatTemp_Click(ByVal sender As System.Object,
                    ByVal e As System.EventArgs) Handles MenuMatTemp.Click
        '材料番号を指定して初期温度を一括設定する
        If InitData = 0 Then
            ' On the first use, TempInit(1..Npoint) is zeroed and InitData is set to 1. Later uses
            ' keep earlier values, so several materials can be set in turn. Nodes of no chosen
            ' material stay at 0.
            InitData = 1
            For iNode = 1 To Npoint
                TempInit(iNode) = 0.0
            Next iNode
        End If

        ' MatTempSet may cancel at either prompt, but the zeroing above has already taken place by
        ' then.
        Call MatTempSet()
    End Sub

    Private Sub MenuFile11_Click(ByVal sender As System.Object,
                        ByVal e As System.EventArgs) Handles MenuFile11.Click
        ' Deleting needs both elements and nodes. If either count is below 1, only the message
        ' appears and no form opens.
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", , "データエラー")
        Else
            Dim Form14 As New Th2DDel1
            Form14.Show()
        End If
    End Sub
End Class
