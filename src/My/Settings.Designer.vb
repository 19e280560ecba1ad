Option Strict On
Option Explicit On


<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Module SettingsAccessor

    Friend ReadOnly Property GetSettings() As Global.InstalarClave40Est.My.MySettings
        Get
            Return Global.InstalarClave40Est.My.MySettings.Default
        End Get
    End Property
End Module
