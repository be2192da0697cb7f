Public Class FConn
    Inherits System.Windows.Forms.Form
End Class
