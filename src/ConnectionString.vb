' Адреса сервера: строки подключения к базам и веб-сервер, из файла конфигурации программы (ZenlaRia.exe.config).
Public Class ConnectionString
    Public ReadOnly Property ConnectopnString As String = Global.System.Configuration.ConfigurationManager.ConnectionStrings("Main").ConnectionString
    Public ReadOnly Property MobAppConnString As String = Global.System.Configuration.ConfigurationManager.ConnectionStrings("MobApp").ConnectionString
    Public ReadOnly Property httpServerName As String = Global.System.Configuration.ConfigurationManager.AppSettings("httpServerName")
    Public ReadOnly Property Password As String = Global.System.Configuration.ConfigurationManager.AppSettings("Password")
    Public ReadOnly Property Permission As Boolean = CBool(Global.System.Configuration.ConfigurationManager.AppSettings("Permission"))
End Class
