Namespace My
    ''' <summary>
    ''' The user settings that FrmMain keeps for the next start: saved at shutdown when
    ''' My.Application.SaveMySettingsOnExit is set.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared ReadOnly defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)
        Private Shared addedHandler As Boolean

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    addedHandler = True
                    AddHandler My.Application.Shutdown, Sub(sender, e)
                                                            If My.Application.SaveMySettingsOnExit Then My.Settings.Save()
                                                        End Sub
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Project() As String
            Get
                Return CType(Me("Project"), String)
            End Get
            Set
                Me("Project") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ProcessStation() As String
            Get
                Return CType(Me("ProcessStation"), String)
            End Get
            Set
                Me("ProcessStation") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ProductionLine() As String
            Get
                Return CType(Me("ProductionLine"), String)
            End Get
            Set
                Me("ProductionLine") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.QualityCheck.My.MySettings
            Get
                Return Global.QualityCheck.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
