Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The preset icon set the menu shows: 0 not chosen yet, 1 Windows Vista, 2 Windows XP
        ''' closed, 3 Windows XP open.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property MenuIconSetNumber() As Integer
            Get
                Return CType(Me("MenuIconSetNumber"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MenuIconSetNumber") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Net.Talnotra.FolderIconChanger.My.MySettings
            Get
                Return Global.Net.Talnotra.FolderIconChanger.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
