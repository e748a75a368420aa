' Rows the jobs read but do not write (company data, products, stock, counters), put straight into
' the database. Each test works in a company of its own and makes every code from it, so no test
' meets another's rows: company e has currency, user, unit, VAT rate and family e, branches e*10+1
' and e*10+2 (the second belongs to the first) and products e*100+n.
Public Module Datos
    Public Const IP As String = "127.0.0.1"
    Public ReadOnly Hoy As String = Now.ToShortDateString
    Public ReadOnly Ayer As String = Now.AddDays(-1).ToShortDateString

    Public Sub Ejecutar(ByVal ParamArray sentencias() As String)
        For Each s As String In sentencias
            Leer(s)
        Next
    End Sub

    Public Sub Empresa(ByVal e As Long)
        Ejecutar($"INSERT INTO MONEDA(CODMONEDA, NUMMONEDA, DESMONEDA, DECIMALES, CODEMPRESA) VALUES({e}, 'GS', 'Guaraníes', 0, {e})",
                 $"INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, CODEMPRESA) VALUES({e}, 'PRUEBA', {e})",
                 $"INSERT INTO UNIDADMEDIDA(CODMEDIDA, NUMMEDIDA, DESMEDIDA, CODEMPRESA) VALUES({e}, 'KG', 'Kilo', {e})",
                 $"INSERT INTO IVA(CODIVA, NUMIVA, DESIVA, COHEFICIENTE, CODEMPRESA) VALUES({e}, '10', 'IVA 10', 1.1, {e})",
                 $"INSERT INTO FAMILIA(CODFAMILIA, NUMFAMILIA, DESFAMILIA, CODEMPRESA) VALUES({e}, 'F1', 'Familia', {e})",
                 $"INSERT INTO PROVEEDOR(CODPROVEEDOR, NUMPROVEEDOR, APELLIDO, NOMBRE, CODEMPRESA) VALUES({e}, 'PR1', 'Granja', 'Sur', {e})",
                 $"INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA, CODSUCURSALPERTENECE) VALUES({e * 10 + 1}, 'S1', 'Central', {e}, {e * 10 + 1})",
                 $"INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA, CODSUCURSALPERTENECE) VALUES({e * 10 + 2}, 'S2', 'Depósito', {e}, {e * 10 + 1})")
    End Sub

    Public Sub Producto(ByVal codigo As Long, ByVal e As Long, Optional ByVal costo As Long = 10, Optional ByVal actualizarStock As Integer = 1, Optional ByVal familia As Long = 0)
        Ejecutar($"INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA, CODMONEDA, CODMEDIDA, CODIVA, CODFAMILIA, ULTIMOCOSTO, COSTOPP, ACTUALIZARSTOCK, PRODUCTOACTIVO) " &
                 $"VALUES({codigo}, 'P{codigo}', 'Producto {codigo}', {e}, {e}, {e}, {e}, {familia}, {costo}, {costo}, {actualizarStock}, 1)")
    End Sub

    Public Sub Stock(ByVal producto As Long, ByVal sucursal As Long, ByVal cantidad As Long)
        Ejecutar($"INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL) VALUES({producto}, {sucursal}, {cantidad}, {cantidad})")
    End Sub

    ' The voucher type c of the company with its DETPC counter for branch s at ULTIMO.
    Public Sub Comprobante(ByVal c As Long, ByVal e As Long, ByVal s As Long, Optional ByVal ultimo As Long = 0, Optional ByVal numero As String = "CP")
        Ejecutar($"INSERT INTO TIPOCOMPROBANTE(CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, CODEMPRESA) VALUES({c}, '{numero}', 'Comprobante {numero}', {e})",
                 $"INSERT INTO DETPC(CODEMPRESA, CODSUCURSAL, IP, CODCOMPROBANTE, ULTIMO) VALUES({e}, {s}, '{IP}', {c}, {ultimo})")
    End Sub

    Public Function Existencia(ByVal producto As Long, ByVal sucursal As Long) As Decimal
        Return CDec(Valor($"SELECT ISNULL(SUM(CANTIDAD), 0) FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = {producto} AND CODSUCURSAL = {sucursal}"))
    End Function

    ' A detail table as the screens pass it: every column is text.
    Public Function Tabla(ByVal columnas As String, ByVal ParamArray filas()() As Object) As DataTable
        Dim dt As New DataTable
        For Each c As String In columnas.Split(","c)
            dt.Columns.Add(c)
        Next
        For Each f As Object() In filas
            dt.Rows.Add(f)
        Next
        Return dt
    End Function
End Module
