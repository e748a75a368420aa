''' <summary>
''' The screens call the global Principal.funcion as funcion, but in this library's namespace that
''' name first finds the namespace Funcion: this module hands them the global.
''' </summary>
Friend Module Globales
    Friend ReadOnly Property funcion() As Global.Funcion.Funcion
        Get
            Return Principal.funcion
        End Get
    End Property
End Module
