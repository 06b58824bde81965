Public Class Th2DDat1
    Inherits System.Windows.Forms.Form
End Class
