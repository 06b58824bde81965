''' <summary>
''' Lets the user choose the nodes to graph, then converts the result file Fy into a comma-separated
''' table of temperature against time written to Fgraph. Load builds a two-column table from KPgraph
''' into Dtx and binds it to the grid. Button1 reads the edited node numbers back into KPgraph,
''' rejects out-of-range or repeated ones, and only then runs GDataMake2U. GDataMake2U reads Fy line
''' by line, filling the shared Tu array for all Npoint nodes at each output time and writing only
''' the selected nodes. Button2 returns to Th2DPos4.
''' </summary>
Public Class Th2DPos5
    Dim Dtx As New DataTable

    Private Sub GDataMake2U()
        Dim Y As String

        Dim JGra(NPgraph) As String
        Dim VALUE(12) As Single
        Dim PVALUE(NPgraph) As Single

        Dim I As Integer
        Dim J As Integer
        Dim J1 As Integer
        Dim J2 As Integer
        Dim K As Integer
        Dim K1 As Integer
        Dim N As Integer
        Dim TIME As Single
        Dim V As Single

        Dim Words() As String

        ProgressBar1.Visible = True

        Dim DR1 As New System.IO.StreamReader(Fy)

        'グラフデータ出力ファイルを作る
        Dim GR As New System.IO.StreamWriter(Fgraph)

        Y = "＜＜２次元熱伝導解析結果のグラフデータ＞＞"
        GR.WriteLine(Y)
        GR.WriteLine(Title)
        Y = "［入力ﾃﾞｰﾀﾌｧｲﾙ］," & Fm
        GR.WriteLine(Y)

        Y = "［解析結果ﾌｧｲﾙ］," & Fy
        GR.WriteLine(Y)
        Y = "節点の数," & Str(NPgraph)
        GR.WriteLine(Y)
        Y = "対象変数,温度"
        GR.WriteLine(Y)

        JGra(0) = "時間"
        For I = 1 To NPgraph
            JGra(I) = "節点" & LTrim(Str(KPgraph(I)))
        Next

        Y = JGra(0)
        For I = 1 To NPgraph
            Y = Y & "," & JGra(I)
        Next I
        GR.WriteLine(Y)

        ' Skips the four header lines of Fy to reach the line holding the time or cycle counts.
        For I = 1 To 4
            Y = DR1.ReadLine
        Next I

        If Nstep = 1 Then
            Y = DR1.ReadLine
            Words = Y.Split(",")
            TimeMax = Words(1)
            Ntime = Words(3)

            For J = 0 To Ntime
                Y = DR1.ReadLine
                Words = Y.Split(",")
                ' Skips lines until a block marker; field 2 of that marker line is the time.
                Do While Words(0) <> "＜時間メッシュ番号、時間＞"
                    Y = DR1.ReadLine
                    Words = Y.Split(",")
                Loop

                TIME = Words(2)

                ' Drops the line after the marker, then reads one line per node with its
                ' temperature in field 1.
                Y = DR1.ReadLine
                For N = 1 To Npoint
                    Y = DR1.ReadLine
                    Words = Y.Split(",")
                    Tu(N) = Words(1)
                Next N

                Y = Str(TIME)
                For I = 1 To NPgraph
                    Y = Y & ",  " & Str(Tu(KPgraph(I)))
                Next

                GR.WriteLine(Y)

                ' Fraction of time blocks done; with Ntime 9 and J 4 this gives 100*5/10 = 50.
                ProgressBar1.Value = 100 * (1 + J) / (Ntime + 1)
                System.Windows.Forms.Application.DoEvents()

            Next J

        Else

            Y = DR1.ReadLine
            Words = Y.Split(",")
            Ncycle = Words(1)
            Idcycle = Words(3)

            K = 0
            ' V approximates the number of J passes: Ncycle 10 and Idcycle 3 give V = 4.33 against
            ' passes at J = 0, 3, 6, 9, so the bar stops near 92 until the remainder block sets
            ' 100.
            V = Ncycle / Idcycle + 1

            For J = 0 To Ncycle Step Idcycle
                'サイクルの間隔でデータを読み込む
                'はじめのサイクルは全ステップが処理され
                '他のサイクルは最終ステップだけが処理される。
                If J = 0 Then
                    J1 = 0
                    J2 = 0
                Else
                    J1 = Nstep
                    J2 = 1
                End If

                For K1 = J2 To J1
                    Y = DR1.ReadLine
                    Words = Y.Split(",")
                    Do While Words(0) <> "＜サイクル番号、ステップ番号、時間＞"
                        Y = DR1.ReadLine
                        Words = Y.Split(",")
                    Loop
                    ' Field 3 of the cycle marker line is the time.
                    TIME = Words(3)
                    Y = DR1.ReadLine
                    For N = 1 To Npoint
                        Y = DR1.ReadLine
                        Words = Y.Split(",")
                        Tu(N) = Words(1)
                    Next N

                    Y = Str(TIME)
                    For I = 1 To NPgraph
                        Y = Y & ",  " & Str(Tu(KPgraph(I)))
                    Next

                    GR.WriteLine(Y)

                Next K1

                K = K + 1
                ProgressBar1.Value = 100 * K / V
                System.Windows.Forms.Application.DoEvents()

            Next J

            'サイクルが割り切れない時にだけ、最終サイクルを計算をする
            If Ncycle Mod Idcycle > 0 Then

                For K1 = 1 To Nstep

                    Y = DR1.ReadLine
                    Words = Y.Split(",")
                    Do While Words(0) <> "＜サイクル番号、ステップ番号、時間＞"
                        Y = DR1.ReadLine
                        Words = Y.Split(",")
                    Loop
                    TIME = Words(3)
                    Y = DR1.ReadLine

                    For N = 1 To Npoint
                        Y = DR1.ReadLine
                        Words = Y.Split(",")
                        Tu(N) = Words(1)
                    Next N

                    Y = Str(TIME)
                    For I = 1 To NPgraph
                        Y = Y & ",  " & Str(Tu(KPgraph(I)))
                    Next

                    GR.WriteLine(Y)

                Next K1

                ProgressBar1.Value = 100
                System.Windows.Forms.Application.DoEvents()

            End If

        End If
        DR1.Close()

        ' END marks the end of the table after the last data row.
        GR.WriteLine("END")

        GR.Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim I As Integer
        Dim J As Integer

        ' Val gives 0 for a blank or non-numeric cell, which the range check rejects.
        For I = 1 To NPgraph
            KPgraph(I) = Val(Dtx.Rows(I - 1).Item(1))
            If KPgraph(I) < 1 Or KPgraph(I) > Npoint Then
                MsgBox("節点番号が間違っています！", _
                MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If
        Next
        ' Compares every pair of selected nodes; any repeat stops before a file is written.
        For I = 1 To NPgraph - 1
            For J = I + 1 To NPgraph
                If KPgraph(J) = KPgraph(I) Then
                    MsgBox("節点番号が重複しています！", _
                    MsgBoxStyle.OkOnly, "入力エラー")
                    Exit Sub
                End If
            Next
        Next

        GDataMake2U()

        MsgBox("グラフデータをファイル出力しました。", MsgBoxStyle.OkOnly, "計算終了")
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim T As New Th2DPos4
        T.Show()
        Me.Close()
    End Sub

    Private Sub Th2DPos5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I As Integer

        Dim New_tbl As New DataTable
        Dim new_Row As DataRow

        ProgressBar1.Visible = False

        With New_tbl
            .MinimumCapacity = NPgraph
            .Columns.Add("No.", GetType(String))
            .Columns.Add("節点番号", GetType(String))
            For I = 1 To NPgraph
                new_Row = New_tbl.NewRow

                new_Row(0) = Str(I)
                new_Row(1) = Str(KPgraph(I))
                .Rows.Add(new_Row)
            Next I
        End With
        Dtx = New_tbl
        DataGrid1.DataSource = Dtx

    End Sub
End Class
