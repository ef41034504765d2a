<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGrillaConBuscador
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
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgvBuscadorObjetos = New System.Windows.Forms.DataGridView()
        Me.colObjeto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.spcSecundario = New System.Windows.Forms.SplitContainer()
        Me.GridFinder1 = New GridFinder()
        CType(Me.dgvBuscadorObjetos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        CType(Me.spcSecundario, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcSecundario.Panel1.SuspendLayout()
        Me.spcSecundario.Panel2.SuspendLayout()
        Me.spcSecundario.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvBuscadorObjetos
        '
        Me.dgvBuscadorObjetos.AllowUserToAddRows = False
        Me.dgvBuscadorObjetos.AllowUserToDeleteRows = False
        Me.dgvBuscadorObjetos.AllowUserToOrderColumns = True
        Me.dgvBuscadorObjetos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgvBuscadorObjetos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvBuscadorObjetos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvBuscadorObjetos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvBuscadorObjetos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colObjeto})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(105, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvBuscadorObjetos.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvBuscadorObjetos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvBuscadorObjetos.Location = New System.Drawing.Point(0, 0)
        Me.dgvBuscadorObjetos.MultiSelect = False
        Me.dgvBuscadorObjetos.Name = "dgvBuscadorObjetos"
        Me.dgvBuscadorObjetos.ReadOnly = True
        Me.dgvBuscadorObjetos.RowHeadersVisible = False
        Me.dgvBuscadorObjetos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvBuscadorObjetos.Size = New System.Drawing.Size(541, 290)
        Me.dgvBuscadorObjetos.TabIndex = 2
        '
        'colObjeto
        '
        Me.colObjeto.DataPropertyName = "Objeto"
        Me.colObjeto.HeaderText = "Objeto"
        Me.colObjeto.Name = "colObjeto"
        Me.colObjeto.ReadOnly = True
        Me.colObjeto.Visible = False
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Location = New System.Drawing.Point(382, 328)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 14
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(463, 328)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 15
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.Location = New System.Drawing.Point(7, 6)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(89, 17)
        Me.lblTitulo.TabIndex = 16
        Me.lblTitulo.Text = "Resultados"
        '
        'spcPrincipal
        '
        Me.spcPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrincipal.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.spcPrincipal.Name = "spcPrincipal"
        Me.spcPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.spcSecundario)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnCancelar)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnAceptar)
        Me.spcPrincipal.Size = New System.Drawing.Size(541, 426)
        Me.spcPrincipal.SplitterDistance = 68
        Me.spcPrincipal.TabIndex = 18
        '
        'spcSecundario
        '
        Me.spcSecundario.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcSecundario.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcSecundario.Location = New System.Drawing.Point(0, 0)
        Me.spcSecundario.Name = "spcSecundario"
        Me.spcSecundario.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcSecundario.Panel1
        '
        Me.spcSecundario.Panel1.Controls.Add(Me.lblTitulo)
        '
        'spcSecundario.Panel2
        '
        Me.spcSecundario.Panel2.Controls.Add(Me.dgvBuscadorObjetos)
        Me.spcSecundario.Size = New System.Drawing.Size(541, 322)
        Me.spcSecundario.SplitterDistance = 28
        Me.spcSecundario.TabIndex = 17
        Me.spcSecundario.TabStop = False
        '
        'GridFinder1
        '
        Me.GridFinder1.Location = New System.Drawing.Point(339, 12)
        Me.GridFinder1.Name = "GridFinder1"
        Me.GridFinder1.Size = New System.Drawing.Size(229, 64)
        Me.GridFinder1.TabIndex = 13
        '
        'FrmGrillaConBuscador
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 426)
        Me.Controls.Add(Me.spcPrincipal)
        Me.Controls.Add(Me.GridFinder1)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "FrmGrillaConBuscador"
        Me.Text = "Buscador"
        CType(Me.dgvBuscadorObjetos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        Me.spcSecundario.Panel1.ResumeLayout(False)
        Me.spcSecundario.Panel1.PerformLayout()
        Me.spcSecundario.Panel2.ResumeLayout(False)
        CType(Me.spcSecundario, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcSecundario.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents colObjeto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvBuscadorObjetos As System.Windows.Forms.DataGridView
    Friend WithEvents GridFinder1 As GridFinder
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents spcPrincipal As System.Windows.Forms.SplitContainer
    Friend WithEvents spcSecundario As System.Windows.Forms.SplitContainer

End Class
