<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ComboBoxFinder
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        cbx = New ComboBox()
        txt = New TextBox()
        SuspendLayout()
        ' 
        ' cbx
        ' 
        cbx.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        cbx.FormattingEnabled = True
        cbx.Location = New Point(1, 1)
        cbx.Name = "cbx"
        cbx.Size = New Size(249, 21)
        cbx.TabIndex = 0
        ' 
        ' txt
        ' 
        txt.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txt.Location = New Point(1, 1)
        txt.Name = "txt"
        txt.Size = New Size(232, 20)
        txt.TabIndex = 1
        ' 
        ' ComboBoxFinder
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(txt)
        Controls.Add(cbx)
        Name = "ComboBoxFinder"
        Size = New Size(251, 23)
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
