Imports System.Configuration

' Адреса сервера: строки подключения к базам и веб-сервер, из файла конфигурации программы (ZenlaRia.exe.config).
Public Class ConnectionString
    ''' <summary>
    ''' Each initializer runs when an instance is created, so a missing Main or MobApp entry makes
    ''' the constructor throw before any property is read.
    ''' </summary>
    Public ReadOnly Property ConnectopnString As String = ConfigurationManager.ConnectionStrings("Main").ConnectionString
    Public ReadOnly Property MobAppConnString As String = ConfigurationManager.ConnectionStrings("MobApp").ConnectionString
    Public ReadOnly Property httpServerName As String = ConfigurationManager.AppSettings("httpServerName")
    Public ReadOnly Property Password As String = ConfigurationManager.AppSettings("Password")
    ''' <summary>
    ''' CBool accepts True or False text in any case, or a number where 0 gives False; other text
    ''' makes construction throw.
    ''' </summary>
    Public ReadOnly Property Permission As Boolean = CBool(ConfigurationManager.AppSettings("Permission"))
End Class
