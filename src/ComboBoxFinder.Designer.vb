<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ComboBoxFinder
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.cbx = New System.Windows.Forms.ComboBox()
        Me.txt = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'cbx
        '
        Me.cbx.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbx.FormattingEnabled = True
        Me.cbx.Location = New System.Drawing.Point(1, 1)
        Me.cbx.Name = "cbx"
        Me.cbx.Size = New System.Drawing.Size(249, 21)
        Me.cbx.TabIndex = 0
        '
        'txt
        '
        Me.txt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt.Location = New System.Drawing.Point(1, 1)
        Me.txt.Name = "txt"
        Me.txt.Size = New System.Drawing.Size(232, 20)
        Me.txt.TabIndex = 1
        '
        'ComboBoxFinder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txt)
        Me.Controls.Add(Me.cbx)
        Me.Name = "ComboBoxFinder"
        Me.Size = New System.Drawing.Size(251, 23)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbx As System.Windows.Forms.ComboBox
    Friend WithEvents txt As System.Windows.Forms.TextBox

End Class
