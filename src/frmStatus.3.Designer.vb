Partial Class frmStatus
    Inherits System.Windows.Forms.Form

End Class
