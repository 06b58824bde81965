Public Class Th2DCalc
    Inherits System.Windows.Forms.Form
End Class
