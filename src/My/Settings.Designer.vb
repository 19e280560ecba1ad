Option Strict On
Option Explicit On


Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.InstalarClave40Est.My.MySettings
            Get
                Return Global.InstalarClave40Est.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
