' Arranca el servidor sustituto de stubs/Servidor con los datos dados; al terminar lo detiene.
Friend NotInheritable Class ServidorSustituto
    Implements IDisposable

    Private ReadOnly _proceso As Process

    Friend Sub New(ByVal permiso As String, ByVal tipo As String)
        Dim inicio As New ProcessStartInfo("mono", "Servidor.exe Instalador.exe " & permiso & " " & tipo)
        inicio.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        inicio.UseShellExecute = False
        inicio.RedirectStandardOutput = True
        _proceso = Process.Start(inicio)
        _proceso.StandardOutput.ReadLine()
        ' Los nombres fijos del código (servidor.example:8072, www.university.example) llegan a este equipo.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:8072")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _proceso.Kill()
        _proceso.WaitForExit()
    End Sub
End Class
