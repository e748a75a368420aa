Partial Public Class Empleado
    Inherits System.Windows.Forms.Form

End Class
