''' <summary>
''' Builds one Lynx plugin from the app settings and initializes it before starting the manager's
''' timer. It then runs the layer form, and closing that form ends the Using, which disposes the
''' manager and its plugins.
''' </summary>
Module Program

    Sub Main()
        Dim settings = Configuration.ConfigurationManager.AppSettings
        Dim client As New WsClient(settings("ServerAddress"))
        Using manager As New BackGroundTask_Manager
            Dim lynx As New BackGroundFileWatcher_Lynx_Plugin(settings("PluginId"), client, settings("Token"), manager, NLog.LogManager.GetLogger("Lynx"))
            manager.Plugins.Add(lynx)
            lynx.Initialize()
            manager.Start()
            Application.Run(New frmLayer1)
        End Using
    End Sub

End Module
