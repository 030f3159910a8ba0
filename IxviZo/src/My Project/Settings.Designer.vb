Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' User settings of the dialogs.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Where ConfigDialog was last shown.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
        Public Property ConfigDlgPosition() As Global.System.Drawing.Point
            Get
                Return CType(Me("ConfigDlgPosition"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("ConfigDlgPosition") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.IxviZo.My.MySettings
            Get
                Return Global.IxviZo.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
