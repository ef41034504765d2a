<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImagenes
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
        Me.gbx = New System.Windows.Forms.GroupBox()
        Me.pbxImagen = New System.Windows.Forms.PictureBox()
        Me.btnRight = New System.Windows.Forms.Button()
        Me.btnLeft = New System.Windows.Forms.Button()
        Me.lblResaltar = New System.Windows.Forms.Label()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.tlpBotones = New System.Windows.Forms.TableLayoutPanel()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.btn2 = New System.Windows.Forms.Button()
        Me.btn1 = New System.Windows.Forms.Button()
        Me.gbx.SuspendLayout()
        CType(Me.pbxImagen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbx
        '
        Me.gbx.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbx.Controls.Add(Me.pbxImagen)
        Me.gbx.Controls.Add(Me.btnRight)
        Me.gbx.Controls.Add(Me.btnLeft)
        Me.gbx.Controls.Add(Me.lblResaltar)
        Me.gbx.Controls.Add(Me.lblTitulo)
        Me.gbx.Controls.Add(Me.tlpBotones)
        Me.gbx.Location = New System.Drawing.Point(12, 12)
        Me.gbx.Name = "gbx"
        Me.gbx.Size = New System.Drawing.Size(573, 394)
        Me.gbx.TabIndex = 1
        Me.gbx.TabStop = False
        '
        'pbxImagen
        '
        Me.pbxImagen.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxImagen.Location = New System.Drawing.Point(35, 53)
        Me.pbxImagen.Name = "pbxImagen"
        Me.pbxImagen.Size = New System.Drawing.Size(500, 192)
        Me.pbxImagen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbxImagen.TabIndex = 10
        Me.pbxImagen.TabStop = False
        '
        'btnRight
        '
        Me.btnRight.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnRight.Image = My.Resources.Resources.right
        Me.btnRight.Location = New System.Drawing.Point(541, 153)
        Me.btnRight.Name = "btnRight"
        Me.btnRight.Size = New System.Drawing.Size(22, 23)
        Me.btnRight.TabIndex = 9
        Me.btnRight.UseVisualStyleBackColor = True
        '
        'btnLeft
        '
        Me.btnLeft.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnLeft.Image = My.Resources.Resources.left
        Me.btnLeft.Location = New System.Drawing.Point(7, 153)
        Me.btnLeft.Name = "btnLeft"
        Me.btnLeft.Size = New System.Drawing.Size(22, 23)
        Me.btnLeft.TabIndex = 8
        Me.btnLeft.UseVisualStyleBackColor = True
        '
        'lblResaltar
        '
        Me.lblResaltar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblResaltar.AutoEllipsis = True
        Me.lblResaltar.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResaltar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblResaltar.Location = New System.Drawing.Point(8, 248)
        Me.lblResaltar.Name = "lblResaltar"
        Me.lblResaltar.Size = New System.Drawing.Size(559, 108)
        Me.lblResaltar.TabIndex = 4
        Me.lblResaltar.Text = "Label1"
        Me.lblResaltar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitulo
        '
        Me.lblTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, CType(((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic) _
            Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.Location = New System.Drawing.Point(11, 16)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(556, 34)
        Me.lblTitulo.TabIndex = 6
        Me.lblTitulo.Text = "Título"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tlpBotones
        '
        Me.tlpBotones.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.tlpBotones.ColumnCount = 3
        Me.tlpBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpBotones.Controls.Add(Me.btn3, 2, 0)
        Me.tlpBotones.Controls.Add(Me.btn2, 1, 0)
        Me.tlpBotones.Controls.Add(Me.btn1, 0, 0)
        Me.tlpBotones.Location = New System.Drawing.Point(142, 359)
        Me.tlpBotones.Name = "tlpBotones"
        Me.tlpBotones.RowCount = 1
        Me.tlpBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBotones.Size = New System.Drawing.Size(288, 29)
        Me.tlpBotones.TabIndex = 5
        '
        'btn3
        '
        Me.btn3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btn3.BackColor = System.Drawing.SystemColors.Control
        Me.btn3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btn3.Location = New System.Drawing.Point(195, 3)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(90, 23)
        Me.btn3.TabIndex = 2
        Me.btn3.Text = "Cancelar"
        Me.btn3.UseVisualStyleBackColor = False
        '
        'btn2
        '
        Me.btn2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btn2.BackColor = System.Drawing.SystemColors.Control
        Me.btn2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btn2.Location = New System.Drawing.Point(99, 3)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(89, 23)
        Me.btn2.TabIndex = 1
        Me.btn2.Text = "No"
        Me.btn2.UseVisualStyleBackColor = False
        '
        'btn1
        '
        Me.btn1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btn1.BackColor = System.Drawing.SystemColors.Control
        Me.btn1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btn1.Location = New System.Drawing.Point(3, 3)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(89, 23)
        Me.btn1.TabIndex = 0
        Me.btn1.Text = "Sí"
        Me.btn1.UseVisualStyleBackColor = False
        '
        'FrmImagenes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(597, 418)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbx)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.KeyPreview = True
        Me.Name = "FrmImagenes"
        Me.Padding = New System.Windows.Forms.Padding(9)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmAdvertencia"
        Me.TopMost = True
        Me.gbx.ResumeLayout(False)
        CType(Me.pbxImagen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbx As System.Windows.Forms.GroupBox
    Friend WithEvents tlpBotones As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents btn1 As System.Windows.Forms.Button
    Friend WithEvents lblResaltar As System.Windows.Forms.Label
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents btnLeft As Button
    Friend WithEvents btnRight As Button
    Friend WithEvents pbxImagen As PictureBox
End Class
