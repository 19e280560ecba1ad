Imports System.IO
Imports System.IO.Compression

Module ClientHelpers

    ''' <summary>
    ''' Created once by TryConfigureServer and reused by ExecuteOperation, which needs it to have
    ''' been configured first.
    ''' </summary>
    Friend OperationsClient As InstalarClave40Est.operaciones.Operaciones

    Friend ActiveBackColor As Color = Color.Gray
    Friend ActiveForeColor As Color = Color.White
    Friend MessageTitle As String = String.Empty

    Private _clave As Long = 7895423545

    ''' <summary>
    ''' The key is built by writing the number in octal, reading those digits back as a decimal
    ''' value and writing that in hexadecimal, so it holds only hex-digit characters; EncodeText and
    ''' DecodeText both cycle through it.
    ''' </summary>
    Private _cl_desarrollo As String = Hex(Val(Oct(_clave)))

    ''' <summary>
    ''' The object must be a Button, or the cast throws InvalidCastException.
    ''' </summary>
    Friend Sub SetButtonState(ByVal oO As Object, ByVal bFoco As Boolean)
        Dim bT As System.Windows.Forms.Button = CType(oO, Windows.Forms.Button)
        If bFoco Then
            bT.BackColor = ActiveBackColor
            bT.ForeColor = ActiveForeColor
        Else
            bT.BackColor = Color.White
            bT.ForeColor = Color.Black
        End If
        bT = Nothing
    End Sub

    Friend Function TryConfigureServer() As Boolean
        Try
            Dim sRuta As String = String.Empty
            Dim _truta As String = My.Application.Info.DirectoryPath & "\"

            If System.IO.File.Exists(_truta & "url.txt") Then
                Dim _linea() As String = IO.File.ReadAllLines(_truta & "url.txt")
                ' Only the first line of url.txt is used as the base address; an empty file throws
                ' here and the method returns False.
                sRuta = _linea(0) & "pass_bd_std.php"
            Else
                ' Without url.txt, the base address is requested from a web service instead.
                Dim passES As New InstalarClave40Est.ServidorActual.Service
                passES.Url = "http://www.university.example/TerminosDeServicio/tos.asmx"
                sRuta = passES.ServidorActual("https://dia.university.example/wsdl/pass_bd_std.php") & "pass_bd_std.php"
                passES.Dispose()
            End If

            If OperationsClient Is Nothing Then
                OperationsClient = New InstalarClave40Est.operaciones.Operaciones
            End If
            OperationsClient.Url = sRuta

        Catch err As Exception
            ' Any failure is shown to the user, and the client keeps its previous Url.
            Call ShowMessage(err.Message, MsgBoxStyle.Information)
            Return False
        End Try
        Return True
    End Function

    '' CLAVES SERVICIO DE DATOS
    Friend Function ExecuteOperation(ClaveGrupo As Byte, Texto As String) As String
        Try
            ''SE CODIFICA EN BASE 64
            Texto = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(EncodeText(Texto)))
            Dim _devuelve_clave As String = OperationsClient.Operacion("https://dia.university.example/wsdl/pass_bd_std.php", ClaveGrupo, Texto)
            _devuelve_clave = DecodeText(System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(_devuelve_clave)))
            Return _devuelve_clave
        Catch err As Exception
            Call ShowMessage("Error al establecer congruencia con el servidor", MsgBoxStyle.Information)
        End Try
        ' "0" is returned after any failure, so callers cannot tell it apart from a reply that
        ' decodes to "0".
        Return "0"
    End Function

    ''' <summary>
    ''' Reads the input from its last character to its first, which undoes the reversal made by
    ''' EncodeText so key positions line up again.
    ''' </summary>
    Friend Function DecodeText(ByVal Texto As String) As String
        Dim re_texto As String = String.Empty
        Dim n_long As Integer = Texto.Length - 1
        Dim KeyPosition As Integer = 0
        While n_long >= 0
            Dim _asc As Integer = Asc(Texto.Chars(n_long))
            ''REEMPLAZANDO CARACTERES NO PERMITIDOS EN JAVA
            If _asc = 255 Then
                _asc = 32
            End If
            If _asc = 254 Then
                _asc = 0
            End If
            If _asc = 253 Then
                _asc = 92
            End If
            If _asc = 252 Then
                _asc = 39
            End If
            Dim in_t2 As Integer = Asc(_cl_desarrollo.Chars(KeyPosition))
            Dim _xor As Integer = in_t2 Xor _asc
            ' Results outside 1 to 113 match no alphabet position and are dropped.
            If _xor > 0 And _xor <= 113 Then
                re_texto += "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789 |*\._-:/áéíóúÁÉÍÓÚñÑüÜ,;!¡?¿()[]{}<>=+&%$#@'~^°ªºç".Chars(_xor - 1)
            End If
            n_long -= 1
            KeyPosition += 1
            If KeyPosition > _cl_desarrollo.Length - 1 Then
                KeyPosition = 0
            End If
        End While
        Return re_texto
    End Function

    ''' <summary>
    ''' Each character becomes its 1-based position in the alphabet, XORed with the cycling key
    ''' character; for example, position 5 with a key code of 37 gives 32, which is stored as
    ''' Chr(255), and DecodeText maps it back to 32, XORs with 37 to get 5 and returns "E".
    ''' </summary>
    Friend Function EncodeText(ByVal Texto As String) As String
        Dim in_t1, n_long As Integer
        n_long = 0
        Dim KeyPosition As Integer = 0
        Dim re_texto As String = String.Empty
        Texto = Texto.Replace("<PADDING_CHARACTER>", String.Empty)
        While n_long < Texto.Length
            in_t1 = 0
            While in_t1 = 0
                in_t1 = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789 |*\._-:/áéíóúÁÉÍÓÚñÑüÜ,;!¡?¿()[]{}<>=+&%$#@'~^°ªºç", Texto.Chars(n_long), CompareMethod.Binary)
                ' A character not in the alphabet is cut out and the next one is tried at the same
                ' index.
                If in_t1 = 0 Then
                    Texto = Texto.Substring(0, n_long) + Mid(Texto, n_long + 2)
                End If
                ' If cutting leaves nothing at this index, whatever has been built so far is
                ' returned.
                If Texto.Length = 0 Or n_long >= Texto.Length Then
                    Return re_texto
                End If
            End While
            Dim _c_l As Integer = Asc(_cl_desarrollo.Chars(KeyPosition))
            Dim _xor As Integer = in_t1 Xor _c_l
            If _xor = 254 Then
                Stop
            End If
            If _xor = 253 Then
                Stop
            End If
            If _xor = 252 Then
                Stop
            End If
            If _xor = 32 Then
                _xor = 255
            End If
            If _xor = 0 Then
                _xor = 254
            End If
            If _xor = 92 Then
                _xor = 253
            End If
            If _xor = 39 Then
                _xor = 252
            End If
            ' Prepending reverses the output, which DecodeText undoes by reading from the end.
            re_texto = Chr(_xor) + re_texto
            n_long += 1
            KeyPosition += 1
            If KeyPosition > _cl_desarrollo.Length - 1 Then
                KeyPosition = 0
            End If
        End While
        Return re_texto

    End Function

    Friend Function ShowMessage(ByVal Texto As String, ByVal ty As MsgBoxStyle) As MsgBoxResult
        ' The busy dialog is finished first so it does not stay over the message box.
        HideBusy()
        Return MsgBox(Texto, ty, MessageTitle)
    End Function

    Friend Sub LaunchProcess(ByVal _appOP As String, ByVal _cadenaArg As String)
        Dim proceso As New Process()
        Dim datosInicio As ProcessStartInfo = proceso.StartInfo
        datosInicio.FileName = _appOP
        ' Callers write | where a double quote is needed in the arguments.
        datosInicio.Arguments = _cadenaArg.Replace("|"c, Chr(34))
        datosInicio.UseShellExecute = True
        datosInicio = Nothing
        proceso.Start()
    End Sub

    '' SE EXTRAE EN MEMORIA EL CONTENIDO DE LA ESTRUCTURA COMPRIMIDA GZIP
    Friend Function Decompress(data() As Byte, lg As Long) As Byte()
        Dim ms As New MemoryStream(data)
        ' VB array bounds are upper bounds, so an lg of 1000 gives CInt(1100) and a buffer of 1101
        ' bytes.
        Dim buf As Byte() = New Byte(CInt(lg * 1.1)) {}
        Using stream As GZipStream = New GZipStream(ms, CompressionMode.Decompress)
            Dim cont As Integer = stream.Read(buf, 0, buf.Length)
            Dim leidos As Integer = cont
            While leidos > 0
                ' Reading stops when Read returns 0, which also happens once the buffer is full
                ' and the requested count is 0.
                leidos = stream.Read(buf, cont, buf.Length - cont)
                cont += leidos
            End While
            ' Trims the buffer to the bytes actually read; a count of 0 gives an empty array.
            ReDim Preserve buf(cont - 1)
            stream.Close()
        End Using
        ms.Close()
        Return buf
    End Function

    Private _msgespera As BusyIndicator

    ''' <summary>
    ''' Only one indicator exists at a time; a second call returns False and leaves the first one
    ''' showing.
    ''' </summary>
    Friend Function ShowBusy(ByVal _f As System.Windows.Forms.Form, ByVal _kind As Byte, ByVal _steps As Integer) As Boolean
        If _msgespera IsNot Nothing Then
            Return False
        End If
        _msgespera = New BusyIndicator(_f, _kind, _steps)
        Dim _ts As Date = Now
        ' Pumps messages for one second so the dialog can appear, then gives focus back to the
        ' calling form.
        While Now < DateAdd(DateInterval.Second, 1, _ts)
            System.Windows.Forms.Application.DoEvents()
        End While
        _f.Activate()
        Return True
    End Function

    ''' <summary>
    ''' Finish ends the dialog's loop and clearing the field lets a later ShowBusy start a new
    ''' indicator.
    ''' </summary>
    Friend Sub HideBusy()
        If _msgespera IsNot Nothing Then
            _msgespera.Finish()
        End If
        _msgespera = Nothing
    End Sub

    ''' <summary>
    ''' This and the next two methods do nothing when no indicator is showing.
    ''' </summary>
    Friend Sub UpdateBusyText(ByVal Mensaje As String)
        If _msgespera Is Nothing Then
            Exit Sub
        End If
        _msgespera.SetBusyText(Mensaje)
    End Sub

    Friend Sub MarkBusyComplete()
        If _msgespera Is Nothing Then
            Exit Sub
        End If
        _msgespera.CloseProgress()
    End Sub

    Friend Sub UpdateBusyProgress(ByVal numero As Integer)
        If _msgespera Is Nothing Then
            Exit Sub
        End If
        _msgespera.SetBusyProgress(numero)
    End Sub
End Module
