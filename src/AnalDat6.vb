' Reads or writes a data file through a form that does one job and then closes. The Load handler
' shows an open or save dialog chosen by InOut. The FileOk handlers set KfileOK, so a cancelled
' dialog leaves it at 0 and nothing else happens. InOut 0 reads the file with DfileIn, 1 writes
' it, and 2 reads an FEM2D file with DfileIn2 and FEM2DFileInU, which fill the model arrays and
' set defaults. Any failed read clears KfileOK, and only a run that keeps KfileOK at 1 reaches the
' recent-file list and TmpFileOut.
Imports System.IO

Public Class AnalDat6
    '
    '  データファイルの入出力処理 ２
    '
    Private Sub DfileIn()
        '
        Dim Filx As String = ""
        '
        '  データファイルの入力
        '

        If Koption(1) > 0 Then
            ' When Koption(1) is above 0, a ".bak" copy of the file is made before reading. Any
            ' older copy is deleted first because File.Copy without overwrite fails when the
            ' target exists.
            FileName(Fm, Filx)
            Filx = Filx + ".bak"
            If File.Exists(Filx) Then File.Delete(Filx)
            File.Copy(Fm, Filx)
        End If

        Dim ke As Integer = 0
        Try
            DfileInputU(Fm)
            KdataChange = 0
        Catch
            ke = -1
        End Try

        ' Any exception from DfileInputU ends up here. KfileOK is cleared so the Load handler
        ' closes without recording the file.
        If ke < 0 Then
            KfileOK = 0
            MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            KfileOK = 0
            Me.Close()
        End If
        '
    End Sub
    Private Sub DfileIn2()
        '
        '  FEM2Dデータファイルの入力
        '

        Dim Filx As String = ""
        FileName(Fm, Filx)
        '
        Dim Kx As Integer
        Dim ke As Integer = 0
        Try
            Call FEM2DFileInU(Fm, ke)
            ' A header that does not match clears KfileOK, so the load handler does not list the
            ' file as a recent one or save it as the last file.
            If ke < 0 Then KfileOK = 0 : Exit Sub
        Catch
            FileClose(Kx)
            ke = -1
        End Try

        Try
            ' FEM2DFileInU sets ke to 0 on entry, so the branch below depends only on this second
            ' call.
            Call FEM2DFileInU(Fm, ke)
            If ke < 0 Then Exit Sub
        Catch
            FileClose(Kx)
            ke = -1
        End Try

        If ke < 0 Then
            KfileOK = 0
            MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Me.Close()

        ElseIf ke = 0 Then
            ' After a clean read, the data counts as changed and Fm gets "T.dat" added to the
            ' FileName result. That new name, not the FEM2D file, is the one recorded as recent
            ' and offered by a later save dialog.
            KdataChange = 1
            Fm = Filx & "T.dat"
            MsgBox("FEM2DファイルをTherm2Dファイルに変換しました。" & Cr & "保存が必要です!", MsgBoxStyle.OkOnly, "ファイル変換終了")
        End If

    End Sub
    Private Sub FEM2DFileInU(ByVal fxx As String, ByRef kh As Integer)
        '
        kh = 0
        Dim ie, ix As Integer
        Dim Read1 As New IO.StreamReader(fxx)
        Dim mo() As String = Read1.ReadLine().Split(","c)

        Dim kt = mo(0)
        If kt <> "プログラム名" Then

            MsgBox("本ソフトのUTF-8データファイルとは違います！", MsgBoxStyle.OkOnly, "データエラー")
            kh = -1
            Read1.Close()
            Exit Sub

        End If

        kt = mo(1)
        If kt <> "FEM2D" Then

            MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
            kh = -1
            Read1.Close()
            Exit Sub

        End If

        Title = Read1.ReadLine()

        mo = Read1.ReadLine().Split(","c)
        Ntype = CInt(mo(1))
        mo = Read1.ReadLine().Split(","c)
        Npoint = CInt(mo(1))
        mo = Read1.ReadLine().Split(","c)
        Nelem = CInt(mo(1))
        Read1.ReadLine()
        mo = Read1.ReadLine().Split(","c)
        Nmat = CInt(mo(1))

        ' ReDim takes upper bounds, so each array holds indices 0 to the count. Items start at 1
        ' and index 0 is left unused.
        ReDim NNelem(Nelem, 8), NumMat(Nelem)
        ReDim X(Npoint), Y(Npoint), TempInit(Npoint)

        ' Skips lines up to the exact heading "材料データの成分数", then skips one more line. At the
        ' end of the file ReadLine gives Nothing, which ends the loop; the element lines below then
        ' throw and the caller reports the file as unreadable.
        Do
            kt = Read1.ReadLine()
        Loop Until kt = "材料データの成分数" Or kt Is Nothing
        Read1.ReadLine()

        For ie = 1 To Nelem

            ' Field 0 of an element line is ignored, and ie picks the row. The line
            ' "7,2,1,2,3,4,5,6,7,8" gives NumMat(ie)=2 and NNelem(ie,1..8)=1..8.
            mo = Read1.ReadLine().Split(","c)
            NumMat(ie) = CInt(mo(1))

            For ix = 1 To 8

                NNelem(ie, ix) = CInt(mo(ix + 1))

            Next

        Next

        Read1.ReadLine()

        For ix = 1 To Npoint
            mo = Read1.ReadLine().Split(","c)

            ' Points are stored by line position, using fields 1 and 2. If "3,0.5,1.25" is the
            ' first point line, it gives X(1)=0.5 and Y(1)=1.25.
            X(ix) = CSng(mo(1))

            Y(ix) = CSng(mo(2))

        Next

        Read1.Close()
        '

        If Ntype < 4 Then

            Ntype = 2

        End If

        ' Nothing after the point block is read, so these counts and settings get fixed values.
        Nbound = 0

        Nstep = 1
        '
        Nflux = 0

        Namb = 0

        Nrad = 0

        Nqint = 0

        NradG = 0

        Ngaus = 3

        Ndim = 1

        Mprop = 3

        InitData = 0

        ' ReDim leaves the property arrays at zero. Each material gets a division of 1, which
        ' matches NMdivMax.
        ReDim NMdiv(Nmat), Rou(Nmat), Cspec(Nmat, 1), Rlamda(Nmat, 1), TempMat(Nmat, 1)

        Dim im As Integer
        For im = 1 To Nmat

            NMdiv(im) = 1

        Next
        NMdivMax = 1
        '
    End Sub
    '
    '
    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
    Private Sub SaveFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
    Private Sub AnalDat6_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        If Fm = "" Then Call TmpFileIn()
        '
        KfileOK = 0
        If InOut = 0 Or InOut = 2 Then
            OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
            OpenFileDialog1.FilterIndex = 2
            OpenFileDialog1.FileName = Fm
            OpenFileDialog1.ShowDialog()

            If KfileOK > 0 Then
                Fm = OpenFileDialog1.FileName

                ' The file is opened and closed at once to test that it can be read. On failure
                ' KfileOK is cleared, so only the final Close runs.
                Try
                    Dim tx As New IO.StreamReader(Fm)
                    tx.Close()
                Catch
                    KfileOK = 0
                    MsgBox("指定されたデータファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
                    Me.Close()
                End Try
            End If
        Else
            SaveFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
            SaveFileDialog1.FilterIndex = 2
            SaveFileDialog1.FileName = Fm
            SaveFileDialog1.CreatePrompt = True
            SaveFileDialog1.OverwritePrompt = True
            SaveFileDialog1.ShowDialog()

            If KfileOK > 0 Then
                Fm = SaveFileDialog1.FileName
            End If

        End If
        '
        If KfileOK > 0 Then
            Select Case InOut
                Case 0
                    Call DfileIn()

                Case 1
                    Call DfileOutU(Fm)
                    KdataChange = 0

                Case 2
                    Call DfileIn2()

            End Select
            ' A read that failed or was refused clears KfileOK; such a file is neither listed as
            ' recent nor kept as the last file.
            If KfileOK = 0 Then Me.Close() : Exit Sub

            ' A name equal to UFileB(1) is not added again. Otherwise it goes into UFileB(0)
            ' before UFileAddB runs, and KnewUFileB is set.
            If Fm <> UFileB(1) Then
                UFileB(0) = Fm
                UFileAddB()
                KnewUFileB = 1
            End If

            Fy = ""
            Call TmpFileOut()

        End If

        Me.Close()

    End Sub

End Class
