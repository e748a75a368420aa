''' <summary>
''' Writes one audit row through the caller's command, so it runs on the caller's connection and
''' transaction; errors reach the caller, which rolls back.
''' </summary>
Public Class Auditoria

    Public Enum BOOLEANO
        NO
        SI
    End Enum

    Public Enum OPERACION
        INSERCION
    End Enum

    Public Sub InsertarTabla(ByVal modulo As String, ByVal codigo As String, ByVal descripcion As String, ByVal inserta As Integer, ByVal modifica As Integer, ByVal elimina As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal cmd As SqlCommand)
        cmd.CommandText = "INSERT INTO AUDITORIATABLA(MODULO, CODIGO, DESCRIPCION, INSERTA, MODIFICA, ELIMINA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                          "VALUES(@MODULO, @CODIGO, @DESCRIPCION, @INSERTA, @MODIFICA, @ELIMINA, @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@MODULO", If(modulo, ""))
        cmd.Parameters.AddWithValue("@CODIGO", If(codigo, ""))
        cmd.Parameters.AddWithValue("@DESCRIPCION", If(descripcion, ""))
        cmd.Parameters.AddWithValue("@INSERTA", inserta)
        cmd.Parameters.AddWithValue("@MODIFICA", modifica)
        cmd.Parameters.AddWithValue("@ELIMINA", elimina)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        cmd.ExecuteNonQuery()
        cmd.Parameters.Clear()
    End Sub

    Public Sub InsertarMovimiento(ByVal modulo As String, ByVal sucursal As String, ByVal comprobante As String, ByVal numero As String, ByVal moneda As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fechaDocumento As String, ByVal fechaGrabacion As String, ByVal observacion As String, ByVal importe As String, ByVal cantidadLineas As Integer, ByVal inserta As Integer, ByVal modifica As Integer, ByVal elimina As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal cmd As SqlCommand)
        cmd.CommandText = "INSERT INTO AUDITORIAMOVIMIENTO(MODULO, SUCURSAL, COMPROBANTE, NUMERO, MONEDA, COTIZACION1, COTIZACION2, FECHADOCUMENTO, FECHAGRABACION, OBSERVACION, IMPORTE, CANTIDADLINEAS, INSERTA, MODIFICA, ELIMINA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                          "VALUES(@MODULO, @SUCURSAL, @COMPROBANTE, @NUMERO, @MONEDA, @COTIZACION1, @COTIZACION2, @FECHADOCUMENTO, @FECHAGRABACION, @OBSERVACION, @IMPORTE, @CANTIDADLINEAS, @INSERTA, @MODIFICA, @ELIMINA, @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@MODULO", If(modulo, ""))
        cmd.Parameters.AddWithValue("@SUCURSAL", If(sucursal, ""))
        cmd.Parameters.AddWithValue("@COMPROBANTE", If(comprobante, ""))
        cmd.Parameters.AddWithValue("@NUMERO", If(numero, ""))
        cmd.Parameters.AddWithValue("@MONEDA", If(moneda, ""))
        cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
        cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
        cmd.Parameters.AddWithValue("@FECHADOCUMENTO", If(fechaDocumento, ""))
        cmd.Parameters.AddWithValue("@FECHAGRABACION", If(fechaGrabacion, ""))
        cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
        cmd.Parameters.AddWithValue("@IMPORTE", If(importe, ""))
        cmd.Parameters.AddWithValue("@CANTIDADLINEAS", cantidadLineas)
        cmd.Parameters.AddWithValue("@INSERTA", inserta)
        cmd.Parameters.AddWithValue("@MODIFICA", modifica)
        cmd.Parameters.AddWithValue("@ELIMINA", elimina)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        cmd.ExecuteNonQuery()
        cmd.Parameters.Clear()
    End Sub

End Class
