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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TEXTBOX_IPServer = New System.Windows.Forms.TextBox()
        Me.TEXTBOX_Usuario = New System.Windows.Forms.TextBox()
        Me.TEXTBOX_Password = New System.Windows.Forms.TextBox()
        Me.TEXTBOX_CadenaConexion = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BOTON_Guardar = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BOTON_ProbarConexion = New System.Windows.Forms.Button()
        Me.LABEL_ProbandoConexion = New System.Windows.Forms.Label()
        Me.TIMER_Conectando = New System.Windows.Forms.Timer(Me.components)
        Me.TIMER_ValidandoConexion = New System.Windows.Forms.Timer(Me.components)
        Me.TIMER_AplicandoEstatusConexion = New System.Windows.Forms.Timer(Me.components)
        Me.TIMER_ValidandoCoreDB = New System.Windows.Forms.Timer(Me.components)
        Me.TIMER_ValidaComandos = New System.Windows.Forms.Timer(Me.components)
        Me.CHECK_MsgBoxes = New System.Windows.Forms.CheckBox()
        Me.TIMER_ComandosFileText = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(75, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "IP Server"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(81, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Usuario"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(73, 91)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Password"
        '
        'TEXTBOX_IPServer
        '
        Me.TEXTBOX_IPServer.Location = New System.Drawing.Point(130, 37)
        Me.TEXTBOX_IPServer.Name = "TEXTBOX_IPServer"
        Me.TEXTBOX_IPServer.Size = New System.Drawing.Size(160, 20)
        Me.TEXTBOX_IPServer.TabIndex = 3
        '
        'TEXTBOX_Usuario
        '
        Me.TEXTBOX_Usuario.Location = New System.Drawing.Point(130, 64)
        Me.TEXTBOX_Usuario.Name = "TEXTBOX_Usuario"
        Me.TEXTBOX_Usuario.Size = New System.Drawing.Size(160, 20)
        Me.TEXTBOX_Usuario.TabIndex = 4
        '
        'TEXTBOX_Password
        '
        Me.TEXTBOX_Password.Location = New System.Drawing.Point(130, 88)
        Me.TEXTBOX_Password.Name = "TEXTBOX_Password"
        Me.TEXTBOX_Password.Size = New System.Drawing.Size(160, 20)
        Me.TEXTBOX_Password.TabIndex = 5
        '
        'TEXTBOX_CadenaConexion
        '
        Me.TEXTBOX_CadenaConexion.Location = New System.Drawing.Point(130, 114)
        Me.TEXTBOX_CadenaConexion.Name = "TEXTBOX_CadenaConexion"
        Me.TEXTBOX_CadenaConexion.Size = New System.Drawing.Size(642, 20)
        Me.TEXTBOX_CadenaConexion.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 117)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Cadena de Conexión"
        '
        'BOTON_Guardar
        '
        Me.BOTON_Guardar.Location = New System.Drawing.Point(596, 2)
        Me.BOTON_Guardar.Name = "BOTON_Guardar"
        Me.BOTON_Guardar.Size = New System.Drawing.Size(82, 41)
        Me.BOTON_Guardar.TabIndex = 8
        Me.BOTON_Guardar.Text = "Guardar"
        Me.BOTON_Guardar.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(28, 182)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Probar Conexion "
        '
        'BOTON_ProbarConexion
        '
        Me.BOTON_ProbarConexion.Location = New System.Drawing.Point(122, 177)
        Me.BOTON_ProbarConexion.Name = "BOTON_ProbarConexion"
        Me.BOTON_ProbarConexion.Size = New System.Drawing.Size(75, 23)
        Me.BOTON_ProbarConexion.TabIndex = 10
        Me.BOTON_ProbarConexion.Text = "Probar"
        Me.BOTON_ProbarConexion.UseVisualStyleBackColor = True
        '
        'LABEL_ProbandoConexion
        '
        Me.LABEL_ProbandoConexion.AutoSize = True
        Me.LABEL_ProbandoConexion.Location = New System.Drawing.Point(215, 182)
        Me.LABEL_ProbandoConexion.Name = "LABEL_ProbandoConexion"
        Me.LABEL_ProbandoConexion.Size = New System.Drawing.Size(62, 13)
        Me.LABEL_ProbandoConexion.TabIndex = 11
        Me.LABEL_ProbandoConexion.Text = "Probando..."
        Me.LABEL_ProbandoConexion.Visible = False
        '
        'CHECK_MsgBoxes
        '
        Me.CHECK_MsgBoxes.AutoSize = True
        Me.CHECK_MsgBoxes.Location = New System.Drawing.Point(130, 141)
        Me.CHECK_MsgBoxes.Name = "CHECK_MsgBoxes"
        Me.CHECK_MsgBoxes.Size = New System.Drawing.Size(111, 17)
        Me.CHECK_MsgBoxes.TabIndex = 13
        Me.CHECK_MsgBoxes.Text = "Mensajes de Error"
        Me.CHECK_MsgBoxes.UseVisualStyleBackColor = True
        '
        'TIMER_ComandosFileText
        '
        Me.TIMER_ComandosFileText.Enabled = True
        Me.TIMER_ComandosFileText.Interval = 1000
        '
        'FORM_Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 510)
        Me.Controls.Add(Me.CHECK_MsgBoxes)
        Me.Controls.Add(Me.LABEL_ProbandoConexion)
        Me.Controls.Add(Me.BOTON_ProbarConexion)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.BOTON_Guardar)
        Me.Controls.Add(Me.TEXTBOX_CadenaConexion)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TEXTBOX_Password)
        Me.Controls.Add(Me.TEXTBOX_Usuario)
        Me.Controls.Add(Me.TEXTBOX_IPServer)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FORM_Principal"
        Me.Text = "DBRemoteServiceSQLServer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TEXTBOX_IPServer As System.Windows.Forms.TextBox
    Friend WithEvents TEXTBOX_Usuario As System.Windows.Forms.TextBox
    Friend WithEvents TEXTBOX_Password As System.Windows.Forms.TextBox
    Friend WithEvents TEXTBOX_CadenaConexion As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BOTON_Guardar As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents BOTON_ProbarConexion As System.Windows.Forms.Button
    Friend WithEvents LABEL_ProbandoConexion As System.Windows.Forms.Label
    Friend WithEvents TIMER_Conectando As System.Windows.Forms.Timer
    Friend WithEvents TIMER_ValidandoConexion As System.Windows.Forms.Timer
    Friend WithEvents TIMER_AplicandoEstatusConexion As System.Windows.Forms.Timer
    Friend WithEvents TIMER_ValidandoCoreDB As System.Windows.Forms.Timer
    Friend WithEvents TIMER_ValidaComandos As System.Windows.Forms.Timer
    Friend WithEvents CHECK_MsgBoxes As System.Windows.Forms.CheckBox
    Friend WithEvents TIMER_ComandosFileText As System.Windows.Forms.Timer

End Class
