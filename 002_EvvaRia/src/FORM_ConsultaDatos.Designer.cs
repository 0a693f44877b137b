namespace EvvaRia
{
    partial class FORM_ConsultaDatos
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.BOTON_Aplicar = new System.Windows.Forms.Button();
            this.BOTON_Salir = new System.Windows.Forms.Button();
            this.TEXTBOX_TextBus = new System.Windows.Forms.TextBox();
            this.COMBO_CampoBusqueda = new System.Windows.Forms.ComboBox();
            this.DATAGRID_Consulta = new System.Windows.Forms.DataGridView();
            this.TIMER_Salir = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.DATAGRID_Consulta)).BeginInit();
            this.SuspendLayout();
            // 
            // BOTON_Aplicar
            // 
            this.BOTON_Aplicar.BackColor = System.Drawing.Color.FromArgb(63, 63, 63);
            this.BOTON_Aplicar.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(63, 63, 63);
            this.BOTON_Aplicar.FlatAppearance.BorderSize = 0;
            this.BOTON_Aplicar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(47, 47, 47);
            this.BOTON_Aplicar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(95, 95, 95);
            this.BOTON_Aplicar.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.BOTON_Aplicar.ForeColor = System.Drawing.Color.White;
            this.BOTON_Aplicar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.BOTON_Aplicar.Location = new System.Drawing.Point(526, 7);
            this.BOTON_Aplicar.Name = "BOTON_Aplicar";
            this.BOTON_Aplicar.Size = new System.Drawing.Size(120, 32);
            this.BOTON_Aplicar.TabIndex = 3;
            this.BOTON_Aplicar.Text = "Aplicar";
            this.BOTON_Aplicar.UseVisualStyleBackColor = false;
            this.BOTON_Aplicar.Click += new System.EventHandler(this.BOTON_Aplicar_Click);
            // 
            // BOTON_Salir
            // 
            this.BOTON_Salir.BackColor = System.Drawing.Color.FromArgb(63, 63, 63);
            this.BOTON_Salir.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(63, 63, 63);
            this.BOTON_Salir.FlatAppearance.BorderSize = 0;
            this.BOTON_Salir.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(47, 47, 47);
            this.BOTON_Salir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(95, 95, 95);
            this.BOTON_Salir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.BOTON_Salir.ForeColor = System.Drawing.Color.White;
            this.BOTON_Salir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.BOTON_Salir.Location = new System.Drawing.Point(652, 7);
            this.BOTON_Salir.Name = "BOTON_Salir";
            this.BOTON_Salir.Size = new System.Drawing.Size(120, 32);
            this.BOTON_Salir.TabIndex = 5;
            this.BOTON_Salir.Text = "Salir";
            this.BOTON_Salir.UseVisualStyleBackColor = false;
            this.BOTON_Salir.Click += new System.EventHandler(this.BOTON_Salir_Click);
            // 
            // TEXTBOX_TextBus
            // 
            this.TEXTBOX_TextBus.Location = new System.Drawing.Point(139, 14);
            this.TEXTBOX_TextBus.Name = "TEXTBOX_TextBus";
            this.TEXTBOX_TextBus.Size = new System.Drawing.Size(344, 20);
            this.TEXTBOX_TextBus.TabIndex = 1;
            this.TEXTBOX_TextBus.TextChanged += new System.EventHandler(this.TEXTBOX_TextBus_TextChanged);
            this.TEXTBOX_TextBus.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TEXTBOX_TextBus_KeyDown);
            // 
            // COMBO_CampoBusqueda
            // 
            this.COMBO_CampoBusqueda.FormattingEnabled = true;
            this.COMBO_CampoBusqueda.Location = new System.Drawing.Point(12, 13);
            this.COMBO_CampoBusqueda.Name = "COMBO_CampoBusqueda";
            this.COMBO_CampoBusqueda.Size = new System.Drawing.Size(121, 21);
            this.COMBO_CampoBusqueda.TabIndex = 4;
            // 
            // DATAGRID_Consulta
            // 
            this.DATAGRID_Consulta.AllowUserToAddRows = false;
            this.DATAGRID_Consulta.AllowUserToDeleteRows = false;
            this.DATAGRID_Consulta.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DATAGRID_Consulta.Location = new System.Drawing.Point(12, 54);
            this.DATAGRID_Consulta.Name = "DATAGRID_Consulta";
            this.DATAGRID_Consulta.ReadOnly = true;
            this.DATAGRID_Consulta.Size = new System.Drawing.Size(760, 423);
            this.DATAGRID_Consulta.TabIndex = 2;
            this.DATAGRID_Consulta.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DATAGRID_Consulta_CellClick);
            this.DATAGRID_Consulta.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DATAGRID_Consulta_CellContentClick);
            this.DATAGRID_Consulta.SelectionChanged += new System.EventHandler(this.DATAGRID_Consulta_SelectionChanged);
            this.DATAGRID_Consulta.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DATAGRID_Consulta_KeyDown);
            // 
            // TIMER_Salir
            // 
            this.TIMER_Salir.Tick += new System.EventHandler(this.TIMER_Salir_Tick);
            // 
            // FORM_ConsultaDatos
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 511);
            this.ControlBox = false;
            this.Controls.Add(this.BOTON_Aplicar);
            this.Controls.Add(this.BOTON_Salir);
            this.Controls.Add(this.TEXTBOX_TextBus);
            this.Controls.Add(this.COMBO_CampoBusqueda);
            this.Controls.Add(this.DATAGRID_Consulta);
            this.KeyPreview = true;
            this.Name = "FORM_ConsultaDatos";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ConsultaDatos";
            this.Load += new System.EventHandler(this.FORM_ConsultaDatos_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FORM_ConsultaDatos_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.DATAGRID_Consulta)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        public System.Windows.Forms.Button BOTON_Aplicar;
        public System.Windows.Forms.Button BOTON_Salir;
        internal System.Windows.Forms.TextBox TEXTBOX_TextBus;
        internal System.Windows.Forms.ComboBox COMBO_CampoBusqueda;
        internal System.Windows.Forms.DataGridView DATAGRID_Consulta;
        private System.Windows.Forms.Timer TIMER_Salir;
    }
}
