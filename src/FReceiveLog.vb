Public Class FReceiveLog
    Inherits System.Windows.Forms.Form
End Class
