Namespace My

    ''' <summary>
    ''' The start of the program: Th2DMenu is the main form.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Therm2D.Th2DMenu
        End Sub

    End Class

End Namespace
