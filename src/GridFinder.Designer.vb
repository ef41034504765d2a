<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridFinder
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.txtTexto = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblProdNoEncontrado = New System.Windows.Forms.Label()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.tmrBuscar = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtTexto
        '
        Me.txtTexto.Location = New System.Drawing.Point(6, 18)
        Me.txtTexto.Name = "txtTexto"
        Me.txtTexto.Size = New System.Drawing.Size(204, 20)
        Me.txtTexto.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.lblProdNoEncontrado)
        Me.GroupBox1.Controls.Add(Me.btnSalir)
        Me.GroupBox1.Controls.Add(Me.txtTexto)
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(241, 61)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Buscar"
        '
        'lblProdNoEncontrado
        '
        Me.lblProdNoEncontrado.AutoSize = True
        Me.lblProdNoEncontrado.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProdNoEncontrado.ForeColor = System.Drawing.Color.Red
        Me.lblProdNoEncontrado.Location = New System.Drawing.Point(6, 41)
        Me.lblProdNoEncontrado.Name = "lblProdNoEncontrado"
        Me.lblProdNoEncontrado.Size = New System.Drawing.Size(85, 13)
        Me.lblProdNoEncontrado.TabIndex = 2
        Me.lblProdNoEncontrado.Text = "* No encontrado"
        Me.lblProdNoEncontrado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblProdNoEncontrado.Visible = False
        '
        'btnSalir
        '
        Me.btnSalir.Image = My.Resources.Resources.cross
        Me.btnSalir.Location = New System.Drawing.Point(216, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(21, 20)
        Me.btnSalir.TabIndex = 1
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'tmrBuscar
        '
        Me.tmrBuscar.Interval = 5000
        '
        'GridFinder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "GridFinder"
        Me.Size = New System.Drawing.Size(241, 61)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrBuscar As System.Windows.Forms.Timer
    Public WithEvents btnSalir As Button
    Public WithEvents GroupBox1 As GroupBox
    Friend WithEvents lblProdNoEncontrado As Label
    Public WithEvents txtTexto As TextBox
End Class
