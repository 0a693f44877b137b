<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FORM_Principal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FORM_Principal))
        Me.TEXTBOX_Filtro = New System.Windows.Forms.TextBox()
        Me.COMBO_CampoFiltro = New System.Windows.Forms.ComboBox()
        Me.LABEL_FiltroInicio = New System.Windows.Forms.Label()
        Me.DATAGRID_Solicitudes = New System.Windows.Forms.DataGridView()
        Me.BOTON_Sincronizar = New System.Windows.Forms.Button()
        Me.BOTON_Salir = New System.Windows.Forms.Button()
        Me.BOTON_Nueva = New System.Windows.Forms.Button()
        Me.BOTON_Solicitudes = New System.Windows.Forms.Button()
        Me.TIMER_Refresh = New System.Windows.Forms.Timer(Me.components)
        Me.TIMER_Sincronizar = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DATAGRID_Solicitudes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TEXTBOX_Filtro
        '
        Me.TEXTBOX_Filtro.Location = New System.Drawing.Point(210, 57)
        Me.TEXTBOX_Filtro.Name = "TEXTBOX_Filtro"
        Me.TEXTBOX_Filtro.Size = New System.Drawing.Size(477, 20)
        Me.TEXTBOX_Filtro.TabIndex = 71
        '
        'COMBO_CampoFiltro
        '
        Me.COMBO_CampoFiltro.FormattingEnabled = True
        Me.COMBO_CampoFiltro.Location = New System.Drawing.Point(78, 57)
        Me.COMBO_CampoFiltro.Name = "COMBO_CampoFiltro"
        Me.COMBO_CampoFiltro.Size = New System.Drawing.Size(129, 21)
        Me.COMBO_CampoFiltro.TabIndex = 70
        Me.COMBO_CampoFiltro.Text = "DESCRIPCION"
        '
        'LABEL_FiltroInicio
        '
        Me.LABEL_FiltroInicio.AutoSize = True
        Me.LABEL_FiltroInicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LABEL_FiltroInicio.ForeColor = System.Drawing.Color.Black
        Me.LABEL_FiltroInicio.Location = New System.Drawing.Point(10, 58)
        Me.LABEL_FiltroInicio.Name = "LABEL_FiltroInicio"
        Me.LABEL_FiltroInicio.Size = New System.Drawing.Size(62, 15)
        Me.LABEL_FiltroInicio.TabIndex = 69
        Me.LABEL_FiltroInicio.Text = "Filtrar por:"
        '
        'DATAGRID_Solicitudes
        '
        Me.DATAGRID_Solicitudes.BackgroundColor = System.Drawing.Color.Lavender
        Me.DATAGRID_Solicitudes.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DATAGRID_Solicitudes.CausesValidation = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DATAGRID_Solicitudes.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DATAGRID_Solicitudes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DATAGRID_Solicitudes.DefaultCellStyle = DataGridViewCellStyle2
        Me.DATAGRID_Solicitudes.Location = New System.Drawing.Point(12, 93)
        Me.DATAGRID_Solicitudes.Name = "DATAGRID_Solicitudes"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DATAGRID_Solicitudes.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DATAGRID_Solicitudes.Size = New System.Drawing.Size(760, 356)
        Me.DATAGRID_Solicitudes.TabIndex = 68
        '
        'BOTON_Sincronizar
        '
        Me.BOTON_Sincronizar.BackColor = System.Drawing.Color.LightSteelBlue
        Me.BOTON_Sincronizar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BOTON_Sincronizar.ForeColor = System.Drawing.Color.White
        Me.BOTON_Sincronizar.Image = My.Resources.Resources.Sincronizar
        Me.BOTON_Sincronizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BOTON_Sincronizar.Location = New System.Drawing.Point(363, 3)
        Me.BOTON_Sincronizar.Name = "BOTON_Sincronizar"
        Me.BOTON_Sincronizar.Size = New System.Drawing.Size(153, 39)
        Me.BOTON_Sincronizar.TabIndex = 72
        Me.BOTON_Sincronizar.Text = "Sincronizar"
        Me.BOTON_Sincronizar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BOTON_Sincronizar.UseVisualStyleBackColor = False
        '
        'BOTON_Salir
        '
        Me.BOTON_Salir.BackColor = System.Drawing.Color.LightSteelBlue
        Me.BOTON_Salir.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BOTON_Salir.ForeColor = System.Drawing.Color.White
        Me.BOTON_Salir.Image = My.Resources.Resources.salir
        Me.BOTON_Salir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BOTON_Salir.Location = New System.Drawing.Point(694, 3)
        Me.BOTON_Salir.Name = "BOTON_Salir"
        Me.BOTON_Salir.Size = New System.Drawing.Size(78, 47)
        Me.BOTON_Salir.TabIndex = 5
        Me.BOTON_Salir.Text = "Salir"
        Me.BOTON_Salir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BOTON_Salir.UseVisualStyleBackColor = False
        '
        'BOTON_Nueva
        '
        Me.BOTON_Nueva.BackColor = System.Drawing.Color.LightSteelBlue
        Me.BOTON_Nueva.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BOTON_Nueva.ForeColor = System.Drawing.Color.White
        Me.BOTON_Nueva.Image = My.Resources.Resources.Imagen1
        Me.BOTON_Nueva.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BOTON_Nueva.Location = New System.Drawing.Point(11, 3)
        Me.BOTON_Nueva.Name = "BOTON_Nueva"
        Me.BOTON_Nueva.Size = New System.Drawing.Size(139, 39)
        Me.BOTON_Nueva.TabIndex = 4
        Me.BOTON_Nueva.Text = "Nueva Solicitud"
        Me.BOTON_Nueva.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BOTON_Nueva.UseVisualStyleBackColor = False
        '
        'BOTON_Solicitudes
        '
        Me.BOTON_Solicitudes.BackColor = System.Drawing.Color.LightSteelBlue
        Me.BOTON_Solicitudes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BOTON_Solicitudes.ForeColor = System.Drawing.Color.White
        Me.BOTON_Solicitudes.Image = My.Resources.Resources.explorar
        Me.BOTON_Solicitudes.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BOTON_Solicitudes.Location = New System.Drawing.Point(150, 3)
        Me.BOTON_Solicitudes.Name = "BOTON_Solicitudes"
        Me.BOTON_Solicitudes.Size = New System.Drawing.Size(153, 39)
        Me.BOTON_Solicitudes.TabIndex = 3
        Me.BOTON_Solicitudes.Text = "Explorar Solicitud"
        Me.BOTON_Solicitudes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BOTON_Solicitudes.UseVisualStyleBackColor = False
        '
        'TIMER_Refresh
        '
        Me.TIMER_Refresh.Interval = 30000
        '
        'TIMER_Sincronizar
        '
        Me.TIMER_Sincronizar.Interval = 300000
        '
        'FORM_Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.BOTON_Sincronizar)
        Me.Controls.Add(Me.TEXTBOX_Filtro)
        Me.Controls.Add(Me.COMBO_CampoFiltro)
        Me.Controls.Add(Me.LABEL_FiltroInicio)
        Me.Controls.Add(Me.DATAGRID_Solicitudes)
        Me.Controls.Add(Me.BOTON_Salir)
        Me.Controls.Add(Me.BOTON_Nueva)
        Me.Controls.Add(Me.BOTON_Solicitudes)
        Me.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FORM_Principal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sistema Tickets"
        CType(Me.DATAGRID_Solicitudes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BOTON_Salir As System.Windows.Forms.Button
    Friend WithEvents BOTON_Nueva As System.Windows.Forms.Button
    Friend WithEvents BOTON_Solicitudes As System.Windows.Forms.Button
    Friend WithEvents TEXTBOX_Filtro As System.Windows.Forms.TextBox
    Friend WithEvents COMBO_CampoFiltro As System.Windows.Forms.ComboBox
    Friend WithEvents LABEL_FiltroInicio As System.Windows.Forms.Label
    Friend WithEvents DATAGRID_Solicitudes As System.Windows.Forms.DataGridView
    Friend WithEvents BOTON_Sincronizar As System.Windows.Forms.Button
    Friend WithEvents TIMER_Refresh As System.Windows.Forms.Timer
    Friend WithEvents TIMER_Sincronizar As System.Windows.Forms.Timer

End Class
