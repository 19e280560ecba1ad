Imports System.IO.Compression
Imports System.Reflection
Imports InstalarClave40Est

Public Class TrabajosTests

    ''' <summary>
    ''' Folder under the system temp path where the downloaded installer is written. The tests join
    ''' file names with "/", and VentanaTests deletes the folder to check that opening the window
    ''' creates it again.
    ''' </summary>
    Friend Shared ReadOnly Temporal As String = IO.Path.GetTempPath() & "YSICCLAVE40EST"
    ''' <summary>
    ''' The same Instalador.exe from the test output folder that ServidorSustituto hands to the stub
    ''' server, so downloaded bytes can be compared with it.
    ''' </summary>
    Private Shared ReadOnly Instalador As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Instalador.exe")

    ''' <summary>
    ''' Calls a non-public instance method of the form by name through reflection and returns its
    ''' result boxed. A wrong name makes GetMethod return Nothing and the Invoke call throw.
    ''' </summary>
    Private Shared Function Llamar(ByVal f As frmPrincipal, ByVal nombre As String, ByVal ParamArray args() As Object) As Object
        Return GetType(frmPrincipal).GetMethod(nombre, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, args)
    End Function

    <Fact>
    Public Sub ElServicioDeDatosSaleDeUrlTxtODelLocalizador()
        Dim urlTxt As String = IO.Path.Combine(InstalarClave40Est.My.MyProject.Application.Info.DirectoryPath, "url.txt")
        ' Only the first line should matter: the expected URL is that line with pass_bd_std.php
        ' appended. The file is deleted in Finally so the second half must fall back to the
        ' locator.
        IO.File.WriteAllLines(urlTxt, {"http://localhost:8073/datos/", "http://localhost:8074/"})
        Try
            Assert.True(ClientHelpers.TryConfigureServer())
            Assert.Equal("http://localhost:8073/datos/pass_bd_std.php", ClientHelpers.OperationsClient.Url)
        Finally
            IO.File.Delete(urlTxt)
        End Try
        Using New ServidorSustituto("si", "1")
            Assert.True(ClientHelpers.TryConfigureServer())
            Assert.Equal("http://localhost:8072/pass_bd_std.php", ClientHelpers.OperationsClient.Url)
        End Using
    End Sub

    <Fact>
    Public Sub ElPermisoDaLaClaveDelEnlaceYNotFoundDaFalse()
        Using f As frmPrincipal = VentanaTests.CrearVentana()
            Using New ServidorSustituto("si", "1")
                ' With permission "si", the stub answers group 2 with "1|user|machine|key", and
                ' that key must end up in the LinkDescarga field.
                Assert.True(Llamar(f, "ValidarPermisoDescargas"))
                Assert.NotEmpty(GetType(frmPrincipal).GetField("LinkDescarga", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
            End Using
            Using New ServidorSustituto("desconocido", "1")
                ' An unknown permission matches no Case in the stub's Operacion and falls through
                ' to NOT_FOUND, which must give False.
                Assert.False(Llamar(f, "ValidarPermisoDescargas"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ElPaqueteSeDescargaSeDescomprimeYSeEjecuta()
        Using f As frmPrincipal = VentanaTests.CrearVentana(), servidor As New ServidorSustituto("si", "1")
            Assert.True(Llamar(f, "ValidarPermisoDescargas"))
            Assert.True(Llamar(f, "DescargarArchivoInstalador"))
            ClientHelpers.HideBusy()
            ' Type "1" makes the stub send gzip, so an equal file here shows the download was
            ' decompressed. It is named Instalador because the stub's record carries the installer
            ' name without extension.
            Assert.Equal(IO.File.ReadAllBytes(Instalador), IO.File.ReadAllBytes(Temporal & "/Instalador"))
            Assert.False(IO.File.Exists(Temporal & "/Instalador.exe"))
            Assert.True(f.Progreso.Maximum > 0)
            Assert.Equal(f.Progreso.Maximum, f.Progreso.Value)
            ' A key other than the one handed out makes the stub's Descarga return Nothing and
            ' answer 404, which DownloadFile must report in its text.
            Assert.Contains("404", f.DownloadFile("otra", Temporal & "/rechazado.exe"))
        End Using
    End Sub

    <Fact>
    Public Sub SoloSeAceptaUnArchivoDentroDeLaCarpetaTemporal()
        Using f As frmPrincipal = VentanaTests.CrearVentana()
            Assert.True(Llamar(f, "EstaDentroDeDirectorioTemporal", Temporal & "/Instalador"))
            ' Temporal/../Instalador resolves to the temp folder itself, outside Temporal, so it
            ' must be refused.
            Assert.False(Llamar(f, "EstaDentroDeDirectorioTemporal", Temporal & "/../Instalador"))
        End Using
    End Sub

    <Fact>
    Public Sub ElTipoUnoSeDescomprimeYOtroSeCopia()
        Dim original() As Byte = IO.File.ReadAllBytes(Instalador)
        Dim comprimido As New IO.MemoryStream()
        Using gzip As New GZipStream(comprimido, CompressionMode.Compress)
            gzip.Write(original, 0, original.Length)
        End Using
        Using f As frmPrincipal = VentanaTests.CrearVentana()
            IO.File.WriteAllBytes(Temporal & "/prueba.exe", comprimido.ToArray())
            ' The length passed is the uncompressed size. Type 1 must gunzip prueba.exe into
            ' prueba, type 0 must copy it byte for byte, and both must remove the .exe.
            Llamar(f, "EliminarBytesArchivo", Temporal & "/prueba", CLng(original.Length), CByte(1))
            Assert.Equal(original, IO.File.ReadAllBytes(Temporal & "/prueba"))
            Assert.False(IO.File.Exists(Temporal & "/prueba.exe"))

            IO.File.WriteAllBytes(Temporal & "/prueba.exe", comprimido.ToArray())
            Llamar(f, "EliminarBytesArchivo", Temporal & "/prueba", CLng(original.Length), CByte(0))
            Assert.Equal(comprimido.ToArray(), IO.File.ReadAllBytes(Temporal & "/prueba"))
            Assert.False(IO.File.Exists(Temporal & "/prueba.exe"))
        End Using
    End Sub

    <Fact>
    Public Sub ElTextoCodificadoVuelveIgualYLoQueNoEstaEnLaTablaSeDescarta()
        ' The sample covers the "|" and "****" separators, accented letters, digits and
        ' punctuation, and must survive a round trip unchanged.
        Dim texto As String = "1|Archivo instalador|\Clave40 ñÑ áéíóú ÁÉÍÓÚ üÜ****NOT_FOUND-:/.0123456789 xyzXYZ"
        Assert.Equal(texto, ClientHelpers.DecodeText(ClientHelpers.EncodeText(texto)))
        ' "€" is outside the code table, so it is dropped rather than kept or replaced.
        Assert.Equal("ab", ClientHelpers.DecodeText(ClientHelpers.EncodeText("a€b")))
    End Sub
End Class
