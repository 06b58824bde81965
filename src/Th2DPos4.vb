''' <summary>
''' Collects how many nodes to graph and the name of the graph output file, then hands both to
''' Th2DPos5 through the shared NPgraph and Fgraph values. On load the boxes show the current
''' NPgraph and a default name built from Fm by FileName with "-Graph.txt" appended. A name chosen
''' in the save dialog is adopted only when the dialog's FileOk handler has set KfileOK.
''' </summary>
Public Class Th2DPos4

    '点数の決定
    Private Sub Th2DPos4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim F As String = ""

        TextBox1.Text = Str(NPgraph)
        FileName(Fm, F)
        Fgraph = F & "-Graph.txt"
        TextBox2.Text = Fgraph
    End Sub

    '設定ボタン、データの編集へ行く
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Val gives 0 for non-numeric text, which the clamp raises to 1; an entry of 35 becomes
        ' 20.
        NPgraph = Val(TextBox1.Text)
        If NPgraph < 1 Then
            NPgraph = 1
        ElseIf NPgraph > 20 Then
            NPgraph = 20
        End If

        Fgraph = TextBox2.Text

        Dim T As New Th2DPos5
        T.Show()
        Me.Close()

    End Sub

    '中止ボタン、データ入力の出力待ちにもどる
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    '出力ファイル名の設定をする
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Reset first so that a cancelled dialog leaves Fgraph and TextBox2 unchanged, since only
        ' SaveFileDialog1_FileOk sets this to 1.
        KfileOK = 0
        Dim F As String = ""
        F = "すべてのファイル(*.*)|*.*|グラフ用ファイル(*."
        SaveFileDialog1.Filter = F & "txt)|*.txt"

        ' Index 2 selects the second Filter entry, the .txt filter.
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fgraph
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True

        SaveFileDialog1.ShowDialog()

        If KfileOK > 0 Then
            '入力ファイル名の採用
            Fgraph = SaveFileDialog1.FileName
            TextBox2.Text = Fgraph
        End If

    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub

End Class
