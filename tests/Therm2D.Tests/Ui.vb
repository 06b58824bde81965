''' <summary>
''' Answers the modal dialogs a job opens (message boxes, input boxes, file dialogs) from a
''' WinForms timer, in the order the replies were queued. A dialog with no reply queued is
''' closed with its first button. Seen keeps "title: text" of every message box.
''' </summary>
Friend Module Ui
    Private ReadOnly Replies As New Queue(Of Action(Of Form))
    Friend ReadOnly Seen As New List(Of String)
    Private WithEvents Clock As Timer

    ''' <summary>Clears what was seen and queues the replies for the next dialogs.</summary>
    Sub Expect(ParamArray actions() As Action(Of Form))
        Seen.Clear()
        Replies.Clear()
        For Each a In actions
            Replies.Enqueue(a)
        Next
        If Clock Is Nothing Then
            Clock = New Timer With {.Interval = 100}
            Clock.Start()
        End If
    End Sub

    ''' <summary>Presses the dialog's button that has this text.</summary>
    Function Press(text As String) As Action(Of Form)
        Return Sub(f) Click(f, text)
    End Function

    ''' <summary>Types into the dialog's first text box (an input box) and presses OK.</summary>
    Function Type(text As String) As Action(Of Form)
        Return Sub(f)
                   Dim box = f.Controls.OfType(Of TextBox)().First()
                   box.Text = text
                   Click(f, "OK")
               End Sub
    End Function

    ''' <summary>Gives a file dialog this path (several quoted paths for a multiselect) and presses
    ''' its Open or Save button.</summary>
    Function PickFile(path As String) As Action(Of Form)
        Return Sub(f)
                   Dim boxes = f.Controls.OfType(Of ComboBox)().ToList()
                   Dim label = f.Controls.OfType(Of Label)().First(Function(l) l.Text = "File name:")
                   Dim box = boxes.OrderBy(Function(b) Math.Abs(b.Top - label.Top)).First()
                   box.Text = path
                   Dim ok = f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" Or b.Text = "Save")
                   ok.PerformClick()
               End Sub
    End Function

    ''' <summary>PickFile for a save dialog, run from the message loop rather than from the timer,
    ''' so that the timer still answers the create or overwrite prompt the dialog then opens.</summary>
    Function PickSave(path As String) As Action(Of Form)
        Return Sub(f) f.BeginInvoke(PickFile(path), f)
    End Function

    Private Sub Click(f As Form, text As String)
        f.Controls.OfType(Of Button)().First(Function(b) b.Text = text).PerformClick()
    End Sub

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        Dim dialog As Form = Nothing
        For Each f As Form In Application.OpenForms
            If f.Modal AndAlso f.Visible Then dialog = f
        Next
        If dialog Is Nothing Then Exit Sub
        Clock.Stop()
        Try
            Dim field = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If field IsNot Nothing Then Seen.Add(dialog.Text & ": " & CStr(field.GetValue(dialog)))
            If Replies.Count > 0 Then
                Replies.Dequeue()(dialog)
            Else
                dialog.Controls.OfType(Of Button)().First().PerformClick()
            End If
        Finally
            Clock.Start()
        End Try
    End Sub

    ''' <summary>The form of this type opened last.</summary>
    Function Opened(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>Runs the message loop until the condition holds or ten seconds pass.</summary>
    Function PumpUntil(condition As Func(Of Boolean)) As Boolean
        Dim until = DateTime.Now.AddSeconds(10)
        Do Until condition() OrElse DateTime.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return condition()
    End Function

    ''' <summary>Closes every form the test left open, and removes the files and shared state
    ''' that the program keeps between jobs (options, recent files, last file names, and the
    ''' radiation counts that the steady menus check).</summary>
    Sub CloseAll()
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        For Each name In {"Th2DMenu.tmp", "Th2DUFileB.tmp", "Therm2D.tmp"}
            File.Delete(Path.Combine(Application.StartupPath, name))
        Next
        Array.Clear(UFileB, 0, UFileB.Length)
        Fm = "" : Fy = "" : KdataChange = 0 : Nrad = 0 : NradG = 0
    End Sub
End Module
