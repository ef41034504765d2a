<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmIngresarDoble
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
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.gbxIngresar = New System.Windows.Forms.GroupBox()
        Me.lblTexto1 = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.txt = New System.Windows.Forms.TextBox()
        Me.lblTexto2 = New System.Windows.Forms.Label()
        Me.cbx = New System.Windows.Forms.ComboBox()
        Me.cbx2 = New System.Windows.Forms.ComboBox()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxIngresar.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'gbxIngresar
        '
        Me.gbxIngresar.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxIngresar.Controls.Add(Me.lblTexto1)
        Me.gbxIngresar.Controls.Add(Me.btnCancelar)
        Me.gbxIngresar.Controls.Add(Me.btnAceptar)
        Me.gbxIngresar.Controls.Add(Me.txt)
        Me.gbxIngresar.Controls.Add(Me.lblTexto2)
        Me.gbxIngresar.Controls.Add(Me.cbx)
        Me.gbxIngresar.Controls.Add(Me.cbx2)
        Me.gbxIngresar.ForeColor = System.Drawing.Color.White
        Me.gbxIngresar.Location = New System.Drawing.Point(6, 2)
        Me.gbxIngresar.Name = "gbxIngresar"
        Me.gbxIngresar.Size = New System.Drawing.Size(455, 137)
        Me.gbxIngresar.TabIndex = 0
        Me.gbxIngresar.TabStop = False
        Me.gbxIngresar.Text = "GroupBox1"
        '
        'lblTexto1
        '
        Me.lblTexto1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTexto1.Location = New System.Drawing.Point(12, 36)
        Me.lblTexto1.Name = "lblTexto1"
        Me.lblTexto1.Size = New System.Drawing.Size(141, 28)
        Me.lblTexto1.TabIndex = 18
        Me.lblTexto1.Text = "Texto1:"
        Me.lblTexto1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancelar.Location = New System.Drawing.Point(368, 105)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 17
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = False
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnAceptar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAceptar.Location = New System.Drawing.Point(287, 105)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 15
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'txt
        '
        Me.txt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt.Location = New System.Drawing.Point(158, 68)
        Me.txt.Name = "txt"
        Me.txt.Size = New System.Drawing.Size(103, 21)
        Me.txt.TabIndex = 14
        '
        'lblTexto2
        '
        Me.lblTexto2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTexto2.AutoEllipsis = True
        Me.lblTexto2.Location = New System.Drawing.Point(12, 71)
        Me.lblTexto2.Name = "lblTexto2"
        Me.lblTexto2.Size = New System.Drawing.Size(141, 44)
        Me.lblTexto2.TabIndex = 16
        Me.lblTexto2.Text = "Texto2:"
        Me.lblTexto2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbx
        '
        Me.cbx.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbx.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx.FormattingEnabled = True
        Me.cbx.Location = New System.Drawing.Point(158, 34)
        Me.cbx.Name = "cbx"
        Me.cbx.Size = New System.Drawing.Size(285, 21)
        Me.cbx.TabIndex = 19
        '
        'cbx2
        '
        Me.cbx2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbx2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx2.FormattingEnabled = True
        Me.cbx2.Location = New System.Drawing.Point(158, 68)
        Me.cbx2.Name = "cbx2"
        Me.cbx2.Size = New System.Drawing.Size(285, 21)
        Me.cbx2.TabIndex = 20
        '
        'FrmIngresarDoble
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(467, 146)
        Me.Controls.Add(Me.gbxIngresar)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "FrmIngresarDoble"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ingresar Dato"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxIngresar.ResumeLayout(False)
        Me.gbxIngresar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents gbxIngresar As System.Windows.Forms.GroupBox
    Friend WithEvents lblTexto1 As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lblTexto2 As System.Windows.Forms.Label
    Friend WithEvents cbx As System.Windows.Forms.ComboBox
    Friend WithEvents txt As System.Windows.Forms.TextBox
    Friend WithEvents cbx2 As System.Windows.Forms.ComboBox
End Class
