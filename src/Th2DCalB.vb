Public Class Th2DCalB
    Inherits System.Windows.Forms.Form
End Class
