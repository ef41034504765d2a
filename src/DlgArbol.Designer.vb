<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgArbol
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.txtBuscar = New System.Windows.Forms.ToolStripTextBox()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.trvArbol = New System.Windows.Forms.TreeView()
        Me.lklTodos = New System.Windows.Forms.LinkLabel()
        Me.lklNinguno = New System.Windows.Forms.LinkLabel()
        Me.chkInactivos = New System.Windows.Forms.CheckBox()
        Me.pnlArbol = New System.Windows.Forms.Panel()
        Me.ToolStrip1.SuspendLayout()
        Me.pnlArbol.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.txtBuscar, Me.btnBuscar})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(313, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(45, 22)
        Me.ToolStripLabel1.Text = "Buscar:"
        '
        'txtBuscar
        '
        Me.txtBuscar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtBuscar.Name = "txtBuscar"
        Me.txtBuscar.Size = New System.Drawing.Size(200, 25)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBuscar.Image = Global.modFunciones.My.Resources.Resources.buscar
        Me.btnBuscar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(23, 22)
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Location = New System.Drawing.Point(236, 346)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 1
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(317, 346)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 2
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'trvArbol
        '
        Me.trvArbol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.trvArbol.CheckBoxes = True
        Me.trvArbol.Location = New System.Drawing.Point(12, 41)
        Me.trvArbol.Name = "trvArbol"
        Me.trvArbol.Size = New System.Drawing.Size(380, 299)
        Me.trvArbol.TabIndex = 0
        '
        'lklTodos
        '
        Me.lklTodos.AutoSize = True
        Me.lklTodos.Location = New System.Drawing.Point(12, 25)
        Me.lklTodos.Name = "lklTodos"
        Me.lklTodos.Size = New System.Drawing.Size(37, 13)
        Me.lklTodos.TabIndex = 3
        Me.lklTodos.TabStop = True
        Me.lklTodos.Text = "Todos"
        '
        'lklNinguno
        '
        Me.lklNinguno.AutoSize = True
        Me.lklNinguno.Location = New System.Drawing.Point(55, 25)
        Me.lklNinguno.Name = "lklNinguno"
        Me.lklNinguno.Size = New System.Drawing.Size(47, 13)
        Me.lklNinguno.TabIndex = 3
        Me.lklNinguno.TabStop = True
        Me.lklNinguno.Text = "Ninguno"
        '
        'chkInactivos
        '
        Me.chkInactivos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkInactivos.AutoSize = True
        Me.chkInactivos.Location = New System.Drawing.Point(285, 5)
        Me.chkInactivos.Name = "chkInactivos"
        Me.chkInactivos.Size = New System.Drawing.Size(107, 17)
        Me.chkInactivos.TabIndex = 137
        Me.chkInactivos.Text = "Mostrar Inactivos"
        Me.chkInactivos.UseVisualStyleBackColor = True
        '
        'pnlArbol
        '
        Me.pnlArbol.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlArbol.Controls.Add(Me.chkInactivos)
        Me.pnlArbol.Controls.Add(Me.lklNinguno)
        Me.pnlArbol.Controls.Add(Me.lklTodos)
        Me.pnlArbol.Controls.Add(Me.trvArbol)
        Me.pnlArbol.Controls.Add(Me.ToolStrip1)
        Me.pnlArbol.Location = New System.Drawing.Point(0, 0)
        Me.pnlArbol.Name = "pnlArbol"
        Me.pnlArbol.Size = New System.Drawing.Size(404, 345)
        Me.pnlArbol.TabIndex = 138
        '
        'DlgArbol
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(404, 381)
        Me.Controls.Add(Me.pnlArbol)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.KeyPreview = True
        Me.Name = "DlgArbol"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Seleccionar"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.pnlArbol.ResumeLayout(False)
        Me.pnlArbol.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtBuscar As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents trvArbol As System.Windows.Forms.TreeView
    Friend WithEvents btnBuscar As System.Windows.Forms.ToolStripButton
    Friend WithEvents lklTodos As System.Windows.Forms.LinkLabel
    Friend WithEvents lklNinguno As System.Windows.Forms.LinkLabel
    Friend WithEvents chkInactivos As System.Windows.Forms.CheckBox
    Friend WithEvents pnlArbol As System.Windows.Forms.Panel
End Class
