Public Class RegLogDelete
    Inherits System.Windows.Forms.Form
End Class
