''' <summary>
''' What the search dialog (BuscarCodigo) returns: the code of the row chosen.
''' </summary>
Public Class parametros
    Public CodBuscar As Long
End Class
