Namespace My
    ' Пользовательские настройки программы (My.Settings).
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' A single shared instance, wrapped by Synchronized so that access from several threads is
        ''' serialized.
        ''' </summary>
        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        ''' <summary>
        ''' User-scoped, so each Windows user keeps a separate value, which starts as an empty
        ''' string.
        ''' </summary>
        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public Property UserLogin As String
            Get
                ' The indexer key must match the property name exactly, or the lookup fails.
                Return CStr(Me("UserLogin"))
            End Get
            Set(value As String)
                ' Assigning only changes the value in memory; it reaches disk when the settings
                ' are saved, which SaveMySettingsOnExit does at exit.
                Me("UserLogin") = value
            End Set
        End Property

        ''' <summary>
        ''' The default is the text False, converted to a Boolean when first read.
        ''' </summary>
        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("False")>
        Public Property ShowTimeline As Boolean
            Get
                Return CBool(Me("ShowTimeline"))
            End Get
            Set(value As Boolean)
                Me("ShowTimeline") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public Property DataGridView_Moduls_ColumnOrder As String
            Get
                Return CStr(Me("DataGridView_Moduls_ColumnOrder"))
            End Get
            Set(value As String)
                Me("DataGridView_Moduls_ColumnOrder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public Property DataGridView_Events_ColumnOrder As String
            Get
                Return CStr(Me("DataGridView_Events_ColumnOrder"))
            End Get
            Set(value As String)
                Me("DataGridView_Events_ColumnOrder") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Hides the module name, so callers can write My.Settings directly.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeyword("My.Settings")>
        Friend ReadOnly Property Settings As Global.ZenlaRia.My.MySettings
            Get
                ' Always returns the same shared Default instance, so a change made in one form is
                ' seen by every other form.
                Return Global.ZenlaRia.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
