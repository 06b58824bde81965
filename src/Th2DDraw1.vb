''' <summary>
''' Chooses the kind of data to set on the drawing (KmouseDset 1 to 7, the Tag of each button) and
''' opens Th2DDraw2 for it. In rectangle mode (KDrawDatMod = 1) it first fills the selection that
''' Th2DDraw2 reads from the rectangle Th2DDraw left in Xmouse and Ymouse, already in model
''' coordinates.
''' </summary>
Public Class Th2DDraw1
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click, Button2.Click,
            Button3.Click, Button4.Click, Button5.Click, Button6.Click, Button7.Click
        Dim nb, k1, k2 As Integer
        KmouseDset = Val(sender.Tag)
        If KDrawDatMod = 1 Then
            Select Case KmouseDset
                Case 1, 6
                    ' Elements wholly inside. Th2DDraw2 puts KdrawElem back from KdrawElemOld.
                    Call ElemSearch2(k1, k2)
                    nb = k1
                Case 2
                    Call PointSearch(nb)
                Case Else
                    ' Outer sides of the drawn elements, so KdrawElem is left as drawn.
                    Call ElemSearch3(KE1, KE2, nb)
            End Select
            If nb = 0 Then
                MsgBox("選択領域に設定する対象がありません！", vbOKOnly, "操作エラー")
                Exit Sub
            End If
        End If
        Dim frmDataSet As New Th2DDraw2
        frmDataSet.Show()
        Me.Close()
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Me.Close()
    End Sub
End Class
