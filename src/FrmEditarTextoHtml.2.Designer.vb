<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEditarTextoHtml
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.txtEditorTexto = New System.Windows.Forms.TextBox()
        Me.pbxInfoFormatoTexto = New System.Windows.Forms.PictureBox()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.ttpInfo = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel1.SuspendLayout()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        CType(Me.pbxInfoFormatoTexto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'spcPrincipal
        '
        Me.spcPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrincipal.IsSplitterFixed = True
        Me.spcPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.spcPrincipal.Name = "spcPrincipal"
        Me.spcPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPrincipal.Panel1
        '
        Me.spcPrincipal.Panel1.Controls.Add(Me.txtEditorTexto)
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.pbxInfoFormatoTexto)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnCancelar)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnAceptar)
        Me.spcPrincipal.Size = New System.Drawing.Size(336, 450)
        Me.spcPrincipal.SplitterDistance = 402
        Me.spcPrincipal.TabIndex = 0
        '
        'txtEditorTexto
        '
        Me.txtEditorTexto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEditorTexto.Location = New System.Drawing.Point(0, 0)
        Me.txtEditorTexto.Multiline = True
        Me.txtEditorTexto.Name = "txtEditorTexto"
        Me.txtEditorTexto.Size = New System.Drawing.Size(336, 402)
        Me.txtEditorTexto.TabIndex = 0
        '
        'pbxInfoFormatoTexto
        '
        Me.pbxInfoFormatoTexto.Location = New System.Drawing.Point(12, 10)
        Me.pbxInfoFormatoTexto.Name = "pbxInfoFormatoTexto"
        Me.pbxInfoFormatoTexto.Size = New System.Drawing.Size(23, 23)
        Me.pbxInfoFormatoTexto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxInfoFormatoTexto.TabIndex = 2
        Me.pbxInfoFormatoTexto.TabStop = False
        Me.ttpInfo.SetToolTip(Me.pbxInfoFormatoTexto, "Seleciona el texto para cambiar su formato o puedes hacerlo con clic derecho y lue" &
        "go seleccionar una opción:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Font (Fuente)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Paragraph (Parrafo)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Insertar Tabla")
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Image = My.Resources.Resources.cross
        Me.btnCancelar.Location = New System.Drawing.Point(245, 6)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(79, 32)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Image = My.Resources.Resources.tilde_negra
        Me.btnAceptar.Location = New System.Drawing.Point(164, 6)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 32)
        Me.btnAceptar.TabIndex = 0
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'ttpInfo
        '
        Me.ttpInfo.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ttpInfo.ToolTipTitle = "Modificar Formato  del Texto"
        '
        'FrmEditarTextoHtml
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 450)
        Me.Controls.Add(Me.spcPrincipal)
        Me.Name = "FrmEditarTextoHtml"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ediitor Texto  HTML"
        Me.ttpInfo.SetToolTip(Me, "Seleciona el texto para cambiar su formato o puedes hacerlo con clic derecho y lue" &
        "go seleccionar una opción  ""Font"", ""Paragraph""...")
        Me.spcPrincipal.Panel1.ResumeLayout(False)
        Me.spcPrincipal.Panel1.PerformLayout()
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        CType(Me.pbxInfoFormatoTexto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
