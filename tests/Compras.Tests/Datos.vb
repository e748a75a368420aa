' The rows the purchase jobs join to, for one company emp: its branch, voucher type, currency, VAT
' rate, supplier, transport, cost centre, expense type and price priority all take the code emp,
' the credit-note voucher type emp + 1, and its two products emp + 1 (10 in stock at the branch,
' last cost 90) and emp + 2 (no stock row, last cost 900).
Public Module Datos
    Public Const IP As String = "10.0.0.13"

    Public Sub Preparar(ByVal emp As Integer)
        Leer(String.Format(
            "INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES({0}, 'S1', 'Casa central', {0}) " &
            "INSERT INTO TIPOCOMPROBANTE(CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, NCREDITO, CODEMPRESA) VALUES({0}, 'FC', 'Factura', 0, {0}) " &
            "INSERT INTO TIPOCOMPROBANTE(CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, NCREDITO, CODEMPRESA) VALUES({1}, 'NC', 'Nota de crédito', 1, {0}) " &
            "INSERT INTO MONEDA(CODMONEDA, NUMMONEDA, DESMONEDA, CODEMPRESA) VALUES({0}, 'GS', 'Guaraníes', {0}) " &
            "INSERT INTO IVA(CODIVA, NUMIVA, DESIVA, PORCENTAJEIVA, COHEFICIENTE, CODEMPRESA) VALUES({0}, '10', 'IVA 10%', 10, 1.1, {0}) " &
            "INSERT INTO DESCUENTOPRODUCTO(CODDESCUENTO, NUMDESCUENTO, PORCENTAJEDESCUENTO, CODEMPRESA) VALUES({0}, 'D0', 0, {0}) " &
            "INSERT INTO PRODUCTOS(CODPRODUCTO, DESPRODUCTO, CODIGOBARRA, CODIVA, CODMONEDA, CODDESCUENTO, ULTIMOCOSTO, COSTOANTERIOR, COSTOPP, CODEMPRESA) VALUES({1}, 'Harina', 'B{1}', {0}, {0}, {0}, 90, 80, 85, {0}) " &
            "INSERT INTO PRODUCTOS(CODPRODUCTO, DESPRODUCTO, CODIGOBARRA, CODIVA, CODMONEDA, CODDESCUENTO, ULTIMOCOSTO, COSTOANTERIOR, COSTOPP, CODEMPRESA) VALUES({2}, 'Azúcar', 'B{2}', {0}, {0}, {0}, 900, 0, 0, {0}) " &
            "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL) VALUES({1}, {0}, 10, 0) " &
            "INSERT INTO PROVEEDOR(CODPROVEEDOR, NUMPROVEEDOR, NOMBRE, APELLIDO, CODEMPRESA) VALUES({0}, 'P1', 'Juan', 'Pérez', {0}) " &
            "INSERT INTO DETPC(IP, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, ULTIMO) VALUES('{3}', {0}, {0}, {0}, 41) " &
            "INSERT INTO TIPOTRANSPORTE(CODTRANSPORTE, NUMTRANSPORTE, DESTRANSPORTE, CODEMPRESA) VALUES({0}, 'T1', 'Camión', {0}) " &
            "INSERT INTO RESPONSABLE(NUMRESPONSABLE, DESRESPONSABLE, CODEMPRESA) VALUES('R1', 'Compras', {0}) " &
            "INSERT INTO CENTROCOSTO(CODCENTRO, NUMCENTRO, DESCENTRO) VALUES({0}, 'C1', 'Central') " &
            "INSERT INTO TIPOGASTODET(CODTIPOGASTODET, NUMTIPOGASTODET, DESTIPOGASTODET, CODEMPRESA) VALUES({0}, 'G1', 'Mercaderías', {0}) " &
            "INSERT INTO PRECIOPRIORIDAD(CODPRIORIDAD, ORDEN, CODEMPRESA) VALUES({0}, 1, {0}) " &
            "IF NOT EXISTS(SELECT * FROM TIPOCLIENTE WHERE CODTIPOCLIENTE = 1) INSERT INTO TIPOCLIENTE(CODTIPOCLIENTE, NUMTIPOCLIENTE, DESTIPOCLIENTE) VALUES(1, 'MAY', 'Mayorista') " &
            "IF NOT EXISTS(SELECT * FROM TIPOCLIENTE WHERE CODTIPOCLIENTE = 2) INSERT INTO TIPOCLIENTE(CODTIPOCLIENTE, NUMTIPOCLIENTE, DESTIPOCLIENTE) VALUES(2, 'MIN', 'Minorista')",
            emp, emp + 1, emp + 2, IP))
    End Sub

    ' A table of the given columns; each column takes the type of its value in the first row.
    Public Function Tabla(ByVal columnas As String, ByVal ParamArray filas()() As Object) As DataTable
        Dim dt As New DataTable
        Dim nombres() As String = columnas.Split(","c)
        For c As Integer = 0 To nombres.Length - 1
            dt.Columns.Add(nombres(c).Trim, If(filas.Length = 0, GetType(String), filas(0)(c).GetType))
        Next
        For Each fila As Object() In filas
            dt.Rows.Add(fila)
        Next
        Return dt
    End Function

    Public Function Numero(ByVal sql As String) As Decimal
        Return CDec(Valor(sql))
    End Function

    Public Function Stock(ByVal producto As Integer, ByVal sucursal As Integer) As Object
        Return Valor("SELECT CANTIDAD FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = " & producto & " AND CODSUCURSAL = " & sucursal)
    End Function
End Module
