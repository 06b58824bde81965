Public Class Th2DDel1
    Inherits System.Windows.Forms.Form
End Class
