<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FORM_Config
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TEXTBOX_HostTest = New System.Windows.Forms.TextBox()
        Me.TEXTBOX_HostVersion = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TEXTBOX_HostIonicDll = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BOTON_Aplicar = New System.Windows.Forms.Button()
        Me.BOTON_Cancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "HostTest"
        '
        'TEXTBOX_HostTest
        '
        Me.TEXTBOX_HostTest.Location = New System.Drawing.Point(92, 29)
        Me.TEXTBOX_HostTest.Name = "TEXTBOX_HostTest"
        Me.TEXTBOX_HostTest.Size = New System.Drawing.Size(100, 20)
        Me.TEXTBOX_HostTest.TabIndex = 1
        '
        'TEXTBOX_HostVersion
        '
        Me.TEXTBOX_HostVersion.Location = New System.Drawing.Point(92, 55)
        Me.TEXTBOX_HostVersion.Name = "TEXTBOX_HostVersion"
        Me.TEXTBOX_HostVersion.Size = New System.Drawing.Size(100, 20)
        Me.TEXTBOX_HostVersion.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "HostVersion"
        '
        'TEXTBOX_HostIonicDll
        '
        Me.TEXTBOX_HostIonicDll.Location = New System.Drawing.Point(92, 81)
        Me.TEXTBOX_HostIonicDll.Name = "TEXTBOX_HostIonicDll"
        Me.TEXTBOX_HostIonicDll.Size = New System.Drawing.Size(100, 20)
        Me.TEXTBOX_HostIonicDll.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "HostIonicDll"
        '
        'BOTON_Aplicar
        '
        Me.BOTON_Aplicar.Location = New System.Drawing.Point(40, 145)
        Me.BOTON_Aplicar.Name = "BOTON_Aplicar"
        Me.BOTON_Aplicar.Size = New System.Drawing.Size(75, 23)
        Me.BOTON_Aplicar.TabIndex = 6
        Me.BOTON_Aplicar.Text = "Aplicar"
        Me.BOTON_Aplicar.UseVisualStyleBackColor = True
        '
        'BOTON_Cancelar
        '
        Me.BOTON_Cancelar.Location = New System.Drawing.Point(136, 145)
        Me.BOTON_Cancelar.Name = "BOTON_Cancelar"
        Me.BOTON_Cancelar.Size = New System.Drawing.Size(75, 23)
        Me.BOTON_Cancelar.TabIndex = 7
        Me.BOTON_Cancelar.Text = "Cancelar"
        Me.BOTON_Cancelar.UseVisualStyleBackColor = True
        '
        'FORM_Config
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(233, 203)
        Me.ControlBox = False
        Me.Controls.Add(Me.BOTON_Cancelar)
        Me.Controls.Add(Me.BOTON_Aplicar)
        Me.Controls.Add(Me.TEXTBOX_HostIonicDll)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TEXTBOX_HostVersion)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TEXTBOX_HostTest)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FORM_Config"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TEXTBOX_HostTest As System.Windows.Forms.TextBox
    Friend WithEvents TEXTBOX_HostVersion As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TEXTBOX_HostIonicDll As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BOTON_Aplicar As System.Windows.Forms.Button
    Friend WithEvents BOTON_Cancelar As System.Windows.Forms.Button
End Class
