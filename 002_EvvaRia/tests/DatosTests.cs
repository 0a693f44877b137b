/*
 * Tests the Access data layer, the XML table scripts with the CreateTablesEBS record stamping, and
 * the query form. Each test that writes data uses a new folder from Ayuda.CarpetaNueva, so no
 * files are shared between tests.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using EvvaRia;
using EvvaRia.DbControlEBS;
using Xunit;

public class DatosTests
{
    [Fact]
    public void AccessControl_TablasCamposYRegistrosEnUnArchivo()
    {
        AccessControl ac = new AccessControl { MsgBoxesAccess = false };
        string ruta = Path.Combine(Ayuda.CarpetaNueva(), "prueba.ebsdb");
        // This overload takes only the file path.
        string con = ac.Access_Conexion(ruta);

        Assert.True(ac.Access_CrearTabla(con, "CLIENTE", new[] { "Id AUTOINCREMENT", "NOMBRE TEXT(50)", "EDAD INT", "VIP BIT" }, "Id"));
        // Creating a table that already exists returns false instead of throwing.
        Assert.False(ac.Access_CrearTabla(con, "CLIENTE", new[] { "Id AUTOINCREMENT" }, "Id"));
        // The password ends the connection string; a Data Source at the end still names the file.
        Assert.Equal("x", ac.Access_Password(ac.Access_Conexion("datos.ebsdb", "u", "x")));
        // A connection string written by hand with only the provider and Data Source reaches the
        // same file.
        Assert.True(ac.Access_TablaExiste("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + ruta, "CLIENTE"));
        // The apostrophe in O'Neil must survive the insert, so quoting is handled by the insert
        // call.
        Assert.True(ac.Access_InsertInTabla(con, "CLIENTE", new[] { "NOMBRE", "EDAD", "VIP" }, new[] { "TEXT(50)", "INT", "BIT" }, new[] { "O'Neil", "30", "1" }));
        // A null INT value is stored as -1, which a later assert reads back.
        Assert.True(ac.Access_InsertInTabla(con, "CLIENTE", new[] { "NOMBRE", "EDAD" }, new[] { "TEXT(50)", "INT" }, new[] { "Luis", null }));
        Assert.False(ac.Access_InsertInTabla(con, "NO_EXISTE", new[] { "NOMBRE" }, new[] { "TEXT(50)" }, new[] { "x" }));
        // The filter is passed verbatim, so the caller doubles the quote itself.
        Assert.True(ac.Access_UpdateInTabla(con, "CLIENTE", new[] { "EDAD" }, new[] { "INT" }, new[] { "31" }, "NOMBRE='O''Neil'"));
        // An empty filter is refused, so an update without a WHERE clause does not run.
        Assert.False(ac.Access_UpdateInTabla(con, "CLIENTE", new[] { "EDAD" }, new[] { "INT" }, new[] { "1" }, ""));
        Assert.Equal(2, ac.Access_CountRegistros(con, "CLIENTE"));
        Assert.Equal(-1, Convert.ToInt32(ac.Access_QueryExe(con, "SELECT EDAD FROM CLIENTE WHERE NOMBRE='Luis'").Rows[0][0]));
        Assert.True(ac.Access_ValorCeldaExiste(con, "CLIENTE", "NOMBRE", "Luis", true));
        Assert.False(ac.Access_ValorCeldaExiste(con, "CLIENTE", "NOMBRE", "Ana", false));

        // The key lookup matches "id" to the column Id regardless of case.
        Assert.True(ac.Access_LlaveExiste(con, "id"));
        Assert.False(ac.Access_LlaveExiste(con, "NOMBRE"));
        // With false the key list yields column names, and with true it yields table names.
        Assert.Equal("Id", ac.Access_ListaLlaves(con, false).Rows[0]["COLUMN_NAME"]);
        Assert.Equal("CLIENTE", ac.Access_ListaLlaves(con, true).Rows[0]["TABLE_NAME"]);

        Assert.True(ac.Access_AgregarCampoInTabla(con, "CLIENTE", "CIUDAD", "TEXT(50)"));
        Assert.True(ac.Access_RenombrarCampoInTabla(con, "CLIENTE", "CIUDAD", "LOCALIDAD", "TEXT(50)"));
        Assert.False(ac.Access_CampoExiste(con, "CLIENTE", "CIUDAD"));
        Assert.True(ac.Access_CampoExiste(con, "CLIENTE", "LOCALIDAD"));
        Assert.True(ac.Access_BorrarCampoInTabla(con, "CLIENTE", "LOCALIDAD"));
        // Dropping a field that no longer exists returns false.
        Assert.False(ac.Access_BorrarCampoInTabla(con, "CLIENTE", "LOCALIDAD"));

        // The copy carries the rows too, since RESPALDO later counts 2. Copying onto an existing
        // name returns false.
        Assert.True(ac.Access_CopiarTabla(con, "CLIENTE", "CLIENTE2"));
        Assert.False(ac.Access_CopiarTabla(con, "CLIENTE", "CLIENTE2"));
        Assert.True(ac.Access_RenombrarTabla(con, "CLIENTE2", "RESPALDO"));
        Assert.Equal(new[] { "CLIENTE", "RESPALDO" }, ac.Access_ListaTablas(con).Cast<string>().OrderBy(t => t));
        Assert.Equal(2, ac.Access_CountRegistros(con, "RESPALDO"));

        Assert.Equal(true, ac.Access_DeleteInTabla(con, "CLIENTE", "NOMBRE", "TEXT", "Luis"));
        Assert.Equal(1, ac.Access_CountRegistros(con, "CLIENTE"));
        Assert.True(ac.Access_BorrarTabla(con, "RESPALDO"));
        Assert.False(ac.Access_TablaExiste(con, "RESPALDO"));
        // After the table is dropped, the count gives 0 and a query gives null instead of
        // throwing.
        Assert.Equal(0, ac.Access_CountRegistros(con, "RESPALDO"));
        Assert.Null(ac.Access_QueryExe(con, "SELECT * FROM RESPALDO"));
    }

    [Fact]
    public void CreateTablesEBS_CreaTablasDelXmlYSellaInsertsYUpdates()
    {
        TablesEBS tablas = new TablesEBS();
        tablas.CargaScriptXml(Path.Combine(Ayuda.Plantillas, "PERSONA.xml"));
        string ruta = Path.Combine(Ayuda.CarpetaNueva(), "personas.ebsdb");
        CreateTablesEBS alta = new CreateTablesEBS("Tickets", "ana");
        Assert.True(alta.CrearTablas(ruta, tablas));
        // The second call succeeds because existing tables count as created.
        Assert.True(alta.CrearTablas(ruta, tablas));

        CreateTablesEBS.Registro registro = new CreateTablesEBS.Registro(tablas["TIPO_PERSONA"]);
        // An unknown field throws at assignment, before any database access.
        Assert.Throws<ArgumentException>(() => registro["NO_EXISTE"] = "x");
        registro["TIPO"] = "FISICA";
        // In a new file RowId starts at 1, and UltimoIdReg reports it.
        Assert.True(alta.Insert(registro, ruta, "", ""));
        Assert.Equal(1, alta.UltimoIdReg);
        // The same record is reused: only TIPO changes, and the stamps are overwritten in place.
        registro["TIPO"] = "MORAL";
        Assert.True(alta.Insert(registro, ruta, "", ""));
        Assert.Equal(2, alta.UltimoIdReg);
        // The table was never created, so the insert fails and UltimoIdReg goes back to 0.
        Assert.False(alta.Insert(new CreateTablesEBS.Registro(new TablesEBS.TableEBS { TableName = "NO_EXISTE" }), ruta, "", ""));
        Assert.Equal(0, alta.UltimoIdReg);

        CreateTablesEBS.RegistroUpdate cambio = new CreateTablesEBS.RegistroUpdate(tablas["TIPO_PERSONA"], "RowId=1");
        cambio["TIPO"] = "EXTRANJERA";
        // A second instance with another app id and user updates the row, so its LastUpdate fields
        // differ from the Created fields, which stay as they were.
        Assert.True(new CreateTablesEBS("Core", "luis").Update(cambio, ruta, "", ""));

        AccessControl ac = new AccessControl();
        DataTable filas = ac.Access_QueryExe(ac.Access_Conexion(ruta), "SELECT * FROM TIPO_PERSONA ORDER BY RowId");
        // The columns come back as the ten system columns followed by the script's field.
        Assert.Equal(CreateTablesEBS.CamposSistema.Concat(new[] { "TIPO" }), filas.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
        DataRow fila = filas.Rows[0];
        // RemoteId comes back as the text "0", while EstatusSystem is the number 0.
        Assert.Equal(new object[] { "EXTRANJERA", "0", 0, "ana", "Tickets", "luis", "Core" },
            new[] { fila["TIPO"], fila["RemoteId"], fila["EstatusSystem"], fila["CreatedBy"], fila["CreatedAppId"], fila["LastUpdateBy"], fila["LastUpdateAppId"] });
        Assert.True((DateTime)fila["LastUpdateDate"] >= (DateTime)fila["CreatedDate"]);
        Assert.Equal("MORAL", filas.Rows[1]["TIPO"]);
    }

    [Fact]
    public void TablesEBS_ElXmlGeneradoSeVuelveACargarYSirveASqlServer()
    {
        TablesEBS tablas = new TablesEBS();
        tablas.CargaScriptXml(Path.Combine(Ayuda.Plantillas, "USUARIOS.xml"));
        string xml = Path.Combine(Ayuda.CarpetaNueva(), "copia.xml");
        // The generated XML is written out and then loaded through the SQL Server subclass.
        File.WriteAllText(xml, tablas.GeneraScriptXml());

        TablesSqlServerEBS copia = new TablesSqlServerEBS();
        copia.CargaScriptXml(xml);
        // Table order in the script is preserved.
        Assert.Equal(new[] { "USUARIO", "APP", "PERMISOS_EBS", "ROL_EBS" }, copia.Tablas.Select(t => t.TableName));
        Assert.IsType<TablesSqlServerEBS.TableSqlServerEBS>(copia["ROL_EBS"]);
        Assert.Equal(new[] { "INT", "TEXT(50)" }, copia["PERMISOS_EBS"].Tipos);
        Assert.Null(copia["NO_EXISTE"]);
    }

    /// <summary>
    /// Builds a three-row table with an integer RowId. Both form tests use it.
    /// </summary>
    static DataTable Clientes()
    {
        DataTable tabla = new DataTable();
        tabla.Columns.Add("RowId", typeof(int));
        tabla.Columns.Add("NOMBRE");
        tabla.Rows.Add(1, "Ana");
        tabla.Rows.Add(2, "Luis");
        tabla.Rows.Add(3, "Lucía");
        return tabla;
    }

    [Fact]
    public void FORM_ConsultaDatos_FiltraYEntregaElRegistroElegido()
    {
        // The form is built from an in-memory table, searching on NOMBRE with RowId as the key
        // column. The key column is hidden in the grid.
        using (FORM_ConsultaDatos consulta = new FORM_ConsultaDatos(Clientes(), "NOMBRE", "RowId") { CampoDatoSelecc = "NOMBRE" })
        {
            consulta.Show();
            Assert.False(consulta.DATAGRID_Consulta.Columns["RowId"].Visible);
            consulta.TEXTBOX_TextBus.Text = "Lu";
            // "Lu" matches both Luis and Lucía.
            Assert.Equal(2, consulta.DATAGRID_Consulta.Rows.Count);

            // A search that shows no row leaves nothing to apply.
            consulta.TEXTBOX_TextBus.Text = "zz";
            // Ayuda.Mensaje returns the text of the message box that the click opens, and closes
            // the box.
            Assert.Equal("Debe tener un registro seleccionado", Ayuda.Mensaje(consulta.BOTON_Aplicar.PerformClick));
            Assert.False(consulta.Aplicar);

            consulta.TEXTBOX_TextBus.Text = "Lu";
            // Makes a cell of the Lucía row current, so Aplicar picks that row.
            consulta.DATAGRID_Consulta.CurrentCell = consulta.DATAGRID_Consulta.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["NOMBRE"].Value == "Lucía").Cells["NOMBRE"];
            consulta.BOTON_Aplicar.PerformClick();

            Assert.True(consulta.Aplicar);
            Assert.Equal("Lucía", consulta.RegistroSelecc["NOMBRE"]);
            // The selected id is read from the RowId column, which is 3 for Lucía.
            Assert.Equal(3, consulta.RowIdSelecc);
        }
    }

    [Fact]
    public void FORM_ConsultaDatos_ConsultaAccessYExportaXml()
    {
        string ruta = Path.Combine(Ayuda.CarpetaNueva(), "clientes.ebsdb");
        AccessControl ac = new AccessControl();
        string con = ac.Access_Conexion(ruta);
        ac.Access_CrearTabla(con, "CLIENTE", new[] { "RowId AUTOINCREMENT", "NOMBRE TEXT(50)", "ACTIVO INT" }, "RowId");
        foreach (DataRow fila in Clientes().Rows)
            ac.Access_InsertInTabla(con, "CLIENTE", new[] { "NOMBRE", "ACTIVO" }, new[] { "TEXT", "INT" }, new[] { (string)fila["NOMBRE"], fila["RowId"].ToString() == "1" ? "0" : "1" });

        using (FORM_ConsultaDatos consulta = new FORM_ConsultaDatos("CLIENTE", "RowId,NOMBRE", "ACTIVO=1", con, "NOMBRE"))
        {
            consulta.Show();
            Assert.Equal(new[] { "Luis", "Lucía" }, consulta.Dt.Rows.Cast<DataRow>().Select(r => r["NOMBRE"]));
            // "cí" sits in the middle of Lucía, so the search matches inside the text and not only
            // at its start.
            consulta.TEXTBOX_TextBus.Text = "cí";
            Assert.Equal("Lucía", consulta.Dt.Rows.Cast<DataRow>().Single()["NOMBRE"]);

            // The column picked stays picked from one keystroke to the next.
            consulta.COMBO_CampoBusqueda.Text = "RowId";
            // Clearing the text and then typing "3" searches the RowId column, where Lucía has id
            // 3.
            consulta.TEXTBOX_TextBus.Text = "";
            consulta.TEXTBOX_TextBus.Text = "3";
            Assert.Equal("Lucía", consulta.Dt.Rows.Cast<DataRow>().Single()["NOMBRE"]);
        }

        // The XML export runs as a scenario in a separate process. An exit code of 0 means it
        // finished without failing.
        Assert.Equal(0, Ayuda.EnProceso(nameof(UtilidadesTests.ExportaXml), ruta).ExitCode);
    }

}
