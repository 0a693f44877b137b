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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FORM_Principal))
        Me.PICTURE_App1 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App3 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_Minimizar = New System.Windows.Forms.PictureBox()
        Me.PICTURE_Cerrar = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App2 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App4 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App7 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App6 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App5 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App10 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App9 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_App8 = New System.Windows.Forms.PictureBox()
        Me.PICTURE_Configuracion = New System.Windows.Forms.PictureBox()
        CType(Me.PICTURE_App1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_Minimizar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_Cerrar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_App8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PICTURE_Configuracion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PICTURE_App1
        '
        Me.PICTURE_App1.Image = CType(resources.GetObject("PICTURE_App1.Image"), System.Drawing.Image)
        Me.PICTURE_App1.Location = New System.Drawing.Point(9, 2)
        Me.PICTURE_App1.Name = "PICTURE_App1"
        Me.PICTURE_App1.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App1.TabIndex = 7
        Me.PICTURE_App1.TabStop = False
        Me.PICTURE_App1.Visible = False
        '
        'PICTURE_App3
        '
        Me.PICTURE_App3.Image = CType(resources.GetObject("PICTURE_App3.Image"), System.Drawing.Image)
        Me.PICTURE_App3.Location = New System.Drawing.Point(139, 2)
        Me.PICTURE_App3.Name = "PICTURE_App3"
        Me.PICTURE_App3.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App3.TabIndex = 6
        Me.PICTURE_App3.TabStop = False
        Me.PICTURE_App3.Visible = False
        '
        'PICTURE_Minimizar
        '
        Me.PICTURE_Minimizar.Image = CType(resources.GetObject("PICTURE_Minimizar.Image"), System.Drawing.Image)
        Me.PICTURE_Minimizar.Location = New System.Drawing.Point(706, 2)
        Me.PICTURE_Minimizar.Name = "PICTURE_Minimizar"
        Me.PICTURE_Minimizar.Size = New System.Drawing.Size(35, 35)
        Me.PICTURE_Minimizar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_Minimizar.TabIndex = 5
        Me.PICTURE_Minimizar.TabStop = False
        '
        'PICTURE_Cerrar
        '
        Me.PICTURE_Cerrar.Image = CType(resources.GetObject("PICTURE_Cerrar.Image"), System.Drawing.Image)
        Me.PICTURE_Cerrar.Location = New System.Drawing.Point(747, 2)
        Me.PICTURE_Cerrar.Name = "PICTURE_Cerrar"
        Me.PICTURE_Cerrar.Size = New System.Drawing.Size(35, 35)
        Me.PICTURE_Cerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_Cerrar.TabIndex = 4
        Me.PICTURE_Cerrar.TabStop = False
        '
        'PICTURE_App2
        '
        Me.PICTURE_App2.Image = CType(resources.GetObject("PICTURE_App2.Image"), System.Drawing.Image)
        Me.PICTURE_App2.Location = New System.Drawing.Point(74, 2)
        Me.PICTURE_App2.Name = "PICTURE_App2"
        Me.PICTURE_App2.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App2.TabIndex = 3
        Me.PICTURE_App2.TabStop = False
        Me.PICTURE_App2.Visible = False
        '
        'PICTURE_App4
        '
        Me.PICTURE_App4.Image = CType(resources.GetObject("PICTURE_App4.Image"), System.Drawing.Image)
        Me.PICTURE_App4.Location = New System.Drawing.Point(204, 2)
        Me.PICTURE_App4.Name = "PICTURE_App4"
        Me.PICTURE_App4.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App4.TabIndex = 8
        Me.PICTURE_App4.TabStop = False
        Me.PICTURE_App4.Visible = False
        '
        'PICTURE_App7
        '
        Me.PICTURE_App7.Image = CType(resources.GetObject("PICTURE_App7.Image"), System.Drawing.Image)
        Me.PICTURE_App7.Location = New System.Drawing.Point(399, 2)
        Me.PICTURE_App7.Name = "PICTURE_App7"
        Me.PICTURE_App7.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App7.TabIndex = 11
        Me.PICTURE_App7.TabStop = False
        Me.PICTURE_App7.Visible = False
        '
        'PICTURE_App6
        '
        Me.PICTURE_App6.Image = CType(resources.GetObject("PICTURE_App6.Image"), System.Drawing.Image)
        Me.PICTURE_App6.Location = New System.Drawing.Point(334, 2)
        Me.PICTURE_App6.Name = "PICTURE_App6"
        Me.PICTURE_App6.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App6.TabIndex = 10
        Me.PICTURE_App6.TabStop = False
        Me.PICTURE_App6.Visible = False
        '
        'PICTURE_App5
        '
        Me.PICTURE_App5.Image = CType(resources.GetObject("PICTURE_App5.Image"), System.Drawing.Image)
        Me.PICTURE_App5.Location = New System.Drawing.Point(269, 2)
        Me.PICTURE_App5.Name = "PICTURE_App5"
        Me.PICTURE_App5.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App5.TabIndex = 9
        Me.PICTURE_App5.TabStop = False
        Me.PICTURE_App5.Visible = False
        '
        'PICTURE_App10
        '
        Me.PICTURE_App10.Image = CType(resources.GetObject("PICTURE_App10.Image"), System.Drawing.Image)
        Me.PICTURE_App10.Location = New System.Drawing.Point(594, 2)
        Me.PICTURE_App10.Name = "PICTURE_App10"
        Me.PICTURE_App10.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App10.TabIndex = 14
        Me.PICTURE_App10.TabStop = False
        Me.PICTURE_App10.Visible = False
        '
        'PICTURE_App9
        '
        Me.PICTURE_App9.Image = CType(resources.GetObject("PICTURE_App9.Image"), System.Drawing.Image)
        Me.PICTURE_App9.Location = New System.Drawing.Point(529, 2)
        Me.PICTURE_App9.Name = "PICTURE_App9"
        Me.PICTURE_App9.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App9.TabIndex = 13
        Me.PICTURE_App9.TabStop = False
        Me.PICTURE_App9.Visible = False
        '
        'PICTURE_App8
        '
        Me.PICTURE_App8.Image = CType(resources.GetObject("PICTURE_App8.Image"), System.Drawing.Image)
        Me.PICTURE_App8.Location = New System.Drawing.Point(464, 2)
        Me.PICTURE_App8.Name = "PICTURE_App8"
        Me.PICTURE_App8.Size = New System.Drawing.Size(59, 83)
        Me.PICTURE_App8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_App8.TabIndex = 12
        Me.PICTURE_App8.TabStop = False
        Me.PICTURE_App8.Visible = False
        '
        'PICTURE_Configuracion
        '
        Me.PICTURE_Configuracion.Enabled = False
        Me.PICTURE_Configuracion.Image = CType(resources.GetObject("PICTURE_Configuracion.Image"), System.Drawing.Image)
        Me.PICTURE_Configuracion.Location = New System.Drawing.Point(747, 50)
        Me.PICTURE_Configuracion.Name = "PICTURE_Configuracion"
        Me.PICTURE_Configuracion.Size = New System.Drawing.Size(35, 35)
        Me.PICTURE_Configuracion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICTURE_Configuracion.TabIndex = 15
        Me.PICTURE_Configuracion.TabStop = False
        Me.PICTURE_Configuracion.Visible = False
        '
        'FORM_Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSkyBlue
        Me.ClientSize = New System.Drawing.Size(784, 87)
        Me.ControlBox = False
        Me.Controls.Add(Me.PICTURE_Configuracion)
        Me.Controls.Add(Me.PICTURE_App10)
        Me.Controls.Add(Me.PICTURE_App9)
        Me.Controls.Add(Me.PICTURE_App8)
        Me.Controls.Add(Me.PICTURE_App7)
        Me.Controls.Add(Me.PICTURE_App6)
        Me.Controls.Add(Me.PICTURE_App5)
        Me.Controls.Add(Me.PICTURE_App4)
        Me.Controls.Add(Me.PICTURE_App1)
        Me.Controls.Add(Me.PICTURE_App3)
        Me.Controls.Add(Me.PICTURE_Minimizar)
        Me.Controls.Add(Me.PICTURE_Cerrar)
        Me.Controls.Add(Me.PICTURE_App2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FORM_Principal"
        Me.Opacity = 0.85R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.PICTURE_App1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_Minimizar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_Cerrar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_App8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PICTURE_Configuracion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PICTURE_App2 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_Minimizar As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_Cerrar As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App3 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App1 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App4 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App7 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App6 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App5 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App10 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App9 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_App8 As System.Windows.Forms.PictureBox
    Friend WithEvents PICTURE_Configuracion As System.Windows.Forms.PictureBox

End Class
