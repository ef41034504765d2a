' Shows a small borderless, always-on-top window with a progress bar and a percentage label under
' it, kept in the instance fields across calls. Callers open it with a maximum, advance it step by
' step, and close it when done. Each update pumps messages so the window repaints during long
' work, and while visible it can be sent behind or raised above other windows.
Option Explicit On
Option Strict On

Public Class ClsLayout
    Private FrmPB As New System.Windows.Forms.Form
    Private Pro As New System.Windows.Forms.ProgressBar
    Private lbl As New System.Windows.Forms.Label

    ''' <summary>
    ''' Builds the window around the given bar and label: the bar sits at 12,12 and is 261 by 23,
    ''' and the label sits under it with the same width and left edge.
    ''' </summary>
    Private Shared Function FormularioProgreso(ByRef Progress As System.Windows.Forms.ProgressBar, ByRef Etiqueta As System.Windows.Forms.Label) As System.Windows.Forms.Form
        Dim oForm As New System.Windows.Forms.Form
        With oForm
            .TopMost = True
            .Controls.Add(Etiqueta)
            .Controls.Add(Progress)
            '
            'ProgressBar
            '
            Progress.Location = New System.Drawing.Point(12, 12)
            Progress.Size = New System.Drawing.Size(261, 23)
            Progress.TabIndex = 0
            Progress.Visible = True
            '
            'Label
            '
            Etiqueta.AutoSize = False
            Etiqueta.AutoEllipsis = True
            Etiqueta.Width = Progress.Width
            Etiqueta.Left = Progress.Left
            ' The bar's bottom is at 35, and with the default margin of 3 the label's top lands at
            ' 38.
            Etiqueta.Top = Progress.Bottom + Etiqueta.Margin.Top
            Etiqueta.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Etiqueta.Name = "Label"
            Etiqueta.TabIndex = 1
            Etiqueta.Visible = True
            '
            'Form
            '
            .AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            .AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            .ClientSize = New System.Drawing.Size(285, 57)
            .ControlBox = False
            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            .MaximizeBox = False
            .MinimizeBox = False
            .ShowIcon = False
            .ShowInTaskbar = False
            .StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            .ResumeLayout(False)
            .PerformLayout()
        End With

        Return oForm

    End Function

    Public Sub AbrirBarraProgreso(ByVal max As Integer, Optional ByVal textoAMostrar As String = "", Optional ByVal estilo As System.Windows.Forms.ProgressBarStyle = System.Windows.Forms.ProgressBarStyle.Continuous)
        ' The fields start as forms that have never been shown, so the first call, and any call
        ' after closing, rebuilds the bar, label and window; a visible window is reused and only
        ' gets a new text and maximum.
        If FrmPB Is Nothing OrElse Not FrmPB.Visible Then
            'definiciones
            Pro = New System.Windows.Forms.ProgressBar
            lbl = New System.Windows.Forms.Label

            FrmPB = FuncUtiles.FormularioProgreso(Pro, lbl)
            Pro.Value = 0
        End If

        If textoAMostrar.Length > 0 Then lbl.Text = textoAMostrar
        Pro.Maximum = max
        ' Blocks has the value 0, so passing it leaves the current style unchanged.
        If estilo <> 0 Then Pro.Style = estilo
        If Not FrmPB.Visible Then FrmPB.Show()
        ' Lets pending messages run so the window paints before the caller resumes its blocking
        ' work.
        System.Windows.Forms.Application.DoEvents()
        FrmPB.Refresh()
    End Sub

    Public Sub CerrarBarraProgreso()
        If Pro IsNot Nothing Then Pro.Value = 0
        ' Closing a shown modeless form disposes it, so the next open finds it not visible and
        ' builds a new one.
        If FrmPB IsNot Nothing Then FrmPB.Close()
    End Sub

    Public Function AvanzarBarraProgreso(Optional ByVal cant As Integer = 1) As Boolean
        If Pro IsNot Nothing Then
            ' Clamps a step that would overshoot: at 95 of 100 a step of 10 becomes 5; once the
            ' bar is at the maximum, any positive step fails the check below and returns False.
            If Pro.Value < Pro.Maximum AndAlso Pro.Value + cant > Pro.Maximum Then cant = Pro.Maximum - Pro.Value
            If Pro.Value + cant <= Pro.Maximum Then
                Pro.Value += cant
                ' At 37 of 150 this gives 3700/150 = 24.67, which rounds to 25%.
                lbl.Text = Math.Round((Pro.Value * 100) / Pro.Maximum).ToString() & "%"
                System.Windows.Forms.Application.DoEvents()
                FrmPB.Refresh()
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub BarraProgresoAlFondo()
        If FrmPB IsNot Nothing AndAlso FrmPB.Visible Then FrmPB.TopMost = False
    End Sub
    Public Sub BarraProgresoAlFrente()
        If FrmPB IsNot Nothing AndAlso FrmPB.Visible Then FrmPB.TopMost = True
    End Sub
End Class
