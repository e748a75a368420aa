' The reference rows the sales documents join to, for one test company e (codes 2000-2999; every
' row takes the company's code, the products e*100+1, e*100+2 ...), and the document lines as the
' sale screens pass them: numbers as text with "." for thousands and "," for decimals.
Public Module Base

    ' Branch '001', voucher type 'FC', currency, client, seller, VAT 10%, discount, condition, list,
    ' driver, route, two products of which only the first has stock (10) at the branch, and the
    ' counter of PC 'PC1' for the voucher type at 41.
    Public Sub Empresa(ByVal e As Long)
        Leer(String.Format(
            "INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES({0}, '001', 'Sucursal {0}', {0}) " &
            "INSERT INTO TIPOCOMPROBANTE(CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, CODEMPRESA) VALUES({0}, 'FC', 'Factura', {0}) " &
            "INSERT INTO MONEDA(CODMONEDA, NUMMONEDA, DESMONEDA, DECIMALES, CODEMPRESA) VALUES({0}, 'GS', 'Guaraníes', 0, {0}) " &
            "INSERT INTO CLIENTES(CODCLIENTE, NUMCLIENTE, APELLIDO, NOMBRE, CLIENTEEXENTO, MAYORISTA, CODEMPRESA) VALUES({0}, 'C{0}', 'Benítez', 'Ana', 0, 0, {0}) " &
            "INSERT INTO VENDEDOR(CODVENDEDOR, NUMVENDEDOR, DESVENDEDOR, CODEMPRESA) VALUES({0}, 'V1', 'Vendedor {0}', {0}) " &
            "INSERT INTO IVA(CODIVA, NUMIVA, DESIVA, PORCENTAJEIVA, COHEFICIENTE, CODEMPRESA) VALUES({0}, '10', 'IVA 10', 10, 11, {0}) " &
            "INSERT INTO DESCUENTOPRODUCTO(CODDESCUENTO, NUMDESCUENTO, PORCENTAJEDESCUENTO, CODEMPRESA) VALUES({0}, 'D0', 0, {0}) " &
            "INSERT INTO CONDICIONPAGO(CODCONDICION, NUMCONDICION, DESCONDICION, CODEMPRESA) VALUES({0}, 'CO', 'Contado', {0}) " &
            "INSERT INTO TIPOLISTA(CODLISTA, NUMLISTA, DESLISTA, CODEMPRESA) VALUES({0}, 'L1', 'Lista', {0}) " &
            "INSERT INTO CHOFERES(CODCHOFER, NUMCHOFER, DESCHOFER) VALUES({0}, 'CH', 'Chofer {0}') " &
            "INSERT INTO RUTAS(CODRUTA, NUMRUTA, DESRUTA) VALUES({0}, 'R1', 'Ruta {0}') " &
            "INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODIVA, CODDESCUENTO, CODMONEDA, ULTIMOCOSTO, COSTOANTERIOR, CODEMPRESA) VALUES({0}01, 'P1', 'Yerba', {0}, {0}, {0}, 600, 500, {0}) " &
            "INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODIVA, CODDESCUENTO, CODMONEDA, ULTIMOCOSTO, COSTOANTERIOR, CODEMPRESA) VALUES({0}02, 'P2', 'Azúcar', {0}, {0}, {0}, 600, 500, {0}) " &
            "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL) VALUES({0}01, {0}, 10, 10) " &
            "INSERT INTO PRECIOPRIORIDAD(CODPRIORIDAD, NUMPRIORIDAD, DESPRIORIDAD, ORDEN, CODEMPRESA) VALUES({0}, 'P1', 'Minorista', 1, {0}) " &
            "INSERT INTO DETPC(CODEMPRESA, CODSUCURSAL, IP, CODCOMPROBANTE, RANGO1, RANGO2, ULTIMO, ACTIVO) VALUES({0}, {0}, 'PC1', {0}, 1, 9999, 41, 1)", e))
    End Sub

    ' One line per quantity, for the products e*100+1, e*100+2 ... at 1.100 gross, 10% VAT.
    Public Function Lineas(ByVal e As Long, ByVal ParamArray cantidades() As String) As DataTable
        Dim dt As New DataTable
        For Each c As String In "cantidad precioventabruto precioventaneto precioventalista costopromedio ultimocosto poriva pordesc porcencomi Codigo Descripcion".Split(" "c)
            dt.Columns.Add(c)
        Next
        For Each c As String In "Codproducto codmoneda LINEAPEDIDO CODMONEDAPRODUCTO".Split(" "c)
            dt.Columns.Add(c, GetType(Long))
        Next
        For i As Integer = 0 To cantidades.Length - 1
            dt.Rows.Add(cantidades(i), "1.100", "1.000", "1.100", "500", "600", "10", "0", "2,5", "P" & (i + 1), "Producto " & (i + 1), e * 100 + i + 1, e, i + 1, e)
        Next
        Return dt
    End Function

    Public Function Stock(ByVal producto As Long, ByVal sucursal As Long) As Decimal
        Return CDec(Valor("SELECT CANTIDAD FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = " & producto & " AND CODSUCURSAL = " & sucursal))
    End Function

    Public Function Ultimo(ByVal e As Long) As Decimal
        Return CDec(Valor("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = " & e & " AND IP = 'PC1'"))
    End Function

    ' A table with the given columns (types from the first row) and rows.
    Public Function Tabla(ByVal columnas As String, ByVal ParamArray filas()() As Object) As DataTable
        Dim dt As New DataTable
        Dim nombres() As String = columnas.Split(" "c)
        For i As Integer = 0 To nombres.Length - 1
            dt.Columns.Add(nombres(i), If(filas.Length > 0, filas(0)(i).GetType, GetType(String)))
        Next
        For Each f In filas
            dt.Rows.Add(f)
        Next
        Return dt
    End Function

End Module
