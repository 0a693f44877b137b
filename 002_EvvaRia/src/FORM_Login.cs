/*
 * A borderless, screen-centered sign-in dialog that checks the typed user name and password
 * through an AccesoEBS object built in the constructor. On success it stores that user's record in
 * UsuarioPublico and closes itself. The sign-in button and the Enter key run the same check, while
 * the exit button and Escape clear the user and end the whole process. Callers read UsuarioPublico
 * after the form closes, and it is assigned a record only when ValidaUsuario accepts the input.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using EvvaRia;

namespace EvvaRia
{
    public class FORM_Login : Form
    {
        //  Variables Publicas
        public AccesoEBS AccesoPublico;
        public AccesoEBS.Usuario UsuarioPublico;

        //  Variables Privadas
        private System.ComponentModel.IContainer components = null;

        public FORM_Login(string AppId, string RutaData, string RutaDataTemplate)
        {
            AccesoPublico = new AccesoEBS(AppId, "Admin", RutaData, RutaDataTemplate);
            InitializeComponent();
        }

        public void BOTON_Salir_Click(object sender, EventArgs e)
        {
            Escape();
        }

        private void Escape()
        {
            UsuarioPublico = null;
            // This ends the entire process, not just this form, so no caller code after showing
            // the dialog runs on this path.
            Environment.Exit(0);
        }

        public void BOTON_IniciarSesion_Click(object sender, EventArgs e)
        {
            IniciarSesion();
        }

        private void IniciarSesion()
        {
            if (AccesoPublico.ValidaUsuario(TEXTBOX_Usuario.Text, TEXTBOX_Contraseña.Text))
            {
                // The typed name is first turned into an id and then into the full user record,
                // and the form closes only after the field is set so the caller can read it.
                UsuarioPublico = AccesoPublico.ConsultaUsuario(AccesoPublico.UsuarioId(TEXTBOX_Usuario.Text));
                this.Close();
            }
            else
            {
                // On failure the form stays open with both fields unchanged and the red asterisk
                // labels still hidden.
                MessageBox.Show("Usuario o contraseña inválido.", "Acceso Denegado", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void FORM_Login_Load(object sender, EventArgs e)
        {
        }

        private void TEXTBOX_Contraseña_KeyPress(object sender, KeyPressEventArgs e)
        {
        }

        private void FORM_Login_KeyDown(object sender, KeyEventArgs e)
        {
            KeyDownDefault(e);
        }

        private void KeyDownDefault(KeyEventArgs e)
        {
            // The designer sets KeyPreview, so these keys reach the form even while a textbox has
            // focus.
            switch (e.KeyValue)
            {
                // A sign-in that fails with an exception shows its message.
                case (int)Keys.Enter:
                    // Only the Enter path catches exceptions; a click on the sign-in button lets
                    // any exception from AccesoEBS propagate.
                    try
                    {
                        IniciarSesion();
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    break;
                case (int)Keys.Delete:
                    break;
                case (int)Keys.Escape:
                    Escape();
                    break;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.LABEL_ErrorContraseña = new System.Windows.Forms.Label();
            this.LABEL_ErrorUsuario = new System.Windows.Forms.Label();
            this.TEXTBOX_Contraseña = new System.Windows.Forms.TextBox();
            this.TEXTBOX_Usuario = new System.Windows.Forms.TextBox();
            this.LABEL_Contraseña = new System.Windows.Forms.Label();
            this.LABEL_Usuario = new System.Windows.Forms.Label();
            this.LABEL_FechaVersion = new System.Windows.Forms.Label();
            this.LABEL_MensajeVersion = new System.Windows.Forms.Label();
            this.BOTON_Salir = new System.Windows.Forms.Button();
            this.BOTON_IniciarSesion = new System.Windows.Forms.Button();
            this.LABEL_Titulo = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // LABEL_ErrorContraseña
            // 
            this.LABEL_ErrorContraseña.AutoSize = true;
            this.LABEL_ErrorContraseña.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LABEL_ErrorContraseña.ForeColor = System.Drawing.Color.Red;
            this.LABEL_ErrorContraseña.Location = new System.Drawing.Point(248, 119);
            this.LABEL_ErrorContraseña.Name = "LABEL_ErrorContraseña";
            this.LABEL_ErrorContraseña.Size = new System.Drawing.Size(16, 14);
            this.LABEL_ErrorContraseña.TabIndex = 23;
            this.LABEL_ErrorContraseña.Text = "*";
            this.LABEL_ErrorContraseña.Visible = false;
            // 
            // LABEL_ErrorUsuario
            // 
            this.LABEL_ErrorUsuario.AutoSize = true;
            this.LABEL_ErrorUsuario.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LABEL_ErrorUsuario.ForeColor = System.Drawing.Color.Red;
            this.LABEL_ErrorUsuario.Location = new System.Drawing.Point(248, 73);
            this.LABEL_ErrorUsuario.Name = "LABEL_ErrorUsuario";
            this.LABEL_ErrorUsuario.Size = new System.Drawing.Size(16, 14);
            this.LABEL_ErrorUsuario.TabIndex = 22;
            this.LABEL_ErrorUsuario.Text = "*";
            this.LABEL_ErrorUsuario.Visible = false;
            // 
            // TEXTBOX_Contraseña
            // 
            this.TEXTBOX_Contraseña.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TEXTBOX_Contraseña.Font = new System.Drawing.Font("Verdana", 9F);
            this.TEXTBOX_Contraseña.Location = new System.Drawing.Point(39, 115);
            this.TEXTBOX_Contraseña.Name = "TEXTBOX_Contraseña";
            this.TEXTBOX_Contraseña.PasswordChar = '*';
            this.TEXTBOX_Contraseña.Size = new System.Drawing.Size(203, 22);
            this.TEXTBOX_Contraseña.TabIndex = 1;
            this.TEXTBOX_Contraseña.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TEXTBOX_Contraseña_KeyPress);
            // 
            // TEXTBOX_Usuario
            // 
            this.TEXTBOX_Usuario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TEXTBOX_Usuario.Font = new System.Drawing.Font("Verdana", 9F);
            this.TEXTBOX_Usuario.Location = new System.Drawing.Point(39, 69);
            this.TEXTBOX_Usuario.Name = "TEXTBOX_Usuario";
            this.TEXTBOX_Usuario.Size = new System.Drawing.Size(203, 22);
            this.TEXTBOX_Usuario.TabIndex = 0;
            // 
            // LABEL_Contraseña
            // 
            this.LABEL_Contraseña.AutoSize = true;
            this.LABEL_Contraseña.Font = new System.Drawing.Font("Verdana", 7F);
            this.LABEL_Contraseña.Location = new System.Drawing.Point(106, 140);
            this.LABEL_Contraseña.Name = "LABEL_Contraseña";
            this.LABEL_Contraseña.Size = new System.Drawing.Size(69, 12);
            this.LABEL_Contraseña.TabIndex = 20;
            this.LABEL_Contraseña.Text = "Contraseña";
            // 
            // LABEL_Usuario
            // 
            this.LABEL_Usuario.AutoSize = true;
            this.LABEL_Usuario.Font = new System.Drawing.Font("Verdana", 7F);
            this.LABEL_Usuario.Location = new System.Drawing.Point(117, 94);
            this.LABEL_Usuario.Name = "LABEL_Usuario";
            this.LABEL_Usuario.Size = new System.Drawing.Size(47, 12);
            this.LABEL_Usuario.TabIndex = 18;
            this.LABEL_Usuario.Text = "Usuario";
            // 
            // LABEL_FechaVersion
            // 
            this.LABEL_FechaVersion.AutoSize = true;
            this.LABEL_FechaVersion.Location = new System.Drawing.Point(117, 238);
            this.LABEL_FechaVersion.Name = "LABEL_FechaVersion";
            this.LABEL_FechaVersion.Size = new System.Drawing.Size(61, 13);
            this.LABEL_FechaVersion.TabIndex = 17;
            this.LABEL_FechaVersion.Text = "28-05-2014";
            this.LABEL_FechaVersion.Visible = false;
            // 
            // LABEL_MensajeVersion
            // 
            this.LABEL_MensajeVersion.AutoSize = true;
            this.LABEL_MensajeVersion.Location = new System.Drawing.Point(95, 221);
            this.LABEL_MensajeVersion.Name = "LABEL_MensajeVersion";
            this.LABEL_MensajeVersion.Size = new System.Drawing.Size(93, 13);
            this.LABEL_MensajeVersion.TabIndex = 16;
            this.LABEL_MensajeVersion.Text = "Versión de prueba";
            this.LABEL_MensajeVersion.Visible = false;
            // 
            // BOTON_Salir
            // 
            this.BOTON_Salir.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(63)))), ((int)(((byte)(63)))), ((int)(((byte)(63)))));
            this.BOTON_Salir.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(63)))), ((int)(((byte)(63)))), ((int)(((byte)(63)))));
            this.BOTON_Salir.FlatAppearance.BorderSize = 0;
            this.BOTON_Salir.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(47)))), ((int)(((byte)(47)))), ((int)(((byte)(47)))));
            this.BOTON_Salir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(95)))), ((int)(((byte)(95)))), ((int)(((byte)(95)))));
            this.BOTON_Salir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.BOTON_Salir.ForeColor = System.Drawing.Color.White;
            this.BOTON_Salir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.BOTON_Salir.Location = new System.Drawing.Point(153, 176);
            this.BOTON_Salir.Name = "BOTON_Salir";
            this.BOTON_Salir.Size = new System.Drawing.Size(120, 32);
            this.BOTON_Salir.TabIndex = 154;
            this.BOTON_Salir.Text = "Salir";
            this.BOTON_Salir.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.BOTON_Salir.UseVisualStyleBackColor = false;
            this.BOTON_Salir.Click += new System.EventHandler(this.BOTON_Salir_Click);
            // 
            // BOTON_IniciarSesion
            // 
            this.BOTON_IniciarSesion.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(63)))), ((int)(((byte)(63)))), ((int)(((byte)(63)))));
            this.BOTON_IniciarSesion.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(63)))), ((int)(((byte)(63)))), ((int)(((byte)(63)))));
            this.BOTON_IniciarSesion.FlatAppearance.BorderSize = 0;
            this.BOTON_IniciarSesion.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(47)))), ((int)(((byte)(47)))), ((int)(((byte)(47)))));
            this.BOTON_IniciarSesion.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(95)))), ((int)(((byte)(95)))), ((int)(((byte)(95)))));
            this.BOTON_IniciarSesion.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.BOTON_IniciarSesion.ForeColor = System.Drawing.Color.White;
            this.BOTON_IniciarSesion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.BOTON_IniciarSesion.Location = new System.Drawing.Point(26, 176);
            this.BOTON_IniciarSesion.Name = "BOTON_IniciarSesion";
            this.BOTON_IniciarSesion.Size = new System.Drawing.Size(120, 32);
            this.BOTON_IniciarSesion.TabIndex = 3;
            this.BOTON_IniciarSesion.Text = "Iniciar Sesión";
            this.BOTON_IniciarSesion.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.BOTON_IniciarSesion.UseVisualStyleBackColor = false;
            this.BOTON_IniciarSesion.Click += new System.EventHandler(this.BOTON_IniciarSesion_Click);
            // 
            // LABEL_Titulo
            // 
            this.LABEL_Titulo.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(214)))), ((int)(((byte)(214)))));
            this.LABEL_Titulo.Dock = System.Windows.Forms.DockStyle.Top;
            this.LABEL_Titulo.Font = new System.Drawing.Font("Verdana", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LABEL_Titulo.Location = new System.Drawing.Point(0, 0);
            this.LABEL_Titulo.Name = "LABEL_Titulo";
            this.LABEL_Titulo.Size = new System.Drawing.Size(293, 32);
            this.LABEL_Titulo.TabIndex = 13;
            this.LABEL_Titulo.Text = " Inicio Sesión";
            this.LABEL_Titulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // FORM_Login
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(293, 263);
            this.ControlBox = false;
            this.Controls.Add(this.LABEL_ErrorContraseña);
            this.Controls.Add(this.LABEL_ErrorUsuario);
            this.Controls.Add(this.TEXTBOX_Contraseña);
            this.Controls.Add(this.TEXTBOX_Usuario);
            this.Controls.Add(this.LABEL_Contraseña);
            this.Controls.Add(this.LABEL_Usuario);
            this.Controls.Add(this.LABEL_FechaVersion);
            this.Controls.Add(this.LABEL_MensajeVersion);
            this.Controls.Add(this.BOTON_Salir);
            this.Controls.Add(this.BOTON_IniciarSesion);
            this.Controls.Add(this.LABEL_Titulo);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.KeyPreview = true;
            this.Name = "FORM_Login";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Load += new System.EventHandler(this.FORM_Login_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FORM_Login_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public Label LABEL_ErrorContraseña;
        public Label LABEL_ErrorUsuario;
        public TextBox TEXTBOX_Contraseña;
        public TextBox TEXTBOX_Usuario;
        public Label LABEL_Contraseña;
        public Label LABEL_Usuario;
        public Label LABEL_FechaVersion;
        public Label LABEL_MensajeVersion;
        public Button BOTON_Salir;
        public Button BOTON_IniciarSesion;
        public Label LABEL_Titulo;
    }
}
