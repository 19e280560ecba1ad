' Sustituto (stand-in) de los servidores de la universidad en http://*:8072/: el localizador (ServidorActual),
' el servicio de datos (Operacion) y la descarga (Servidor.asmx/Descargas). Codifica con ClientHelpers.
' Uso: Servidor.exe <archivo instalador> [permiso: si | no | otro] [tipo: 1 gzip | otro sin comprimir]
Imports System.IO.Compression
Imports System.Xml

Module Servidor
    Private Const Puerto As Integer = 8072
    Private Const EspacioSoap As String = "http://www.servicios.example/"
    Private Const Paquete As String = "PaqueteClave40Est3"

    Private Instalador As String
    Private Permiso As String = "si"
    Private Tipo As String = "1"
    Private ReadOnly ClaveImagen As String = Guid.NewGuid().ToString("N")
    Private ReadOnly ClaveServer As String = Guid.NewGuid().ToString("N")

    Sub Main(ByVal args() As String)
        Instalador = Path.GetFullPath(args(0))
        If args.Length > 1 Then Permiso = args(1)
        If args.Length > 2 Then Tipo = args(2)
        Dim oyente As New HttpListener()
        oyente.Prefixes.Add("http://*:" & Puerto & "/")
        oyente.Start()
        Console.WriteLine("Servidor sustituto escuchando en http://*:" & Puerto & "/")
        Do
            Dim contexto As HttpListenerContext = oyente.GetContext()
            Try
                Atender(contexto)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                contexto.Response.StatusCode = 500
            End Try
            contexto.Response.Close()
        Loop
    End Sub

    Private Sub Atender(ByVal contexto As HttpListenerContext)
        Dim solicitud As HttpListenerRequest = contexto.Request
        Dim datos() As Byte
        If solicitud.HttpMethod = "GET" Then
            datos = Descarga(solicitud.Url.AbsolutePath, solicitud.QueryString("ClaveImagen"), solicitud.QueryString("ClaveServer"))
            If datos Is Nothing Then
                contexto.Response.StatusCode = 404
                Return
            End If
            contexto.Response.ContentType = "application/octet-stream"
        Else
            Dim soap As New XmlDocument()
            soap.Load(solicitud.InputStream)
            Dim cuerpo As XmlElement = CType(soap.GetElementsByTagName("Body", "http://schemas.xmlsoap.org/soap/envelope/")(0).FirstChild, XmlElement)
            Dim resultado As String
            If cuerpo.LocalName = "ServidorActual" Then
                resultado = "http://localhost:" & Puerto & "/"
            Else
                Dim valor As String = ClientHelpers.DecodeText(Text.Encoding.UTF8.GetString(Convert.FromBase64String(cuerpo("Valor1", EspacioSoap).InnerText)))
                resultado = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(ClientHelpers.EncodeText(Operacion(CInt(cuerpo("Tipo", EspacioSoap).InnerText), valor))))
            End If
            datos = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" &
                cuerpo.LocalName & "Response xmlns=""" & EspacioSoap & """><" & cuerpo.LocalName & "Result>" & resultado & "</" & cuerpo.LocalName & "Result></" &
                cuerpo.LocalName & "Response></soap:Body></soap:Envelope>")
            contexto.Response.ContentType = "text/xml; charset=utf-8"
        End If
        contexto.Response.ContentLength64 = datos.Length
        contexto.Response.OutputStream.Write(datos, 0, datos.Length)
    End Sub

    ' Grupo 2: el permiso de descarga de este equipo; grupo 3: los registros del paquete que tiene.
    Private Function Operacion(ByVal grupo As Integer, ByVal valor As String) As String
        If grupo = 2 Then
            Select Case Permiso
                Case "si"
                    Return "1|" & Environment.UserName & "|" & Environment.MachineName & "|" & ClaveImagen
                Case "no"
                    Return "NOT_AUTHORIZED"
            End Select
        ElseIf grupo = 3 AndAlso valor = Paquete Then
            Return "1|Paquete|" & Paquete & "|" & File.GetLastWriteTime(Instalador).ToString("yyyyMMdd") & "****2|Archivo instalador|" &
                Path.GetFileName(Instalador) & "|" & Paquete & "|" & ClaveServer & "|\" & Path.GetFileNameWithoutExtension(Instalador) & "|" &
                Tipo & "|" & New FileInfo(Instalador).Length
        End If
        Return "NOT_FOUND"
    End Function

    ' El instalador, comprimido con gzip cuando su tipo es 1, solo para las claves que se entregaron.
    Private Function Descarga(ByVal ruta As String, ByVal imagen As String, ByVal server As String) As Byte()
        If ruta <> "/Servidor.asmx/Descargas" OrElse imagen <> ClaveImagen OrElse server <> ClaveServer Then
            Return Nothing
        End If
        Dim archivo() As Byte = File.ReadAllBytes(Instalador)
        If Tipo <> "1" Then
            Return archivo
        End If
        Dim comprimido As New MemoryStream()
        Using gzip As New GZipStream(comprimido, CompressionMode.Compress)
            gzip.Write(archivo, 0, archivo.Length)
        End Using
        Return comprimido.ToArray()
    End Function
End Module
