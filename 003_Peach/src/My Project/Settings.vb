Namespace My
    ''' <summary>The user's settings kept by the .NET settings store: the bar-count rounding.</summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        Private Shared ReadOnly defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)
        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        ''' <summary>The fraction of a spacing (0 to 1) from which a partial space counts one more bar.</summary>
        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("0.5")>
        Public Property Quantity As Single
            Get
                Return CType(Me("Quantity"), Single)
            End Get
            Set(ByVal value As Single)
                Me("Quantity") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
