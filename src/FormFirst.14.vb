Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

End Class
