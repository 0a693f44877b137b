/*
 * A lookup window that lists rows in a read-only grid, narrows them as the user types and hands
 * the picked row back through public fields that the caller reads after the form closes. Rows come
 * from a DataTable passed in, or from an Access query built at Load from Table, Columns and Where.
 * A third constructor instead runs a query, writes the result to an XML file and sets Aplicar, so
 * Load only starts a timer that closes the form. Grid clicks, selection changes and Enter record
 * IndexDgWSelecc and DatoCampoSelecc, LimpiarValores clears them, and AplicarReg turns them into
 * RegistroSelecc.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.Sql;
using System.Windows.Forms;
using EvvaRia;

namespace EvvaRia 
{
    public partial class FORM_ConsultaDatos : Form
    {
        /// <summary>
        /// In DataTable mode this keeps the full source, which every filter copies. In Access mode
        /// it is replaced by each query result.
        /// </summary>
        public System.Data.DataTable Dt;
        string ColumnDefault;
        public string Table;
        public string Columns;
        public string Where;
        /// <summary>
        /// TextChanged filters in memory only when this is "Dt", a value that Load sets. The "DT"
        /// from the first constructor is not enough on its own.
        /// </summary>
        string TipoConsulta;
        string ConnectionDb;
        DataSetControl DsCtrl;
        AccessControl Ac;
        public bool Salir = false;
        public bool Aplicar = false;
        /// <summary>
        /// Stays -1 unless the picked row has a RowId column whose value converts to an int.
        /// </summary>
        public int RowIdSelecc = -1;
        /// <summary>
        /// Grid row index of the current pick, or -1 when none; AplicarReg refuses to close while
        /// it names no row shown.
        /// </summary>
        public int IndexDgWSelecc = -1;
        /// <summary>
        /// Names the column whose value is copied into DatoCampoSelecc. The caller sets it before
        /// showing the form, and while it is "" the Aplicar button starts disabled.
        /// </summary>
        public string CampoDatoSelecc = "";
        public string DatoCampoSelecc = "";
        /// <summary>
        /// Built by splitting on commas without trimming, so "a, b" yields " b", which matches no
        /// column.
        /// </summary>
        public string[] CamposInvisibles = null;
        public DataRow RegistroSelecc;
        /// <summary>
        /// Templates are matched to grid columns by Name and applied after every rebinding.
        /// </summary>
        public DataGridViewColumn[] FormatoDataGirdViewColumn;
        public bool GeneraXml = false;

        //Metodos Generales
        //constructor con un DataTable como Fuente
        public FORM_ConsultaDatos(System.Data.DataTable dt, string columnDefault, string camposInvisibles = null)
        {
            InitializeComponent();
            Dt = dt;
            ColumnDefault = columnDefault;
            if (camposInvisibles != null)
            {
                // Names that match no grid column are ignored later in FormatDGW.
                CamposInvisibles = camposInvisibles.Split(',');
            }
            TipoConsulta = "DT";            
        }

        //constructor con consulta por acces
        public FORM_ConsultaDatos(string table, string columns, string where, string connectionDb, string columnDefault,
            string camposInvisibles = null, DataGridViewColumn[] formatoDataGirdViewColumn= null)
        {
            InitializeComponent();
            Table = table;
            Columns = columns;
            Where = where;
            ConnectionDb = connectionDb;
            ColumnDefault = columnDefault;
            if (camposInvisibles != null)
            {
                CamposInvisibles = camposInvisibles.Split(',');
            }
            if (formatoDataGirdViewColumn != null)
            {
                FormatoDataGirdViewColumn = formatoDataGirdViewColumn;
            }
                       
        }

        //constructor para consulta del customizador y genera xml
        public FORM_ConsultaDatos(string dsName, string fileXmlName, string connectionDB, string Query)
        {
            InitializeComponent();
            // The query and the file write happen here, before the form is shown. The XML goes to
            // fileXmlName inside the application start-up folder.
            System.Data.DataSet ds = new System.Data.DataSet();
            ds.DataSetName = dsName;
            ConnectionDb = connectionDB;
            System.Data.DataTable Dt = new System.Data.DataTable();
            Ac = new AccessControl();
            Dt = Ac.Access_QueryExe(ConnectionDb, Query);
            ds.Tables.Add(Dt);
            ds.WriteXml(Application.StartupPath + "\\" + fileXmlName);  //Escritura sobre disco   
            GeneraXml = true;
            // Load checks this flag and only starts the closing timer, so no grid is filled in
            // this mode.
            Aplicar = true;
            Salir = false;
        }

        private void FORM_ConsultaDatos_Load(object sender, EventArgs e)
        {
            // The timer closes the form on its first tick.
            if (Aplicar == true)
            {   //este proceso es solo para el customizador de data,
                //se plica en el load
                TIMER_Salir.Enabled = Aplicar;

            }
            else

            {
                //valida que el compo de datos seleecionado no este vacio 
                //para apocar la seleccion desde la lina de comando
                if (CampoDatoSelecc == "")
                {
                    // Only the button is disabled. Enter still reaches AplicarReg.
                    BOTON_Aplicar.Enabled = false;
                }
                //cuando la consulta es mediante un Table
                if (Dt != null)
                {
                    TipoConsulta = "Dt";
                    DsCtrl = new DataSetControl();
                }
                //Cuando la consulta es mediante Access
                else
                {
                    // A null Where is turned into "" so that later checks against "" pick the
                    // query form without WHERE.
                    if (Where == null)
                    {
                        Where = "";
                    }
                    Ac = new AccessControl();
                    if (Where != "")
                    {
                        // For example, Columns "Id,Name", Table "T" and Where "Activo=1" give
                        // "SELECT Id,Name FROM T WHERE Activo=1".
                        Dt = Ac.Access_QueryExe(ConnectionDb, "SELECT " + Columns + " FROM " + Table + " WHERE " + Where);
                    }
                    else
                    {
                        Dt = Ac.Access_QueryExe(ConnectionDb, "SELECT " + Columns + " FROM " + Table);
                    }
                    TipoConsulta = "Access";
                }


                //Carga Datos DataGridView
                DATAGRID_Consulta.DataSource = new System.Data.DataTable();
                DATAGRID_Consulta.DataSource = Dt;
                // Grid columns exist only after binding, so hiding and formatting must follow it.
                FormatDGW();
            }
        }

        void FormatDGW()
        {
            int i;
            //Ajuste dinamico de campos desdel la Invoca
            if(CamposInvisibles != null){
                for (i = 0; i< CamposInvisibles.Length;i++)
                {
                    try
                    {
                        DATAGRID_Consulta.Columns[CamposInvisibles[i]].Visible = false;
                    }
                    catch
                    {
                    }
                }
            }

            // The combo text is read before Items.Clear and written back afterwards, so the chosen
            // search column survives each rebinding.
            string campoBusqueda = COMBO_CampoBusqueda.Text;
            COMBO_CampoBusqueda.Items.Clear();
            // Only visible columns are offered for searching. Because formats are applied after
            // this list is built, a column a format hides still appears in it.
            for (i = 0; i < DATAGRID_Consulta.Columns.Count; i++)
            {
                if (DATAGRID_Consulta.Columns[i].Visible == true)
                {
                    COMBO_CampoBusqueda.Items.Add(DATAGRID_Consulta.Columns[i].Name);
                }
            }

            // The column picked for the search stays; at first it is the default column, set as
            // text even when it is not in the list.
            COMBO_CampoBusqueda.Text = campoBusqueda == "" ? ColumnDefault : campoBusqueda;


            //Ajuste dinamico de formato desdel la Invoca
            if (FormatoDataGirdViewColumn != null)
            {
                // This runs after the hidden-column step, so a template's Visible value overrides
                // CamposInvisibles.
                for (i = 0; i < FormatoDataGirdViewColumn.Length; i++)
                {
                    AplicaFormatoDataGridView(FormatoDataGirdViewColumn[i]);
                }
                
            }
        }

        /// <summary>
        /// Copies many properties from the template column with the same Name, each in its own try,
        /// so a property the grid rejects does not stop the rest. A null template does nothing.
        /// </summary>
        void AplicaFormatoDataGridView(DataGridViewColumn columnaFormat)
        {
            if (columnaFormat != null)
            {
                for (int i = 0; i < DATAGRID_Consulta.Columns.Count; i++)
                {
                    if (DATAGRID_Consulta.Columns[i].Name == columnaFormat.Name)
                    {
                        try { DATAGRID_Consulta.Columns[i].Visible = columnaFormat.Visible; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].ReadOnly = columnaFormat.ReadOnly; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].Width = columnaFormat.Width; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].ValueType = columnaFormat.ValueType; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].ToolTipText = columnaFormat.ToolTipText; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].Tag = columnaFormat.Tag; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].SortMode = columnaFormat.SortMode; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].Site = columnaFormat.Site; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].Selected = columnaFormat.Selected; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].Resizable = columnaFormat.Resizable; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].MinimumWidth = columnaFormat.MinimumWidth; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].HeaderText = columnaFormat.HeaderText; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].HeaderCell = columnaFormat.HeaderCell; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].Frozen = columnaFormat.Frozen; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].FillWeight = columnaFormat.FillWeight; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].DividerWidth = columnaFormat.DividerWidth; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].DisplayIndex = columnaFormat.DisplayIndex; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].DefaultHeaderCellType = columnaFormat.DefaultHeaderCellType; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].DefaultCellStyle = columnaFormat.DefaultCellStyle; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].CellTemplate = columnaFormat.CellTemplate; }
                        catch { }
                        try { DATAGRID_Consulta.Columns[i].AutoSizeMode = columnaFormat.AutoSizeMode; }
                        catch { }

                    }
                }
            }
        }

        private void TEXTBOX_TextBus_TextChanged(object sender, EventArgs e)
        {
            // Quotes are doubled to fit inside the '...' literal. Typing "it's" in column Name
            // gives the filter "Name like '%it''s%'".
            string textoBusqueda = TEXTBOX_TextBus.Text.Replace("'", "''");
            // A search column that is not in Dt leaves the grid as it is.
            if (!EsColumnaDeConsulta(COMBO_CampoBusqueda.Text))
            {
                return;
            }
            if (Dt != null && TipoConsulta == "Dt")
            {
                DsCtrl = new DataSetControl();
                // The filter always runs on a copy of the full Dt, so each keystroke starts from
                // every row. When no row matches, SelectWhere returns null and the grid is bound
                // to null.
                DATAGRID_Consulta.DataSource = DsCtrl.SelectWhere(Dt.Copy(), COMBO_CampoBusqueda.Text + " like '%" + textoBusqueda + "%'");
                DATAGRID_Consulta.Refresh();
            }
            else
            {
                // In Access mode the query is rerun on every keystroke, with the search appended
                // to the base WHERE by AND.
                if (Where != "")
                {
                    Dt = Ac.Access_QueryExe(ConnectionDb, "SELECT " + Columns + " FROM " + Table + " WHERE " + Where + " AND " + COMBO_CampoBusqueda.Text + " like '%" + textoBusqueda + "%'");
                }
                else
                {
                    Dt = Ac.Access_QueryExe(ConnectionDb, "SELECT " + Columns + " FROM " + Table + " WHERE " + COMBO_CampoBusqueda.Text + " like '%" + textoBusqueda + "%'");
                }
                DATAGRID_Consulta.DataSource = new System.Data.DataTable();
                DATAGRID_Consulta.DataSource = Dt;
            }
            // Rebinding brings every column back, so hiding, the combo list and the formats are
            // all reapplied.
            FormatDGW();
        }

        private bool EsColumnaDeConsulta(string nombre)
        {
            return Dt != null && !string.IsNullOrEmpty(nombre) && Dt.Columns.Contains(nombre);
        }

        private void BOTON_Salir_Click(object sender, EventArgs e)
        {
            Salir = true;
            Close();

        }

        private void BOTON_Aplicar_Click(object sender, EventArgs e)
        {
            AplicarReg();
        }
                        
        private void DATAGRID_Consulta_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {

        }

        /// <summary>
        /// The value is read before the index is stored. A header click (RowIndex -1) or a
        /// CampoDatoSelecc that names no column therefore throws, and both fields stay as they
        /// were.
        /// </summary>
        private void DATAGRID_Consulta_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                DatoCampoSelecc = Convert.ToString(DATAGRID_Consulta.Rows[e.RowIndex].Cells[CampoDatoSelecc].Value);
                IndexDgWSelecc = e.RowIndex;
            }
            catch
            {
            }
        }

        /// <summary>
        /// With KeyPreview on, the form's own KeyDown handler also receives these keys.
        /// </summary>
        private void DATAGRID_Consulta_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyValue)
            {
                case (int)Keys.Enter:

                    try
                    {
                        // Enter takes the grid's current row. If reading it fails, AplicarReg is
                        // not called.
                        DatoCampoSelecc = Convert.ToString(DATAGRID_Consulta.Rows[DATAGRID_Consulta.CurrentRow.Index].Cells[CampoDatoSelecc].Value);
                        IndexDgWSelecc = DATAGRID_Consulta.CurrentRow.Index;
                        AplicarReg();
                    }
                    catch
                    {
                    };
                    break;

                // Delete clears only the recorded pick. No row is removed.
                case (int)Keys.Delete:
                    LimpiarValores();
                    break;
                case (int)Keys.Escape:
                    Close();
                    break;
            }
        }

        /// <summary>
        /// Returns the row shown at IndexDgWSelecc in the grid and closes; with no such row shown
        /// it asks for one.
        /// </summary>
        void AplicarReg()
        {
            // The index is checked against the rows now shown, because filtering can shrink the
            // grid after a pick.
            if (IndexDgWSelecc > -1 && IndexDgWSelecc < DATAGRID_Consulta.Rows.Count)
            {
                Salir = false;
                Aplicar = true;
                try
                {
                    // The grid rows must be bound to a DataTable. Otherwise the cast fails, the
                    // message is shown and the form stays open.
                    RegistroSelecc = ((DataRowView)DATAGRID_Consulta.Rows[IndexDgWSelecc].DataBoundItem).Row;
                    try
                    {
                        // A missing or non-numeric RowId leaves RowIdSelecc at its current value.
                        RowIdSelecc = Convert.ToInt32(RegistroSelecc["RowId"]);
                    }
                    catch
                    {
                    }
                    Close();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
            }
            else
            {
                MessageBox.Show("Debe tener un registro seleccionado");
            }
        }

        private void DATAGRID_Consulta_SelectionChanged(object sender, EventArgs e)
        {
            try
            {
                // A null CurrentRow, or a CampoDatoSelecc that matches no cell, makes this throw,
                // and the catch clears the pick.
                IndexDgWSelecc = DATAGRID_Consulta.CurrentRow.Index;
                DatoCampoSelecc = Convert.ToString(DATAGRID_Consulta.Rows[DATAGRID_Consulta.CurrentRow.Index].Cells[CampoDatoSelecc].Value);
            }
            catch
            {
                LimpiarValores();
            }
            // This counts selected cells, not rows. Any selection spanning more than one cell,
            // even two cells of one row, is refused and the pick cleared.
            if (DATAGRID_Consulta.GetCellCount(DataGridViewElementStates.Selected) > 1)
            {
                MessageBox.Show("No puede tener seleccionados varios registros.");
                LimpiarValores();
            }

        }

        /// <summary>
        /// Resets only the pick fields. RegistroSelecc, Salir and Aplicar keep their values.
        /// </summary>
        void LimpiarValores()
        {
            DatoCampoSelecc = "";
            IndexDgWSelecc = -1;
            RowIdSelecc = -1;
        }


        private void FORM_ConsultaDatos_KeyDown(object sender, KeyEventArgs e)
        {
            KeyDownDefault(e);
        }

        private void TEXTBOX_TextBus_KeyDown(object sender, KeyEventArgs e)
        {
            KeyDownDefault(e);
        }

        /// <summary>
        /// Shared by the form and the search box. Enter applies the pick last recorded, not
        /// whatever row the grid shows as current.
        /// </summary>
        void KeyDownDefault(KeyEventArgs e)
        {
            switch (e.KeyValue)
            {
                case (int)Keys.Enter:
                    try
                    {
                        AplicarReg();
                    }
                    catch
                    {
                    };
                    break;
                case (int)Keys.Delete:
                    LimpiarValores();
                    break;
                case (int)Keys.Escape:
                    Close();
                    break;
            }
        }

        private void TIMER_Salir_Tick(object sender, EventArgs e)
        {
            // The timer is disabled before closing so the tick runs only once.
            TIMER_Salir.Enabled = false;
            Close();
        }
    }

}
