<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FORM_Espere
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FORM_Espere))
        Me.LABEL_Mensaje = New System.Windows.Forms.Label()
        Me.BOTON_Detalles = New System.Windows.Forms.Button()
        Me.TIMER_Actualizar = New System.Windows.Forms.Timer(Me.components)
        Me.TEXTBOX_Detalles = New System.Windows.Forms.TextBox()
        Me.TEXTBOX_Config = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'LABEL_Mensaje
        '
        Me.LABEL_Mensaje.AutoSize = True
        Me.LABEL_Mensaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LABEL_Mensaje.Location = New System.Drawing.Point(27, 26)
        Me.LABEL_Mensaje.Name = "LABEL_Mensaje"
        Me.LABEL_Mensaje.Size = New System.Drawing.Size(378, 29)
        Me.LABEL_Mensaje.TabIndex = 1
        Me.LABEL_Mensaje.Text = "Espere un momento por favor..."
        '
        'BOTON_Detalles
        '
        Me.BOTON_Detalles.Location = New System.Drawing.Point(12, 69)
        Me.BOTON_Detalles.Name = "BOTON_Detalles"
        Me.BOTON_Detalles.Size = New System.Drawing.Size(75, 27)
        Me.BOTON_Detalles.TabIndex = 2
        Me.BOTON_Detalles.Text = "Detalle"
        Me.BOTON_Detalles.UseVisualStyleBackColor = True
        '
        'TIMER_Actualizar
        '
        '
        'TEXTBOX_Detalles
        '
        Me.TEXTBOX_Detalles.Location = New System.Drawing.Point(12, 114)
        Me.TEXTBOX_Detalles.Multiline = True
        Me.TEXTBOX_Detalles.Name = "TEXTBOX_Detalles"
        Me.TEXTBOX_Detalles.Size = New System.Drawing.Size(402, 162)
        Me.TEXTBOX_Detalles.TabIndex = 3
        '
        'TEXTBOX_Config
        '
        Me.TEXTBOX_Config.Location = New System.Drawing.Point(328, 79)
        Me.TEXTBOX_Config.Multiline = True
        Me.TEXTBOX_Config.Name = "TEXTBOX_Config"
        Me.TEXTBOX_Config.Size = New System.Drawing.Size(8, 8)
        Me.TEXTBOX_Config.TabIndex = 4
        Me.TEXTBOX_Config.Text = resources.GetString("TEXTBOX_Config.Text")
        Me.TEXTBOX_Config.Visible = False
        '
        'FORM_Espere
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(426, 288)
        Me.ControlBox = False
        Me.Controls.Add(Me.TEXTBOX_Config)
        Me.Controls.Add(Me.TEXTBOX_Detalles)
        Me.Controls.Add(Me.BOTON_Detalles)
        Me.Controls.Add(Me.LABEL_Mensaje)
        Me.Name = "FORM_Espere"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LABEL_Mensaje As System.Windows.Forms.Label
    Friend WithEvents BOTON_Detalles As System.Windows.Forms.Button
    Friend WithEvents TIMER_Actualizar As System.Windows.Forms.Timer
    Friend WithEvents TEXTBOX_Detalles As System.Windows.Forms.TextBox
    Friend WithEvents TEXTBOX_Config As System.Windows.Forms.TextBox
End Class
