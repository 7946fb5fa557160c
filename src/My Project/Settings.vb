' Typed per-user settings built on ApplicationSettingsBase. Each property reads and writes its
' value through the base class's string-keyed indexer and casts the stored object back to its
' declared type. One synchronized instance is created when the class is first used, and callers
' reach it through MySettings.Default or My.Settings, so they all share the same values.
Namespace My

    ' The five user-scoped settings that MainWindow and the Settings dialog read, and that
    ' Save() keeps for the user between starts.
    Partial Friend NotInheritable Class MySettings
        Inherits System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the instance so that access through its indexer is thread-safe; the
        ''' shared field holds the only instance the rest of the code reaches.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' 0 leaves that side free when resizing.
        <System.Configuration.UserScopedSettingAttribute(), System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property MaxWidth() As Integer
            Get
                ' The default attribute holds text, so the provider converts "0" to the Integer 0
                ' when the user has no stored value, and CType unboxes it.
                Return CType(Me("MaxWidth"), Integer)
            End Get
            Set(value As Integer)
                ' Each key string must match its property name exactly, because the base indexer
                ' looks values up by that name.
                Me("MaxWidth") = value
            End Set
        End Property

        <System.Configuration.UserScopedSettingAttribute(), System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property MaxHeight() As Integer
            Get
                Return CType(Me("MaxHeight"), Integer)
            End Get
            Set(value As Integer)
                Me("MaxHeight") = value
            End Set
        End Property

        <System.Configuration.UserScopedSettingAttribute(), System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Crop() As Boolean
            Get
                Return CType(Me("Crop"), Boolean)
            End Get
            Set(value As Boolean)
                Me("Crop") = value
            End Set
        End Property

        <System.Configuration.UserScopedSettingAttribute(), System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DestinationFolder() As String
            Get
                Return CType(Me("DestinationFolder"), String)
            End Get
            Set(value As String)
                ' Assigning only changes the in-memory value; it reaches the user's stored
                ' settings only when Save() is called.
                Me("DestinationFolder") = value
            End Set
        End Property

        ' The JPEG encoder's quality, 0 to 100, as the Settings dialog's slider shows it.
        <System.Configuration.UserScopedSettingAttribute(), System.Configuration.DefaultSettingValueAttribute("90")>
        Public Property Quality() As Integer
            Get
                Return CType(Me("Quality"), Integer)
            End Get
            Set(value As Integer)
                Me("Quality") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As MySettings
            Get
                ' My.Settings returns the same shared instance as MySettings.Default, so changes
                ' made through either are visible through the other.
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
