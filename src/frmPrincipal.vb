Imports System.Net
Imports System.IO
Partial Public Class frmPrincipal
    Dim LinkDescarga As String = String.Empty
    Dim DirectorioTemporal As String = String.Empty


    ''' <summary>
    ''' Hover feedback for the download button: entering the button calls
    ''' ClientHelpers.SetButtonState with True, and leaving it calls the same method with False.
    ''' </summary>
    Private Sub cmdDescargar_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDescargar.MouseEnter
        ClientHelpers.SetButtonState(sender, True)
    End Sub

    Private Sub cmdDescargar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDescargar.MouseLeave
        ClientHelpers.SetButtonState(sender, False)
    End Sub
    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form caption is handed to ClientHelpers.MessageTitle before any message can be
        ' shown. The working folder is then created under the user's temp path, and
        ' CreateDirectory does nothing if the folder already exists.
        ClientHelpers.MessageTitle = Me.Text
        DirectorioTemporal = IO.Path.GetTempPath() & "\YSICCLAVE40EST"
        IO.Directory.CreateDirectory(DirectorioTemporal)
    End Sub


    Private Sub cmdDescargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDescargar.Click
        ' The form stays disabled for the whole run because DownloadFile pumps the message loop
        ' with DoEvents, and a second click could otherwise start a second download. Each failure
        ' branch re-enables the form and shows the buttons again.
        Me.Enabled = False
        Me.pnlBotones.Hide()
        ClientHelpers.ShowBusy(Me, 1, 0)
        If Me.ValidarPermisoDescargas Then
            If Me.DescargarArchivoInstalador() Then
                ClientHelpers.HideBusy()
                ' On success the buttons are shown again, and the End statement that follows then
                ' terminates the application, leaving the launched installer running.
                Me.pnlBotones.Show()
                End
            Else
                ClientHelpers.HideBusy()
                Me.Enabled = True
                Me.pnlBotones.Show()
            End If
        Else
            ClientHelpers.HideBusy()
            Me.Enabled = True
            Me.pnlBotones.Show()
        End If
    End Sub
    Private Function ValidarPermisoDescargas() As Boolean
        ' TryConfigureServer is called but its outcome is not checked; the decision rests only on
        ' the server reply parsed by AnalizarResultadoPermisos.
        ClientHelpers.TryConfigureServer()
        If Me.AnalizarResultadoPermisos() Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function AnalizarResultadoPermisos() As Boolean
        Dim aTmp() As String
        ' The reply to operation 2 is either a sentinel ("NOT_FOUND" or "0" fail silently,
        ' "NOT_AUTHORIZED" fails with a message) or a pipe-delimited record.
        Dim Respuesta As String = ClientHelpers.ExecuteOperation(2, String.Empty)
        If Respuesta = "NOT_FOUND" OrElse Respuesta = "0" Then
            Return False
        ElseIf Respuesta = "NOT_AUTHORIZED" Then
            ClientHelpers.ShowMessage("No tiene autorización para descargar actualizaciones", MsgBoxStyle.Information)
            Return False
        End If
        ' The record needs at least four pipe fields; the fourth (index 3) becomes LinkDescarga.
        ' DownloadFile later sends it as ClaveImagen, so this method must succeed before any
        ' download.
        aTmp = Split(Respuesta, "|")
        Me.LinkDescarga = aTmp(3)
        Return True
    End Function
    Private Function DescargarArchivoInstalador() As Boolean
        Dim strRespuesta As String
        Dim strClave As String
        Dim aTmp() As String
        Dim strArchivo As String
        Dim intTipoReemplazo As Byte
        Dim lngNumeroBytes As Long


        ClientHelpers.UpdateBusyText("Buscando Actualización...")
        strRespuesta = ClientHelpers.ExecuteOperation(3, "PaqueteClave40Est3")
        If strRespuesta = "NOT_FOUND" OrElse strRespuesta = "0" Then
            Return False
        ElseIf strRespuesta = "NOT_AUTHORIZED" Then
            ClientHelpers.ShowMessage("No tiene autorización para descargar actualizaciones", MsgBoxStyle.Information)
            Return False
        End If

        ' Analizar la respuesta

        strArchivo = String.Empty
        strClave = String.Empty
        intTipoReemplazo = 0
        lngNumeroBytes = 0
        ' The reply is split into records on "****", and each record is split into pipe fields.
        ' The first record whose second field contains "archivo" (case-insensitive) supplies the
        ' values. For example, "x|Archivo|a|b|K1|\setup|1|5000" gives key K1, path temp folder &
        ' "\setup", type 1 and 5000 bytes.
        aTmp = Split(strRespuesta, "****")
        For Each strTmp As String In aTmp
            If strTmp.Length > 0 Then
                Dim str() As String
                str = Split(strTmp, "|")
                If str(1).ToLower.Contains("archivo") Then
                    strClave = str(4)
                    strArchivo = Me.DirectorioTemporal & str(5)
                    intTipoReemplazo = CByte(str(6))
                    lngNumeroBytes = CLng(str(7))
                    Exit For
                End If
            End If
        Next

        ' The path is empty when no record matched. The second check rejects a server-supplied
        ' name that resolves outside the temp folder.
        If strArchivo.Length = 0 OrElse Not Me.EstaDentroDeDirectorioTemporal(strArchivo) Then
            ClientHelpers.ShowMessage("Ocurrió un error al recuperar la Actualización", MsgBoxStyle.Information)
            Return False
        End If
        ' Descargar archivo
        ClientHelpers.UpdateBusyText("Descargando Instalador...")
        ' The busy indicator is hidden during the transfer so the form's Progreso bar can show
        ' progress. It is shown again at 115 once the transfer has succeeded.
        ClientHelpers.HideBusy()
        ' The download is saved with an extra ".exe" extension, and EliminarBytesArchivo later
        ' turns it into the bare path. An empty return means success; any other text is the
        ' exception message.
        strRespuesta = Me.DownloadFile(strClave, strArchivo & ".exe")
        If strRespuesta.Length > 0 Then
            ClientHelpers.ShowMessage(strRespuesta, MsgBoxStyle.Information)
            Return False
        Else
            ClientHelpers.ShowBusy(Me, 1, 0)
        End If

        ClientHelpers.UpdateBusyText("Validando Hash...")
        Me.EliminarBytesArchivo(strArchivo, lngNumeroBytes, intTipoReemplazo)

        ' iniciar instalacion
        System.Threading.Thread.Sleep(2000)
        ' The file started here is the bare path that EliminarBytesArchivo wrote, not the
        ' downloaded ".exe".
        ClientHelpers.LaunchProcess(strArchivo, String.Empty)
        Return True
    End Function
    Friend Function DownloadFile(ByVal ClaveServer As String, ByVal NombreArchivo As String) As String
        Dim Link As String
        Dim iStream As FileStream = Nothing
        Dim oStream As Stream = Nothing
        Dim buffer() As Byte
        Dim intTamañoBuffer As Integer
        Dim lngBytesLeidos As Integer
        Dim webReq As HttpWebRequest
        Dim webResponse As HttpWebResponse = Nothing
        Dim lenTmp As Integer
        Dim dtmTime As DateTime


        ' The request URL is built by plain concatenation of the image key from the permission
        ' reply and the server key from the update record.
        Link = "http://servidor.example:8072/Servidor.asmx/Descargas?ClaveImagen=" & Me.LinkDescarga & "&ClaveServer="
        Link &= ClaveServer

        ' proceso para descargar el archivo
        Try
            webReq = HttpWebRequest.Create(New Uri(Link))
            webResponse = webReq.GetResponse
            webReq.KeepAlive = False
            intTamañoBuffer = (10 * 4096)
            ReDim buffer(intTamañoBuffer)
            Me.Progreso.Value = 0
            ' The bar counts 40960-byte chunks. For example, a ContentLength of 100000 gives
            ' CInt(2.44) = 2 steps.
            Me.Progreso.Maximum = CInt(webResponse.ContentLength / intTamañoBuffer)
            iStream = New FileStream(NombreArchivo, FileMode.Create, FileAccess.Write, FileShare.None)
            oStream = webResponse.GetResponseStream()

            lngBytesLeidos = 0
            lenTmp = oStream.Read(buffer, 0, intTamañoBuffer)
            lngBytesLeidos = lngBytesLeidos + lenTmp
            While lenTmp <> 0
                ' Each Read can return fewer than 40960 bytes, so the position is derived from the
                ' running byte total and clamped to Maximum.
                Me.Progreso.Value = Math.Min(CInt(lngBytesLeidos / intTamañoBuffer), Me.Progreso.Maximum)
                iStream.Write(buffer, 0, lenTmp)
                ' Between chunks the loop spins for about 10 ms calling DoEvents, which keeps the
                ' window responsive and repaints the bar. This adds at least 10 ms per chunk.
                dtmTime = Now.AddMilliseconds(10)
                Do While dtmTime > Now
                    Application.DoEvents()
                Loop
                lenTmp = oStream.Read(buffer, 0, intTamañoBuffer)
                lngBytesLeidos = lngBytesLeidos + lenTmp
            End While
            iStream.Close()
            oStream.Close()
            iStream.Dispose()
            oStream.Dispose()
            Me.Progreso.Value = Me.Progreso.Maximum
            Return String.Empty
        Catch ex As Exception
            ' The streams may still be Nothing if the failure came before they were opened, so
            ' cleanup errors are swallowed and the original message is returned instead.
            Try
                If webResponse IsNot Nothing Then
                    webResponse.Close()
                End If
                iStream.Close()
                oStream.Close()
                iStream.Dispose()
                oStream.Dispose()
            Catch
            End Try
            Return ex.Message
        End Try
    End Function
    Private Function EstaDentroDeDirectorioTemporal(ByVal Archivo As String) As Boolean
        Dim strBase As String
        Dim strRuta As String
        Try
            ' GetFullPath resolves ".." segments, so a name such as "\..\x" ends up outside the
            ' base and fails the prefix test. Invalid path characters throw, and the method then
            ' returns False.
            strBase = IO.Path.GetFullPath(Me.DirectorioTemporal)
            strRuta = IO.Path.GetFullPath(Archivo)
        Catch ex As Exception
            Return False
        End Try
        Return strRuta.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function
    Private Sub EliminarBytesArchivo(ByVal Archivo As String, ByVal NumeroBytes As Long, ByVal TipoReemplazo As Byte)
        Dim Buffer() As Byte
        ' For type 1, the downloaded bytes are passed through ClientHelpers.Decompress with the
        ' byte count from the server record. Any other type copies the file unchanged, overwriting
        ' an existing file, and in both cases the ".exe" download is deleted afterwards.
        If TipoReemplazo = 1 Then
            Buffer = System.IO.File.ReadAllBytes(Archivo & ".exe")
            Buffer = ClientHelpers.Decompress(Buffer, NumeroBytes)
            System.IO.File.WriteAllBytes(Archivo, Buffer)
        Else
            System.IO.File.Copy(Archivo & ".exe", Archivo, True)
        End If
        System.IO.File.Delete(Archivo & ".exe")
    End Sub
End Class
