' Sustituto del instalador del producto (stand-in): solo dice qué es y desde dónde corre.
Module Instalador
    Sub Main()
        Console.WriteLine("Instalador sustituto de Clave 40 ejecutado desde " & Reflection.Assembly.GetExecutingAssembly().Location)
    End Sub
End Module
