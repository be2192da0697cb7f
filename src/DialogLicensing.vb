Public Class DialogLicensing
    Inherits System.Windows.Forms.Form
End Class
