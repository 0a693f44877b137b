<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FORM_NuevaSolicitud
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FORM_NuevaSolicitud))
        Me.LABEL_Prioridad = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.COMBOBOX_Prioridad = New System.Windows.Forms.ComboBox()
        Me.BOTON_Enviar = New System.Windows.Forms.Button()
        Me.BOTON_Salir = New System.Windows.Forms.Button()
        Me.TEXTBOX_Solicitante = New System.Windows.Forms.TextBox()
        Me.LABEL_Nombre = New System.Windows.Forms.Label()
        Me.LABEL_Departamento = New System.Windows.Forms.Label()
        Me.COMBOBOX_Departamento = New System.Windows.Forms.ComboBox()
        Me.DATE_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.LABEL_Fecha = New System.Windows.Forms.Label()
        Me.TEXTBOX_Descripcion = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'LABEL_Prioridad
        '
        Me.LABEL_Prioridad.AutoSize = True
        Me.LABEL_Prioridad.ForeColor = System.Drawing.Color.Black
        Me.LABEL_Prioridad.Location = New System.Drawing.Point(29, 103)
        Me.LABEL_Prioridad.Name = "LABEL_Prioridad"
        Me.LABEL_Prioridad.Size = New System.Drawing.Size(90, 13)
        Me.LABEL_Prioridad.TabIndex = 71
        Me.LABEL_Prioridad.Text = "Nivel de Prioridad" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(29, 142)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(174, 13)
        Me.Label5.TabIndex = 72
        Me.Label5.Text = "Descripcion Completa del Problema"
        '
        'COMBOBOX_Prioridad
        '
        Me.COMBOBOX_Prioridad.FormattingEnabled = True
        Me.COMBOBOX_Prioridad.Location = New System.Drawing.Point(144, 103)
        Me.COMBOBOX_Prioridad.Name = "COMBOBOX_Prioridad"
        Me.COMBOBOX_Prioridad.Size = New System.Drawing.Size(115, 21)
        Me.COMBOBOX_Prioridad.TabIndex = 74
        '
        'BOTON_Enviar
        '
        Me.BOTON_Enviar.BackColor = System.Drawing.Color.LightSteelBlue
        Me.BOTON_Enviar.ForeColor = System.Drawing.Color.White
        Me.BOTON_Enviar.Image = My.Resources.Resources.enviar1
        Me.BOTON_Enviar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BOTON_Enviar.Location = New System.Drawing.Point(454, 12)
        Me.BOTON_Enviar.Name = "BOTON_Enviar"
        Me.BOTON_Enviar.Size = New System.Drawing.Size(85, 41)
        Me.BOTON_Enviar.TabIndex = 81
        Me.BOTON_Enviar.Text = "Enviar"
        Me.BOTON_Enviar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BOTON_Enviar.UseVisualStyleBackColor = False
        '
        'BOTON_Salir
        '
        Me.BOTON_Salir.BackColor = System.Drawing.Color.LightSteelBlue
        Me.BOTON_Salir.ForeColor = System.Drawing.Color.White
        Me.BOTON_Salir.Image = My.Resources.Resources.regresar
        Me.BOTON_Salir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BOTON_Salir.Location = New System.Drawing.Point(543, 12)
        Me.BOTON_Salir.Name = "BOTON_Salir"
        Me.BOTON_Salir.Size = New System.Drawing.Size(79, 41)
        Me.BOTON_Salir.TabIndex = 82
        Me.BOTON_Salir.Text = "Salir"
        Me.BOTON_Salir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BOTON_Salir.UseVisualStyleBackColor = False
        '
        'TEXTBOX_Solicitante
        '
        Me.TEXTBOX_Solicitante.Location = New System.Drawing.Point(144, 46)
        Me.TEXTBOX_Solicitante.Name = "TEXTBOX_Solicitante"
        Me.TEXTBOX_Solicitante.Size = New System.Drawing.Size(185, 20)
        Me.TEXTBOX_Solicitante.TabIndex = 83
        '
        'LABEL_Nombre
        '
        Me.LABEL_Nombre.AutoSize = True
        Me.LABEL_Nombre.ForeColor = System.Drawing.Color.Black
        Me.LABEL_Nombre.Location = New System.Drawing.Point(8, 53)
        Me.LABEL_Nombre.Name = "LABEL_Nombre"
        Me.LABEL_Nombre.Size = New System.Drawing.Size(111, 13)
        Me.LABEL_Nombre.TabIndex = 84
        Me.LABEL_Nombre.Text = "Nombre de Solicitante"
        '
        'LABEL_Departamento
        '
        Me.LABEL_Departamento.AutoSize = True
        Me.LABEL_Departamento.ForeColor = System.Drawing.Color.Black
        Me.LABEL_Departamento.Location = New System.Drawing.Point(45, 76)
        Me.LABEL_Departamento.Name = "LABEL_Departamento"
        Me.LABEL_Departamento.Size = New System.Drawing.Size(74, 13)
        Me.LABEL_Departamento.TabIndex = 85
        Me.LABEL_Departamento.Text = "Departamento"
        '
        'COMBOBOX_Departamento
        '
        Me.COMBOBOX_Departamento.FormattingEnabled = True
        Me.COMBOBOX_Departamento.Location = New System.Drawing.Point(144, 76)
        Me.COMBOBOX_Departamento.Name = "COMBOBOX_Departamento"
        Me.COMBOBOX_Departamento.Size = New System.Drawing.Size(115, 21)
        Me.COMBOBOX_Departamento.TabIndex = 86
        '
        'DATE_Fecha
        '
        Me.DATE_Fecha.CalendarForeColor = System.Drawing.Color.DimGray
        Me.DATE_Fecha.CalendarTitleForeColor = System.Drawing.Color.DimGray
        Me.DATE_Fecha.CalendarTrailingForeColor = System.Drawing.Color.DimGray
        Me.DATE_Fecha.Location = New System.Drawing.Point(144, 20)
        Me.DATE_Fecha.Name = "DATE_Fecha"
        Me.DATE_Fecha.Size = New System.Drawing.Size(185, 20)
        Me.DATE_Fecha.TabIndex = 87
        '
        'LABEL_Fecha
        '
        Me.LABEL_Fecha.AutoSize = True
        Me.LABEL_Fecha.ForeColor = System.Drawing.Color.Black
        Me.LABEL_Fecha.Location = New System.Drawing.Point(82, 26)
        Me.LABEL_Fecha.Name = "LABEL_Fecha"
        Me.LABEL_Fecha.Size = New System.Drawing.Size(37, 13)
        Me.LABEL_Fecha.TabIndex = 88
        Me.LABEL_Fecha.Text = "Fecha"
        '
        'TEXTBOX_Descripcion
        '
        Me.TEXTBOX_Descripcion.Location = New System.Drawing.Point(32, 158)
        Me.TEXTBOX_Descripcion.Multiline = True
        Me.TEXTBOX_Descripcion.Name = "TEXTBOX_Descripcion"
        Me.TEXTBOX_Descripcion.Size = New System.Drawing.Size(590, 191)
        Me.TEXTBOX_Descripcion.TabIndex = 89
        '
        'FORM_NuevaSolicitud
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(634, 361)
        Me.Controls.Add(Me.TEXTBOX_Descripcion)
        Me.Controls.Add(Me.LABEL_Fecha)
        Me.Controls.Add(Me.DATE_Fecha)
        Me.Controls.Add(Me.COMBOBOX_Departamento)
        Me.Controls.Add(Me.LABEL_Departamento)
        Me.Controls.Add(Me.LABEL_Nombre)
        Me.Controls.Add(Me.TEXTBOX_Solicitante)
        Me.Controls.Add(Me.BOTON_Salir)
        Me.Controls.Add(Me.BOTON_Enviar)
        Me.Controls.Add(Me.COMBOBOX_Prioridad)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LABEL_Prioridad)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FORM_NuevaSolicitud"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NuevaSolicitud"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LABEL_Prioridad As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents COMBOBOX_Prioridad As System.Windows.Forms.ComboBox
    Friend WithEvents BOTON_Enviar As System.Windows.Forms.Button
    Friend WithEvents BOTON_Salir As System.Windows.Forms.Button
    Friend WithEvents TEXTBOX_Solicitante As System.Windows.Forms.TextBox
    Friend WithEvents LABEL_Nombre As System.Windows.Forms.Label
    Friend WithEvents LABEL_Departamento As System.Windows.Forms.Label
    Friend WithEvents COMBOBOX_Departamento As System.Windows.Forms.ComboBox
    Friend WithEvents DATE_Fecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents LABEL_Fecha As System.Windows.Forms.Label
    Friend WithEvents TEXTBOX_Descripcion As System.Windows.Forms.TextBox
End Class
