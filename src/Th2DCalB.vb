''' <summary>
''' The batch set-up window: Th2DCalc with several data files chosen at once, one a line in
''' TextBox1, each solved into its own .rep.
''' </summary>
Public Class Th2DCalB

End Class
