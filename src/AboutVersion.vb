Public Class AboutVersion
    Inherits System.Windows.Forms.Form
End Class
