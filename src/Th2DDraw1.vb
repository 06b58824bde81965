Public Class Th2DDraw1
    Inherits System.Windows.Forms.Form
End Class
