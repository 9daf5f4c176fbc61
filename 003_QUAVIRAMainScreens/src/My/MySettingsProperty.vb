Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The My.Settings entry point over MySettings' default instance.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        ''' <summary>
        ''' The help keyword ties this property to "My.Settings" help lookups in the designer.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.QUAVIRA.Main.Screens.My.MySettings
            Get
                ' Nothing is cached here; each access reads through MySettings.Default.
                Return Global.QUAVIRA.Main.Screens.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
