Option Strict On
Option Explicit On


<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Module ImageResources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '<summary>
    '  Devuelve la instancia de ResourceManager almacenada en caché utilizada por esta clase.
    '</summary>
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("InstalarClave40Est.Resources", GetType(ImageResources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '<summary>
    '  Devuelve la referencia cultural usada en las búsquedas de recursos.
    '</summary>
    Friend Function GetCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '<summary>
    '  Establece la referencia cultural usada en las búsquedas de recursos.
    '</summary>
    Friend Sub SetCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    '<summary>
    '  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
    '</summary>
    Friend Function GetPrimaryBitmap() As System.Drawing.Bitmap
        Dim obj As Object = ResourceManager.GetObject("au", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '<summary>
    '  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
    '</summary>
    Friend Function GetSecondaryBitmap() As System.Drawing.Bitmap
        Dim obj As Object = ResourceManager.GetObject("a", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function
End Module
