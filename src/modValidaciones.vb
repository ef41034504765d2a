Imports Telerik.WinControls.UI

''' <summary>
''' A small borderless, always-on-top progress window, one per instance. The work runs on the UI
''' thread, so every update calls DoEvents so the window repaints.
''' </summary>
Public Class ClsLayout

    Private FrmPB As New Form
    Private Pro As New ProgressBar
    Private lbl As New Label

    Private Shared Function FormularioProgreso(ByRef Progress As ProgressBar, ByRef Etiqueta As Label) As Form
        Dim Formulario As New Form() With {.TopMost = True}
        Formulario.Controls.Add(Etiqueta)
        Formulario.Controls.Add(Progress)
        Progress.Location = New Point(12, 12)
        Progress.Size = New Size(261, 23)
        Progress.TabIndex = 0
        Progress.Visible = True

        Etiqueta.AutoSize = False
        Etiqueta.AutoEllipsis = True
        Etiqueta.Width = Progress.Width
        Etiqueta.Left = Progress.Left

        With Formulario
            Etiqueta.Top = Progress.Bottom + Etiqueta.Margin.Top
            Etiqueta.TextAlign = ContentAlignment.MiddleRight
            Etiqueta.Name = "Label"
            Etiqueta.TabIndex = 1
            Etiqueta.Visible = True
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

        Return Formulario
    End Function

    Public Sub AbrirBarraProgreso(max As Integer, Optional textoAMostrar As String = "", Optional estilo As ProgressBarStyle = ProgressBarStyle.Continuous)

        ' A visible window is reused and only its text, maximum and style change. Once closed, new
        ' controls are built and Value restarts at 0.
        If FrmPB Is Nothing OrElse Not FrmPB.Visible Then
            Me.FrmPB = New Form
            Me.Pro = New ProgressBar
            Me.lbl = New Label
            Me.FrmPB = FuncUtiles.FormularioProgreso(Me.Pro, Me.lbl)
            Me.Pro.Value = 0
        End If

        If textoAMostrar.Length > 0 Then lbl.Text = textoAMostrar

        Pro.Maximum = max
        ' Blocks is never applied, so passing Blocks keeps the current style.
        If estilo <> ProgressBarStyle.Blocks Then
            Pro.Style = estilo
        End If

        If Not FrmPB.Visible Then
            FrmPB.Show()
        End If

        ' DoEvents also processes user input, so other handlers can run during a long operation.
        Application.DoEvents()
        FrmPB.Refresh()

    End Sub

    Public Sub CerrarBarraProgreso()

        If Pro IsNot Nothing Then Pro.Value = 0
        If FrmPB IsNot Nothing Then FrmPB.Close()

    End Sub
    Public Function AvanzarBarraProgreso(Optional cant As Integer = 1) As Boolean
        If Pro IsNot Nothing Then
            'controlo que no me pase de la barra y que los saltos sean uniformes
            If Pro.Value < Pro.Maximum AndAlso Pro.Value + cant > Pro.Maximum Then
                cant = Pro.Maximum - Pro.Value
            End If

            If Pro.Value + cant <= Pro.Maximum Then
                Pro.Value += cant
                ' Example: 37 of 120 gives 30.83, shown as "31%".
                lbl.Text = Math.Round((Pro.Value * 100) / Pro.Maximum).ToString & "%"

                Application.DoEvents()
                FrmPB.Refresh()
                Return True
            End If
        End If
        Return False
    End Function
    Public Sub BarraProgresoAlFondo()

        If FrmPB IsNot Nothing AndAlso FrmPB.Visible Then
            FrmPB.TopMost = False
        End If

    End Sub
    Public Sub BarraProgresoAlFrente()

        If FrmPB IsNot Nothing AndAlso FrmPB.Visible Then
            FrmPB.TopMost = True
        End If

    End Sub
End Class

Public Class ImageHelp
    Public Property Imagen As Image
    Public Property Texto As String
End Class
Public Class CustomAutoCompleteSuggestHelper
    Inherits AutoCompleteSuggestHelper

    Public Sub New(owner As RadDropDownListElement)
        MyBase.New(owner)
    End Sub

    Public Overrides Sub ApplyFilterToDropDown(filter As String)
        MyBase.ApplyFilterToDropDown(filter)
        ' Set after the base filtering so matches are ordered shortest text first.
        DropDownList.ListElement.DataLayer.DataView.Comparer = New CustomComparer()
    End Sub
End Class
Public Class CustomComparer
    Implements System.Collections.Generic.IComparer(Of Telerik.WinControls.UI.RadListDataItem)

    ''' <summary>
    ''' Equal lengths return 0, so their relative order is left to the view.
    ''' </summary>
    Public Function Compare(ByVal x As Telerik.WinControls.UI.RadListDataItem, ByVal y As Telerik.WinControls.UI.RadListDataItem) As Integer Implements System.Collections.Generic.IComparer(Of Telerik.WinControls.UI.RadListDataItem).Compare
        ' Si comparamos strings normalmente x.Description < y.Description nos dice si se posiciona en la posicion pasada por parametro
        ' Ahora si se quiere mantener del mas pequeño al mas grande

        Return x.Text.Length.CompareTo(y.Text.Length)
    End Function

End Class
