''' <summary>
''' The modules of a system (table MODULOS). The users screen keeps one instance; the modules it
''' shows and grants are read through sentUsuario.Usuario.
''' </summary>
Public Class Modulos
End Class
