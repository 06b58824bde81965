' A settings form for post-processing a two-dimensional thermal analysis, where the user picks an
' input data file (Fm) and a result file (Fy). Button1 checks that both files open and reads a
' status value (Mstat) from the result file. It then loads the input, prepares element data and,
' depending on KindPost, either shows the key results or opens another form. The file dialogs
' report a confirmed choice only through KfileOK, which the FileOk handler sets. Fm, Fy, KfileOK,
' Mstat and KindPost are shared state held outside this class.
Imports System.IO
Public Class Th2DPost


    ''' <summary>
    ''' Reads Fy from the top and discards its first line. The second line becomes Title and starts
    ''' CalcRes, and every kept line is joined with Cr.
    ''' </summary>
    Private Sub ResDataKeyDisp()
        '================================
        '   解析結果の主要値表示
        '================================
        Dim Str0 As String = ""
        Dim MyStream As StreamReader
        Dim i As Integer
        MyStream = New StreamReader(Fy)
        Str0 = MyStream.ReadLine
        Title = MyStream.ReadLine
        CalcRes = Title
        ' Skips ahead to the min/max temperature marker. CalcRes then keeps the title, the marker
        ' and the three lines after it. A file that ends without the marker is refused.
        Do
            Str0 = MyStream.ReadLine
        Loop While Str0 IsNot Nothing AndAlso Str0 <> "＜最低・最高温度データ＞"
        If Str0 Is Nothing Then
            MyStream.Close()
            MsgBox("最低・最高温度データがありません！", , "データエラー")
            Exit Sub
        End If
        CalcRes = CalcRes & Cr & Str0
        ' If the file ends within these three lines, ReadLine returns Nothing and the & operator
        ' appends it as empty text.
        For i = 1 To 3
            Str0 = MyStream.ReadLine
            CalcRes = CalcRes & Cr & Str0
        Next i
        CalcRes = CalcRes & Cr
        MyStream.Close()
        Str0 = CalcRes & Cr & Cr & "クリップボードにコピーしますか？"
        ' Only CalcRes goes to the clipboard, not the question text added to Str0.
        If MsgBox(Str0, MsgBoxStyle.YesNo, "解析結果の主要値表示") = MsgBoxResult.Yes Then
            Clipboard.SetData(DataFormats.Text, CalcRes)
        End If
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '=====================
        '   設定ボタンクリック
        '=====================
        Dim Str0, Fz As String
        Str0 = ""
        Fm = TextBox1.Text
        Fy = TextBox2.Text
        '入出力ファイルOPEN確認
        Dim FNo As Integer = 1
        ' Runs twice: FNo 1 tests the input file Fm and FNo 2 tests the result file Fy.
        Do
            If FNo = 1 Then
                Fz = Fm
            Else
                Fz = Fy
            End If
            Try
                Dim MyStream As StreamReader
                MyStream = New StreamReader(Fz)
                ' Mstat is the second comma-separated field of the result file's fourth line, so
                ' "x,0" gives 0. A short file or a line without a comma throws here and is
                ' reported as a result file that cannot be opened.
                If FNo = 2 Then
                    Str0 = MyStream.ReadLine
                    Str0 = MyStream.ReadLine
                    Str0 = MyStream.ReadLine
                    Str0 = MyStream.ReadLine
                    Mstat = CInt(Str0.Split(","c)(1))
                End If
                MyStream.Close()
            Catch
                If FNo = 1 Then
                    Str0 = "入力"
                Else
                    Str0 = "結果"
                End If
                KfileOK = 0
                Str0 = Str0 & "データファイルが開けません！"
                MsgBox(Str0, , "オープンエラー")
                Exit Sub
            End Try
            ' Mstat 0 is treated as a steady analysis, so the slideshow (KindPost 2) and
            ' non-steady graph data (KindPost 4) are refused.
            If (FNo = 2) And (Mstat = 0) Then
                If KindPost = 2 Then
                    Str0 = "定常解析ではスライドショーを実行できません！"
                    MsgBox(Str0, , "データエラー")
                    Exit Sub
                ElseIf KindPost = 4 Then
                    Str0 = "定常解析になっています！"
                    MsgBox(Str0, , "データエラー")
                    Exit Sub
                End If
            End If
            FNo = FNo + 1
        Loop While FNo <= 2
        Dim Err As Integer = 0
        ' 入力データファイル読み込み 
        Try
            DfileInputU(Fm)
        Catch ex0 As Exception
            Err = -1
        End Try
        If Err < 0 Then
            KfileOK = 0
            Str0 = "入力データファイルを読み込めません！"
            MsgBox(Str0, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        Call TmpFileOut()
        ' ReDim gives Tu indices 0 to Npoint and clears its contents. This happens after the input
        ' is read and before Elem2DPrep.
        ReDim Tu(Npoint)
        Call Elem2DPrep()
        Select Case KindPost
            Case Is = 3 '解析結果の主要値表示
                Call ResDataKeyDisp()
            Case Is = 4 '非定常記録
                Dim Thm0 As New Th2DPos4
                Thm0.Show()
            ' KindPost 1, 2 and any other value not handled above open Th2DPos1.
            Case Else '非定常スライドショー
                Dim Thm0 As New Th2DPos1
                Thm0.Show()
        End Select

        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Str0 As String
        Str0 = ""
        '入力データファイル指定
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            '入力データファイル名から拡張子を除いてファイル名を作成
            If Fm <> "" Then
                Call FileName(Fm, Str0)
                Fy = Str0 & ".rep"
                TextBox2.Text = Fy

            End If
        End If

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '計算結果ファイル指定ボタンクリック
        KfileOK = 0
        Dim str0 As String
        str0 = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        OpenFileDialog1.Filter = str0 & "rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        If TextBox2.Text <> "" Then
            OpenFileDialog1.FileName = TextBox2.Text
        End If
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fy = OpenFileDialog1.FileName
            TextBox2.Text = Fy
        End If
    End Sub

    Private Sub Th2DPost_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Str0 As String = ""
        Select Case KindPost
            Case Is = 1
                Label1.Text = "等温線図の作成"
            Case Is = 2
                Label1.Text = "等温線図スライドショー"
            Case Is = 3
                Label1.Text = "解析結果の主要値表示"
            Case Is = 4
                Label1.Text = "非定常のグラフデータの作成"
        End Select

        ' The saved settings are read only when no input file is known yet.
        If Fm = "" Then
            Call TmpFileIn()
        End If
        TextBox1.Text = Fm
        ' A result name is derived only when none is set, so an earlier choice of Fy is kept.
        If (Fm <> "") And (Fy = "") Then
            Call FileName(Fm, Str0)
            Fy = Str0 & ".rep"
        End If
        TextBox2.Text = Fy

    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        ' Fires only when the user confirms a file, which marks the selection as valid for the
        ' button handlers.
        KfileOK = 1
    End Sub

End Class
