<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfirmar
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
      Me.tlpBotones = New System.Windows.Forms.TableLayoutPanel()
      Me.btn3 = New System.Windows.Forms.Button()
      Me.btn2 = New System.Windows.Forms.Button()
      Me.btn1 = New System.Windows.Forms.Button()
      Me.lblMensaje = New System.Windows.Forms.Label()
      Me.lblResaltar = New System.Windows.Forms.Label()
      Me.ckbRecordar = New System.Windows.Forms.CheckBox()
      Me.gbx.SuspendLayout()
      Me.tlpBotones.SuspendLayout()
      Me.SuspendLayout()
      '
      'gbx
      '
      Me.gbx.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.gbx.Controls.Add(Me.ckbRecordar)
      Me.gbx.Controls.Add(Me.tlpBotones)
      Me.gbx.Controls.Add(Me.lblMensaje)
      Me.gbx.Controls.Add(Me.lblResaltar)
      Me.gbx.Location = New System.Drawing.Point(3, 3)
      Me.gbx.Name = "gbx"
      Me.gbx.Size = New System.Drawing.Size(339, 178)
      Me.gbx.TabIndex = 0
      Me.gbx.TabStop = False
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
      Me.tlpBotones.Location = New System.Drawing.Point(25, 120)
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
      'lblMensaje
      '
      Me.lblMensaje.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.lblMensaje.AutoEllipsis = True
      Me.lblMensaje.Location = New System.Drawing.Point(5, 14)
      Me.lblMensaje.Name = "lblMensaje"
      Me.lblMensaje.Size = New System.Drawing.Size(328, 34)
      Me.lblMensaje.TabIndex = 3
      Me.lblMensaje.Text = "Label1"
      Me.lblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'lblResaltar
      '
      Me.lblResaltar.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.lblResaltar.AutoEllipsis = True
      Me.lblResaltar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblResaltar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.lblResaltar.Location = New System.Drawing.Point(5, 51)
      Me.lblResaltar.Name = "lblResaltar"
      Me.lblResaltar.Size = New System.Drawing.Size(328, 65)
      Me.lblResaltar.TabIndex = 4
      Me.lblResaltar.Text = "Label1"
      Me.lblResaltar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'ckbRecordar
      '
      Me.ckbRecordar.AutoSize = True
      Me.ckbRecordar.Location = New System.Drawing.Point(20, 153)
      Me.ckbRecordar.Name = "ckbRecordar"
      Me.ckbRecordar.Size = New System.Drawing.Size(298, 17)
      Me.ckbRecordar.TabIndex = 6
      Me.ckbRecordar.Text = "Recordar selección para los próximos conflictos"
      Me.ckbRecordar.UseVisualStyleBackColor = True
      '
      'FrmConfirmar
      '
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
      Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
      Me.ClientSize = New System.Drawing.Size(347, 183)
      Me.Controls.Add(Me.gbx)
      Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.ForeColor = System.Drawing.Color.White
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
      Me.KeyPreview = True
      Me.Name = "FrmConfirmar"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Confirmar"
      Me.gbx.ResumeLayout(False)
      Me.gbx.PerformLayout()
      Me.tlpBotones.ResumeLayout(False)
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents gbx As GroupBox
   Friend WithEvents tlpBotones As TableLayoutPanel
   Friend WithEvents btn3 As Button
   Friend WithEvents btn2 As Button
   Friend WithEvents btn1 As Button
   Friend WithEvents lblMensaje As Label
   Friend WithEvents lblResaltar As Label
   Friend WithEvents ckbRecordar As CheckBox
End Class
