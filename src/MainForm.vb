' Ventana de espera que BusyIndicator abre en su propio hilo; los llamados llegan desde el hilo principal.
Partial Public Class MainForm

    Friend Sub Configure(ByVal kind As Byte, ByVal steps As Integer)
        ' tipo 1: barra en movimiento sin final conocido; otro tipo: barra de "steps" pasos
        If kind = 1 Then
            Me.Progreso.Style = ProgressBarStyle.Marquee
        Else
            Me.Progreso.Maximum = steps
        End If
    End Sub

    Friend Sub SetMessage(ByVal text As String)
        Me.BeginInvoke(Sub() Me.lblMensaje.Text = text)
    End Sub

    Friend Sub SetProgress(ByVal value As Integer)
        Me.BeginInvoke(Sub()
                           Me.Progreso.Style = ProgressBarStyle.Continuous
                           Me.Progreso.Value = value
                       End Sub)
    End Sub

    Friend Sub CloseProgress()
        Me.SetProgress(Me.Progreso.Maximum)
    End Sub
End Class
