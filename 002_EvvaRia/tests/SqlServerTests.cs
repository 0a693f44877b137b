/*
 * Runs SQLServerControl against a server process started by Ayuda.ServidorSql on a free local
 * port. xUnit creates a new instance of the test class for each test, so each test gets its own
 * server, and Dispose kills it. Control builds the login connection string and can create a
 * database and point Initial Catalog at it. The tests cover schema calls, inserts with quoting and
 * nulls, batches, transactions with savepoints, a stored procedure, and error reporting.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Linq;
using EvvaRia;
using Xunit;

public class SqlServerTests : IDisposable
{
    readonly Process Servidor;
    /// <summary>
    /// The connection string ends at "Password=" so that callers can append either the right
    /// password or a wrong one.
    /// </summary>
    readonly string Servidor_;

    public SqlServerTests()
    {
        int puerto;
        Servidor = Ayuda.ServidorSql(out puerto);
        Servidor_ = "Data Source=127.0.0.1," + puerto + ";User Id=sa;Password=";
    }

    public void Dispose()
    {
        Servidor.Kill();
    }

    SQLServerControl Control(string baseDatos)
    {
        SQLServerControl sc = new SQLServerControl { CadenaConeccion = Servidor_ + "Clave123" };
        if (baseDatos != null)
        {
            // CREATE DATABASE runs before Initial Catalog is added, so it executes on the login's
            // default database.
            sc.EjecutaQuery("CREATE DATABASE [" + baseDatos + "]");
            sc.CadenaConeccion += ";Initial Catalog=" + baseDatos;
        }
        return sc;
    }

    [Fact]
    public void SQLServerControl_BasesTablasCamposYRegistros()
    {
        SQLServerControl sc = Control("Ventas");
        Assert.Contains("Ventas", sc.ListaBasesDatos().Rows.Cast<DataRow>().Select(r => (string)r["name"]));
        Assert.Equal("sa", sc.UserLogged().Rows[0][0]);
        Assert.Equal("sa", sc.ListUserLogin().Rows[0]["name"]);

        // Access-style type names are accepted here.
        Assert.True(sc.CrearTablaSQLServer("CLIENTE", new[] { "RowId AUTOINCREMENT", "NOMBRE TEXT(50)", "SALDO DOUBLE", "ALTA DATE" }, "RowId"));
        Assert.True(sc.TablaExiste("cliente"));
        // Fields are listed in creation order.
        Assert.Equal(new[] { "RowId", "NOMBRE", "SALDO", "ALTA" }, sc.ListaCampos("CLIENTE").Rows.Cast<DataRow>().Select(r => (string)r["COLUMN_NAME"]));
        Assert.True(sc.AgregarCampoInTabla("CLIENTE", "ACTIVO", "INT"));
        // CampoExiste is checked once on a new control with no open connection, and again below
        // after Conectar.
        Assert.True(new SQLServerControl { CadenaConeccion = sc.CadenaConeccion }.CampoExiste("CLIENTE", "ACTIVO"));
        sc.Conectar();
        Assert.True(sc.CampoExiste("CLIENTE", "ACTIVO"));
        Assert.False(sc.CampoExiste("CLIENTE", "OTRO"));
        sc.Desconectar();

        // Values are passed as text. The null ACTIVO becomes -1, as the row read back shows.
        Assert.True(sc.InsertaEnTabla("CLIENTE", new[] { "NOMBRE", "SALDO", "ALTA", "ACTIVO" }, new[] { "TEXT(50)", "DOUBLE", "DATE", "INT" }, new object[] { "O'Neil", "10.5", "2026-12-01 09:30:00", null }));
        // The types argument is null here. The parameters are bound by name.
        Assert.True(sc.EjecutaQueryWithParameters("INSERT INTO CLIENTE(NOMBRE, SALDO, ACTIVO) VALUES(@NOMBRE, @SALDO, @ACTIVO)", new[] { "NOMBRE", "SALDO", "ACTIVO" }, null, new object[] { "Luis", 3.25, 1 }));
        Assert.True(sc.ActualizaEnTabla("CLIENTE", new[] { "SALDO" }, new[] { "DOUBLE" }, new object[] { "20" }, "NOMBRE='O''Neil'"));
        Assert.False(sc.InsertaEnTabla("NO_EXISTE", new[] { "X" }, new[] { "INT" }, new object[] { 1 }));

        // Two statements in one query give two result tables. The first uses a three-part name.
        DataSet ds = sc.EjecutaQuery("SELECT * FROM Ventas.dbo.CLIENTE ORDER BY RowId; SELECT COUNT(*) FROM CLIENTE");
        DataRow fila = ds.Tables[0].Rows[0];
        // Integer columns come back as long values, including the RowId of 1.
        Assert.Equal(new object[] { 1L, "O'Neil", 20.0, new DateTime(2026, 12, 1, 9, 30, 0), -1L }, fila.ItemArray);
        Assert.Equal("Luis", ds.Tables[0].Rows[1]["NOMBRE"]);
        Assert.Equal(2L, ds.Tables[1].Rows[0][0]);

        Assert.True(sc.EjecutaScript("UPDATE CLIENTE SET ACTIVO = 0"));
        // FilasAfectadas holds the row count of the last script, which is 2.
        Assert.Equal(2, sc.FilasAfectadas);
        // Batches are separated by character 1. The failing second batch does not make the call
        // return false, and its error text is collected in LogErroresTemp.
        Assert.True(sc.EjecutaScriptPorLotes("DELETE FROM CLIENTE WHERE RowId = 2" + (char)1 + "INSERT INTO NO_EXISTE VALUES(1)" + (char)1));
        Assert.Contains("NO_EXISTE", sc.LogErroresTemp);

        // Quoted text keeps Access type names, a three-letter type is quoted, a null number is -1 as on insert.
        Assert.True(sc.InsertaEnTabla("CLIENTE", new[] { "NOMBRE", "SALDO" }, new[] { "TEXT(50)", "BIT" }, new object[] { "UPDATE DATE", "1" }));
        // A null value in an update also becomes -1.
        Assert.True(sc.ActualizaEnTabla("CLIENTE", new[] { "ACTIVO" }, new[] { "INT" }, new object[] { null }, "SALDO=1"));
        Assert.Equal(new object[] { "UPDATE DATE", -1L }, sc.EjecutaQuery("SELECT NOMBRE, ACTIVO FROM CLIENTE WHERE SALDO=1").Tables[0].Rows[0].ItemArray);
        Assert.True(sc.BorrarTabla("CLIENTE"));
        Assert.False(sc.TablaExiste("CLIENTE"));
    }

    [Fact]
    public void SQLServerControl_TransaccionesConfirmanYRegresan()
    {
        SQLServerControl sc = Control("Caja");
        sc.EjecutaScript("CREATE TABLE MOVIMIENTO(ID INT, CONCEPTO TEXT(20))");

        Assert.True(sc.IniciarTransaccion());
        sc.EjecutaScript("INSERT INTO MOVIMIENTO VALUES(1, 'uno')");
        Assert.True(sc.GuardaTransaccion("punto"));
        sc.EjecutaScript("INSERT INTO MOVIMIENTO VALUES(2, 'dos')");
        // Rolling back to the savepoint drops row 2 and keeps row 1, which the commit then makes
        // permanent.
        Assert.True(sc.FinalizaTransaccion(SQLServerControl.TypeFinishedTransaction.Rollback, "punto"));
        Assert.True(sc.FinalizaTransaccion(SQLServerControl.TypeFinishedTransaction.Commit));

        Assert.True(sc.IniciarTransaccion("otra"));
        sc.EjecutaScript("INSERT INTO MOVIMIENTO VALUES(3, 'tres')");
        // Queries and parameterised statements run inside the open transaction.
        Assert.True(sc.EjecutaQueryWithParameters("INSERT INTO MOVIMIENTO VALUES(@ID, @CONCEPTO)", new[] { "ID", "CONCEPTO" }, null, new object[] { 4, "cuatro" }));
        // Inside the transaction the count is 3: row 1 plus rows 3 and 4.
        Assert.Equal(3L, sc.EjecutaQuery("SELECT COUNT(*) FROM MOVIMIENTO").Tables[0].Rows[0][0]);
        Assert.True(sc.FinalizaTransaccion(SQLServerControl.TypeFinishedTransaction.Rollback));

        // A separate control outside the transaction sees only the committed row.
        Assert.Equal(new[] { "uno" }, new SQLServerControl { CadenaConeccion = sc.CadenaConeccion }.EjecutaQuery("SELECT CONCEPTO FROM MOVIMIENTO").Tables[0].Rows.Cast<DataRow>().Select(r => (string)r[0]));
    }

    [Fact]
    public void SQLServerControl_ProcedimientoAlmacenado()
    {
        SQLServerControl sc = Control("Nomina");
        sc.EjecutaScript("CREATE TABLE EMPLEADO(NOMBRE TEXT(50), SUELDO FLOAT)");
        sc.EjecutaScript("CREATE PROCEDURE AltaEmpleado @nombre NVARCHAR(50), @sueldo FLOAT AS INSERT INTO EMPLEADO VALUES(@nombre, @sueldo); SELECT COUNT(*) FROM EMPLEADO");
        Assert.Equal("AltaEmpleado", sc.ListaProcedimientos().Rows[0]["name"]);

        // SqlParameterCollection has no public constructor, so a collection is taken from a
        // throwaway SqlCommand.
        SqlParameterCollection parametros = new SqlCommand().Parameters;
        parametros.AddWithValue("@nombre", "Ana");
        // The text form is name=type=value.
        parametros.Add(sc.ConvertStringParameterEbsToSQLParameter("@sueldo=FLOAT=1500.5"));
        // On a connection the caller opened, the next query runs after the procedure.
        sc.Conectar();
        Assert.NotNull(sc.EjecutaProcedimientoAlmacenado("AltaEmpleado", parametros));
        Assert.Equal(1500.5, sc.EjecutaQuery("SELECT SUELDO FROM EMPLEADO WHERE NOMBRE='Ana'").Tables[0].Rows[0][0]);
        sc.Desconectar();
    }

    [Fact]
    public void SQLServerControl_ErroresLanzanOSeReportan()
    {
        SQLServerControl sc = Control("Errores");
        // By default errors are thrown as Exception, and the message carries the server's text.
        Exception ex = Assert.Throws<Exception>(() => sc.EjecutaQuery("SELECT * FROM NO_EXISTE"));
        Assert.Contains("NO_EXISTE", ex.Message);

        sc.MostrarErrores = false;
        // With MostrarErrores false, the query returns null and sets Error and MensajeError
        // instead of throwing.
        Assert.Null(sc.EjecutaQuery("SELECT * FROM NO_EXISTE"));
        Assert.True(sc.Error);
        Assert.Contains("NO_EXISTE", sc.MensajeError);
        Assert.False(sc.EjecutaScript("DROP TABLE NO_EXISTE"));
        // After a failed script FilasAfectadas is 0.
        Assert.Equal(0, sc.FilasAfectadas);

        // A wrong password makes Conectar return false with the server's login error.
        SQLServerControl mala = new SQLServerControl { CadenaConeccion = Servidor_ + "otra", MostrarErrores = false };
        Assert.False(mala.Conectar());
        Assert.Contains("Login failed", mala.MensajeError);
        // With no connection string, Conectar returns false when errors are hidden and throws by
        // default.
        Assert.False(new SQLServerControl { MostrarErrores = false }.Conectar());
        Assert.Throws<Exception>(() => new SQLServerControl().Conectar());
    }
}
