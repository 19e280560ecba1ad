Imports System.Reflection
Imports InstalarClave40Est

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class VentanaTests

    ' El formulario principal tal como lo crea My.MyApplication.
    Friend Shared Function CrearVentana() As frmPrincipal
        ' Builds the form the way the application does: OnCreateMainForm is protected and sets the
        ' protected MainForm property, so both are reached by reflection.
        Dim app As New InstalarClave40Est.My.MyApplication()
        app.GetType().GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Dim f As frmPrincipal = CType(app.GetType().GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app), frmPrincipal)
        ' Show plus DoEvents lets the Load handlers run before the tests look at images or the
        ' temp folder.
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Pumps messages every 10 ms until the condition holds or 10 seconds pass. A timeout returns
    ''' silently, so callers assert afterwards.
    ''' </summary>
    Friend Shared Sub Esperar(ByVal condicion As Func(Of Boolean))
        Dim limite As Date = Now.AddSeconds(10)
        While Not condicion() AndAlso Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    <Fact>
    Public Sub LaVentanaAbreConSusImagenesYCreaLaCarpetaTemporal()
        ' Deleting the folder first makes the later Exists check prove that opening the window
        ' creates it.
        If IO.Directory.Exists(TrabajosTests.Temporal) Then
            IO.Directory.Delete(TrabajosTests.Temporal, True)
        End If
        Using f As frmPrincipal = CrearVentana()
            Assert.Equal("Actualización", f.Text)
            Assert.NotNull(f.Panel1.BackgroundImage)
            Assert.NotNull(f.PictureBox1.Image)
            Assert.NotNull(f.Icon)
            Assert.Equal("Descargar e Instalar Clave 40", f.cmdDescargar.Text)
            Assert.Equal("Actualización", ClientHelpers.MessageTitle)
            Assert.True(IO.Directory.Exists(TrabajosTests.Temporal))

            ' OnMouseEnter is protected, so it is invoked directly to raise the hover handlers
            ' without a real mouse.
            Dim evento As MethodInfo = GetType(Control).GetMethod("OnMouseEnter", BindingFlags.Instance Or BindingFlags.NonPublic)
            evento.Invoke(f.cmdDescargar, New Object() {EventArgs.Empty})
            Assert.Equal(Color.Gray, f.cmdDescargar.BackColor)
            Assert.Equal(Color.White, f.cmdDescargar.ForeColor)
            evento = GetType(Control).GetMethod("OnMouseLeave", BindingFlags.Instance Or BindingFlags.NonPublic)
            evento.Invoke(f.cmdDescargar, New Object() {EventArgs.Empty})
            Assert.Equal(Color.White, f.cmdDescargar.BackColor)
            Assert.Equal(Color.Black, f.cmdDescargar.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub LaVentanaDeEsperaMuestraElTextoYSeCierra()
        Using f As frmPrincipal = CrearVentana()
            Assert.True(ClientHelpers.ShowBusy(f, 1, 0))
            ' Single throws unless exactly one busy window is open, which also checks that
            ' ShowBusy opened one.
            Dim espera As MainForm = Application.OpenForms.OfType(Of MainForm)().Single()
            ClientHelpers.UpdateBusyText("Descargando Instalador...")
            ' SetMessage posts the change with BeginInvoke to the busy window's own thread, so the
            ' label changes later and must be polled.
            Esperar(Function() espera.lblMensaje.Text = "Descargando Instalador...")
            Assert.Equal("Descargando Instalador...", espera.lblMensaje.Text)
            ClientHelpers.UpdateBusyProgress(40)
            ' SetProgress also switches the bar from marquee to continuous before setting the
            ' value.
            Esperar(Function() espera.Progreso.Value = 40)
            Assert.Equal(40, espera.Progreso.Value)
            ClientHelpers.MarkBusyComplete()
            Esperar(Function() espera.Progreso.Value = espera.Progreso.Maximum)
            Assert.Equal(espera.Progreso.Maximum, espera.Progreso.Value)
            ClientHelpers.HideBusy()
            ' The busy window closes on its own thread, so disposal is awaited instead of checked
            ' at once.
            Esperar(Function() espera.IsDisposed)
            Assert.True(espera.IsDisposed)
            ' Sin ventana de espera, el avance y el cierre de la barra no hacen nada.
            ClientHelpers.UpdateBusyProgress(1)
            ClientHelpers.MarkBusyComplete()
        End Using
    End Sub
End Class
