''' <summary>
''' A plugin that sends the new files of a local folder, which the server names, to the server.
''' </summary>
Public MustInherit Class BackGroundFileWatcher_Plugin
    Inherits BackGroundTask_Plugin

    Public ExcludedFiles As String = ""
    Protected FileManager As FileMan
    Private LastProcessedFileDate As DateTime = Nothing

    Public Sub New(p_PluginId As String, p_Plugin_Type As String, p_WS_Client As WsClient, p_token As String, p_btm As BackGroundTask_Manager, logger As NLog.Logger)
        MyBase.New(p_PluginId, p_Plugin_Type, p_WS_Client, p_token, p_btm, logger)
    End Sub

    Public Overridable Function init() As Integer
        FileManager = Nothing
        Return 0
    End Function

    Protected MustOverride Function ProcessFile(fi As IO.FileSystemInfo) As ResponseDataObject
    Protected MustOverride Sub redo_pathInit()
    Protected MustOverride Function getFileType() As String
    Protected MustOverride Function ProcessGetFile(local_filepath As String) As ResponseDataObject

    ''' <summary>
    ''' Takes the local folder from the data of the reply to p_uri.
    ''' </summary>
    Protected Sub GetPathinit(p_uri As String)
        Dim resp As ResponseDataObject = ws_Client.GetPath(Token, p_uri, plugin_Id)
        If resp.rc <> 0 Then
            statusMessage = resp.Message
        ElseIf resp.data <> "" Then
            FileManager = New FileMan(resp.data)
        End If
    End Sub

    ''' <summary>
    ''' Fails with -1 when no folder was had.
    ''' </summary>
    Protected Overrides Function Do_Init(rdoRegister As ResponseDataObject) As Integer
        Dim rc As Integer = init()
        redo_pathInit()
        If rc = 0 AndAlso FileManager Is Nothing Then rc = -1
        Return rc
    End Function

    ''' <summary>
    ''' Sends the new files oldest first, stopping at the first that the server refuses, then fetches
    ''' the server's file into the folder.
    ''' </summary>
    Public Overrides Sub Do_Work()
        For Each fi In FileManager.CheckForNewFile(getFileType(), ExcludedFiles, LastProcessedFileDate)
            If ProcessFile(fi).rc <> 0 Then Exit For
            LastProcessedFileDate = fi.LastWriteTime
        Next
        ProcessGetFile(FileManager.localPath)
    End Sub
End Class
