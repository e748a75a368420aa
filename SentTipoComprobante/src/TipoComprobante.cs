/*
 * Stores, changes, deletes and reads document-type rows in the TIPOCOMPROBANTE table, and writes
 * an audit entry for each change. Each write method opens the shared connection through ser and
 * starts a named ReadCommitted transaction. It runs its statement on the shared command, then
 * passes that same command to the audit call, so the change and its audit row commit or roll back
 * together. On failure a write rolls back and returns false, and a finally block closes the
 * connection. The two read methods fill and return reusable in-memory tables, ignoring any query
 * error.
 */
using System;
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace SentTipoComprobante
{
    /// <summary>
    /// Every method shares one connection, one command and one transaction held in fields, so calls
    /// on one instance must not overlap.
    /// </summary>
    public class TipoComprobante
    {
        Funcion.Funcion funcion;
        SentAuditoria.Auditoria auditoria;
        BD.ABD ser;
        System.Data.SqlClient.SqlConnection sqlc;
        System.Data.SqlClient.SqlCommand cmd;
        System.Data.SqlClient.SqlTransaction myTrans;
        string sql;
        /// <summary>
        /// dtCodigo and dtDescripcion are created once, and the read methods clear their rows
        /// before refilling them. Callers always receive these same instances, so a later call
        /// replaces rows an earlier caller may still hold.
        /// </summary>
        DataTable dtCodigo;
        DataTable dtDescripcion;
        //Tablas en memoria
        System.Data.SqlClient.SqlDataReader dr;
        System.Data.SqlClient.SqlDataAdapter da;

        public TipoComprobante()
        {
            funcion = new Funcion.Funcion();
            auditoria = new SentAuditoria.Auditoria();
            ser = new BD.ABD();
            dtCodigo = new System.Data.DataTable("CODIGO");
            dtDescripcion = new System.Data.DataTable("DESCRIPCION");
            cmd = new System.Data.SqlClient.SqlCommand();
            sqlc = new System.Data.SqlClient.SqlConnection();
        }

        #region Acciones
        public bool Insertar(string codigo, string descripcion, string compras, string ventas, string cobros, string pagos, string inventario, string conventa, string concompra, string NCredito, string NDebito, string otros, string codplancuenta, long codUsuario, long codEmpresa,int modalidadpago ,int condicionVenta)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarTipoComprobante");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            // A plan-account code that Val reads as zero, such as "" or "0", becomes the "NULL"
            // marker, which later becomes DBNull when the parameter is added; for example "" leads
            // to CODPLANCUENTA stored as NULL.
            if (Conversion.Val(codplancuenta) == 0)
                codplancuenta = "NULL";
            if (Conversions.ToDouble(compras) == -1)
                compras = Conversions.ToString(1);
            if (Conversions.ToDouble(ventas) == -1)
                ventas = Conversions.ToString(1);
            if (Conversions.ToDouble(cobros) == -1)
                cobros = Conversions.ToString(1);
            if (Conversions.ToDouble(pagos) == -1)
                pagos = Conversions.ToString(1);
            if (Conversions.ToDouble(inventario) == -1)
                inventario = Conversions.ToString(1);
            if (Conversions.ToDouble(NCredito) == -1)
                NCredito = Conversions.ToString(1);
            if (Conversions.ToDouble(NDebito) == -1)
                NDebito = Conversions.ToString(1);
            if (Conversions.ToDouble(otros) == -1)
                otros = Conversions.ToString(1);

            try
            {
                sql = "";
                // The new code is MAX(CODCOMPROBANTE)+1 over the whole table, or 1 when the table
                // is empty, computed in the same batch as the insert; a current maximum of 7 gives
                // 8. User, company, payment mode and sale condition are numbers concatenated into
                // the text, and FECGRA takes the server time.
                sql = "DECLARE @CODIGO AS NUMERIC(18) " +
                    "SET @CODIGO = (SELECT ISNULL(MAX(CODCOMPROBANTE), 0) + 1 FROM TIPOCOMPROBANTE) " +
                    "INSERT INTO " +
                    "TIPOCOMPROBANTE(CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, COMPRAS, VENTAS, COBROS, PAGOS, INVENTARIO," +
                    "CONVENTAS, CONCOMPRAS, NCREDITO, NDEBITO, OTROS, CODPLANCUENTA, CODUSUARIO, CODEMPRESA, FECGRA, MODALIDADPAGO, CONDICIONVENTA) " +
                    "VALUES(@CODIGO, @NUMTIPOCOMPRO, @DESCOMPROBANTE, @COMPRAS, @VENTAS, @COBROS, @PAGOS, @INVENTARIO, " +
                    "@CONVENTAS, @CONCOMPRAS, @NCREDITO, @NDEBITO, @OTROS, @CODPLANCUENTA, " +
                    Conversions.ToString(codUsuario) + ", " + Conversions.ToString(codEmpresa) + ", " + "GETDATE(), "+Conversions.ToString(modalidadpago)+","+ Conversions.ToString(condicionVenta) +")";
                // Removes parameters left on the shared command by an earlier call.
                cmd.Parameters.Clear();
                // A null code or description is sent as an empty string, whereas a null flag is
                // sent as DBNull.
                cmd.Parameters.AddWithValue("@NUMTIPOCOMPRO", (object)codigo ?? "");
                cmd.Parameters.AddWithValue("@DESCOMPROBANTE", (object)descripcion ?? "");
                cmd.Parameters.AddWithValue("@COMPRAS", (object)compras ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@VENTAS", (object)ventas ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@COBROS", (object)cobros ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@PAGOS", (object)pagos ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@INVENTARIO", (object)inventario ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@CONVENTAS", (object)conventa ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@CONCOMPRAS", (object)concompra ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@NCREDITO", (object)NCredito ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@NDEBITO", (object)NDebito ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@OTROS", (object)otros ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", codplancuenta == "NULL" ? (object)DBNull.Value : codplancuenta);
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                // Parameters are cleared before the audit call because that call receives this
                // same command, already bound to the open transaction.
                cmd.Parameters.Clear();

                // The 1, 0, 0 flags mark an insert; Modificar passes 0, 1, 0 and Eliminar passes
                // 0, 0, 1. The audit row is written before Commit, so a failure here also undoes
                // the insert.
                auditoria.InsertarTabla("Tipo de Comprobante", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);

                myTrans.Commit();

                return true;
            }
            catch (Exception e)
            {
                Exception ex = e;

                // Here the error is shown before the rollback is attempted.
                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, null);

                // Rollback uses the name given to BeginTransaction; if the rollback itself throws,
                // false is still returned.
                try
                {
                    myTrans.Rollback("InsertarTipoComprobante");
                }
                catch (Exception ex2)
                {
                    Exception ex3 = ex2;
                    if ((myTrans.Connection != null))
                    {
                        return false;
                    }
                }
                return false;
            }
            finally
            {
                // Runs after the return value is chosen, on success and failure alike.
                ser.Cerrar(ref sqlc);
            }
        }

        /// <summary>
        /// codigo selects the row to update, while numcodigo is used only in the audit entry.
        /// </summary>
        public bool Modificar(Int64 codigo, string numcodigo, string descripcion, string compras, string ventas, string cobros, string pagos, string inventario, string conventa, string concompra, string NCredito, string NDebito, string otros, string codplancuenta, Int64 codUsuario, Int64 codEmpresa, int modalidadpago, int condicionVenta)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarTipoComprobante");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            if (Conversion.Val(codplancuenta) == 0)
                codplancuenta = "NULL";
            if (Conversions.ToDouble(compras) == -1)
                compras = Conversions.ToString(1);
            if (Conversions.ToDouble(ventas) == -1)
                ventas = Conversions.ToString(1);
            if (Conversions.ToDouble(cobros) == -1)
                cobros = Conversions.ToString(1);
            if (Conversions.ToDouble(pagos) == -1)
                pagos = Conversions.ToString(1);
            if (Conversions.ToDouble(inventario) == -1)
                inventario = Conversions.ToString(1);
            if (Conversions.ToDouble(NCredito) == -1)
                NCredito = Conversions.ToString(1);
            if (Conversions.ToDouble(NDebito) == -1)
                NDebito = Conversions.ToString(1);
            if (Conversions.ToDouble(otros) == -1)
                otros = Conversions.ToString(1);

            try
            {
                sql = "";
                // Overwrites every listed column; NUMTIPOCOMPRO and CODEMPRESA are left as they
                // are. The affected-row count is not checked, so an unknown CODCOMPROBANTE changes
                // nothing and the method still commits and returns true.
                sql = "UPDATE TIPOCOMPROBANTE " +
                    "SET DESCOMPROBANTE = @DESCOMPROBANTE, COMPRAS = @COMPRAS, VENTAS = @VENTAS, COBROS = @COBROS," +
                    "PAGOS = @PAGOS, INVENTARIO = @INVENTARIO, CONVENTAS = @CONVENTAS, CONCOMPRAS = @CONCOMPRAS," +
                    "NCREDITO = @NCREDITO, NDEBITO = @NDEBITO, OTROS = @OTROS, CODPLANCUENTA = @CODPLANCUENTA," +
                    "CODUSUARIO = " + Conversions.ToString(codUsuario) + ", FECGRA = GETDATE(), MODALIDADPAGO = "+Conversions.ToString(modalidadpago)+", "+
                    "CONDICIONVENTA = " + Conversions.ToString(condicionVenta) + " WHERE " +
                    "CODCOMPROBANTE = " + Conversions.ToString(codigo) + " ";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@DESCOMPROBANTE", (object)descripcion ?? "");
                cmd.Parameters.AddWithValue("@COMPRAS", (object)compras ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@VENTAS", (object)ventas ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@COBROS", (object)cobros ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@PAGOS", (object)pagos ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@INVENTARIO", (object)inventario ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@CONVENTAS", (object)conventa ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@CONCOMPRAS", (object)concompra ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@NCREDITO", (object)NCredito ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@NDEBITO", (object)NDebito ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@OTROS", (object)otros ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", codplancuenta == "NULL" ? (object)DBNull.Value : codplancuenta);
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                auditoria.InsertarTabla("Tipo de Comprobante", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);

                myTrans.Commit();

                return true;
            }
            catch (Exception ex1)
            {
                Exception ex = ex1;

                // If the rollback throws while the transaction still has a connection, the method
                // returns false without a message box; otherwise it shows the original error after
                // the rollback.
                try
                {
                    myTrans.Rollback("ModificarTipoComprobante");
                }
                catch (Exception ex2)
                {
                    Exception ex3 = ex2;
                    if ((myTrans.Connection != null))
                    {
                        return false;
                    }
                }
                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, null);
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }

        /// <summary>
        /// Failure only returns false, and no message box is shown.
        /// </summary>
        public bool Eliminar(long codigo, string numcodigo, string descripcion, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTipoComprobante");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // The row is matched on CODCOMPROBANTE alone, while the audit row records the
                // numcodigo and descripcion given by the caller, not values read from the deleted
                // row.
                sql = "DELETE FROM TIPOCOMPROBANTE WHERE " +
                "CODCOMPROBANTE = " + Conversions.ToString(codigo) + " ";
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();

                auditoria.InsertarTabla("Tipo de Comprobante", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);

                myTrans.Commit();

                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("EliminarTipoComprobante");
                }
                catch (Exception ex2)
                {
                    if ((myTrans.Connection != null))
                    {
                        return false;
                    }
                }
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }
        #endregion

        #region CargarDatos
        /// <summary>
        /// The codigo argument is compared with CODEMPRESA, so the result lists every
        /// CODCOMPROBANTE belonging to one company.
        /// </summary>
        public DataTable DsRecorrerCodigo(long codigo)
        {
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            sql = "SELECT CODCOMPROBANTE FROM TIPOCOMPROBANTE WHERE CODEMPRESA = " + Conversions.ToString(codigo) + "";
            // Any error is ignored and the table, already emptied, is returned; an empty result
            // can mean either no rows or a failed query.
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                da.Fill(dtCodigo);
            }
            catch (Exception ex)
            {
                
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtCodigo;
        }


        /// <summary>
        /// Loads one row by CODCOMPROBANTE. The left join keeps types that have no plan account and
        /// reports them with CODPLANCUENTA 0 and a single space for the account number and
        /// description; modalidadpago and CONDICIONVENTA default to 0.
        /// </summary>
        public DataTable DsRecorrerDescripcion(long codigo)
        {
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            sql = "SELECT RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, TC.COMPRAS AS COMPRAS, TC.VENTAS AS VENTAS, " +
                "TC.COBROS AS COBROS, TC.PAGOS AS PAGOS, TC.INVENTARIO AS INVENTARIO, TC.CONVENTAS AS CONVENTAS, TC.CONCOMPRAS AS CONCOMPRAS, " +
                "TC.NCREDITO AS NCREDITO, TC.NDEBITO AS NDEBITO, TC.OTROS AS OTROS, ISNULL(C.CODPLANCUENTA, 0) AS CODPLANCUENTA, " +
                "ISNULL(RTRIM(C.NUMPLANCUENTA), ' ') AS NUMPLANCUENTA, ISNULL(RTRIM(C.DESPLANCUENTA), ' ') AS DESPLANCUENTA,isnull(tc.modalidadpago,0) as modalidadpago,isnull(tc.CONDICIONVENTA,0) as CONDICIONVENTA " +
                "FROM TIPOCOMPROBANTE TC LEFT OUTER JOIN PLANCUENTAS C ON TC.CODPLANCUENTA = C.CODPLANCUENTA " +
                "WHERE TC.CODCOMPROBANTE = " + Conversions.ToString(codigo) + "";
            // Errors are handled as in DsRecorrerCodigo: they are ignored and the emptied table is
            // returned.
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                da.Fill(dtDescripcion);
            }
            catch (Exception ex)
            {
                
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtDescripcion;
        }
        #endregion
    }
}
