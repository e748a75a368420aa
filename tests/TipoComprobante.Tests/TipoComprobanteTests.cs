using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TipoComprobante.Tests
{
    public class TipoComprobanteTests
    {
        static DataTable Leer(string sql)
        {
            var dt = new DataTable();
            using (var cn = new SqlConnection(ConfigurationManager.ConnectionStrings["BD"].ConnectionString))
                new SqlDataAdapter(sql, cn).Fill(dt);
            return dt;
        }

        [Fact]
        public void Insertar_Modificar_Eliminar_tipos_con_marcas_y_cuenta()
        {
            Leer("INSERT INTO PLANCUENTAS(CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, CODEMPRESA) VALUES(102201, '1.1.05', 'Caja', 1022)");
            var tipo = new SentTipoComprobante.TipoComprobante();
            Assert.True(tipo.Insertar("FC", "Factura contado", "0", "-1", "0", "0", "-1", "1", "0", "0", "0", "0", "0", 1, 1022, 1, 2));
            Assert.True(tipo.Insertar("NC", "Nota de crédito", "0", "1", "0", "0", "0", "0", "0", "-1", "0", "0", "102201", 1, 1022, 0, 0));
            var codigos = tipo.DsRecorrerCodigo(1022);
            Assert.Equal(2, codigos.Rows.Count);
            long factura = (long)(decimal)codigos.Compute("MIN(CODCOMPROBANTE)", "");
            long nota = (long)(decimal)codigos.Compute("MAX(CODCOMPROBANTE)", "");

            var fila = tipo.DsRecorrerDescripcion(factura).Rows[0];
            Assert.Equal(1, (int)fila["VENTAS"]);
            Assert.Equal(1, (int)fila["INVENTARIO"]);
            Assert.Equal(0m, (decimal)fila["CODPLANCUENTA"]);
            Assert.Equal(2m, (decimal)fila["CONDICIONVENTA"]);
            fila = tipo.DsRecorrerDescripcion(nota).Rows[0];
            Assert.Equal(1, (int)fila["NCREDITO"]);
            Assert.Equal("1.1.05", fila["NUMPLANCUENTA"]);

            Assert.True(tipo.Modificar(nota, "NC", "Nota de crédito compra", "-1", "0", "0", "0", "0", "0", "0", "-1", "0", "0", "0", 1, 1022, 1, 0));
            fila = tipo.DsRecorrerDescripcion(nota).Rows[0];
            Assert.Equal("Nota de crédito compra", fila["DESCOMPROBANTE"]);
            Assert.Equal(1, (int)fila["COMPRAS"]);
            Assert.Equal(0, (int)fila["VENTAS"]);
            Assert.Equal(0m, (decimal)fila["CODPLANCUENTA"]);

            Assert.True(tipo.Eliminar(factura, "FC", "Factura contado", 1, 1022));
            Assert.Equal(1, tipo.DsRecorrerCodigo(1022).Rows.Count);
            Assert.Equal(4, (int)Leer("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Tipo de Comprobante' AND CODEMPRESA = 1022").Rows[0][0]);
        }
    }
}
