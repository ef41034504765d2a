<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmMensajeDeAviso
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlAvisoImportante = New System.Windows.Forms.Panel()
        Me.picAviso = New System.Windows.Forms.PictureBox()
        Me.lblTitleAviso = New System.Windows.Forms.Label()
        Me.lblMensajeAviso = New System.Windows.Forms.Label()
        Me.pnlAvisoImportante.SuspendLayout()
        CType(Me.picAviso, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlAvisoImportante
        '
        Me.pnlAvisoImportante.AccessibleName = "Aviso Importante"
        Me.pnlAvisoImportante.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAvisoImportante.BackColor = System.Drawing.Color.Transparent
        Me.pnlAvisoImportante.Controls.Add(Me.picAviso)
        Me.pnlAvisoImportante.Controls.Add(Me.lblTitleAviso)
        Me.pnlAvisoImportante.Controls.Add(Me.lblMensajeAviso)
        Me.pnlAvisoImportante.ForeColor = System.Drawing.SystemColors.Info
        Me.pnlAvisoImportante.Location = New System.Drawing.Point(5, 7)
        Me.pnlAvisoImportante.Name = "pnlAvisoImportante"
        Me.pnlAvisoImportante.Size = New System.Drawing.Size(569, 134)
        Me.pnlAvisoImportante.TabIndex = 6
        '
        'picAviso
        '
        Me.picAviso.AccessibleName = "Icono Aviso"
        Me.picAviso.Location = New System.Drawing.Point(11, 3)
        Me.picAviso.Name = "picAviso"
        Me.picAviso.Size = New System.Drawing.Size(55, 39)
        Me.picAviso.TabIndex = 5
        Me.picAviso.TabStop = False
        '
        'lblTitleAviso
        '
        Me.lblTitleAviso.AccessibleName = "Titulo"
        Me.lblTitleAviso.AutoSize = True
        Me.lblTitleAviso.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitleAviso.ForeColor = System.Drawing.SystemColors.InfoText
        Me.lblTitleAviso.Location = New System.Drawing.Point(182, 10)
        Me.lblTitleAviso.Name = "lblTitleAviso"
        Me.lblTitleAviso.Size = New System.Drawing.Size(188, 25)
        Me.lblTitleAviso.TabIndex = 4
        Me.lblTitleAviso.Text = "Aviso Importante"
        '
        'lblMensajeAviso
        '
        Me.lblMensajeAviso.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMensajeAviso.BackColor = System.Drawing.Color.Transparent
        Me.lblMensajeAviso.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensajeAviso.ForeColor = System.Drawing.SystemColors.InfoText
        Me.lblMensajeAviso.Location = New System.Drawing.Point(7, 45)
        Me.lblMensajeAviso.Name = "lblMensajeAviso"
        Me.lblMensajeAviso.Size = New System.Drawing.Size(549, 77)
        Me.lblMensajeAviso.TabIndex = 3
        Me.lblMensajeAviso.Text = "Cuerpo del mensaje"
        '
        'FrmMensajeDeAviso
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 147)
        Me.Controls.Add(Me.pnlAvisoImportante)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmMensajeDeAviso"
        Me.Text = "FrmMensajeDeAviso"
        Me.pnlAvisoImportante.ResumeLayout(False)
        Me.pnlAvisoImportante.PerformLayout()
        CType(Me.picAviso, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlAvisoImportante As Panel
    Friend WithEvents picAviso As PictureBox
    Friend WithEvents lblTitleAviso As Label
    Friend WithEvents lblMensajeAviso As Label
End Class
