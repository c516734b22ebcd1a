''' <summary>
''' A plugin base that a BackGroundTask_Manager drives. The constructor stores the client, token,
''' manager and logger. Initialize registers the device through ws_Client and, only on success,
''' calls the overridable Do_Init, recording the outcome in status. Subclasses override Do_Init,
''' Do_Work and int_Dispose, and Dispose calls int_Dispose before dropping the shared references.
''' </summary>
Public Class BackGroundTask_Plugin
    Implements IDisposable

    Public Token As String
    Public plugin_Id As String
    Public Plugin_Type As String
    ''' <summary>
    ''' Only Initialize assigns this. It becomes Unbind when registration fails, initialized when
    ''' Do_Init returns 0, and Err otherwise. Before Initialize runs it holds the enum default,
    ''' Unbind.
    ''' </summary>
    Public status As BackGroundTaskPluginStatusENUM

    Public statusMessage As String = ""

    Public ws_Client As WsClient

    Protected TaskManager As BackGroundTask_Manager

    Protected Logger As NLog.Logger

    Public Sub New(p_Plugin_Id As String, p_Plugin_Type As String, p_ws_Client As WsClient, p_Token As String, p_btm As BackGroundTask_Manager, p_logger As NLog.Logger)
        ws_Client = p_ws_Client
        plugin_Id = p_Plugin_Id
        Plugin_Type = p_Plugin_Type
        Token = p_Token
        TaskManager = p_btm
        Logger = p_logger
        Logger.Info("Plugin Created ID:" & p_Plugin_Id & " TOKEN:" & p_Token)
    End Sub
    Public Overridable Function Initialize() As Integer
        Dim rdoReg As ResponseDataObject = ws_Client.Register_Device(Token, plugin_Id)
        If rdoReg.rc <> 0 Then 'Register Failed
            status = BackGroundTaskPluginStatusENUM.Unbind
            Logger.Info("Plugin Register Failed  ID:" & plugin_Id & " TOKEN:" & Token & " RDORC:" & rdoReg.rc & " RDO: " & rdoReg.Message)
        Else            'Register OK
            Dim rc_ As Integer = Do_Init(rdoReg)

            If rc_ = 0 Then
                status = BackGroundTaskPluginStatusENUM.initialized
                Logger.Info("Plugin Init OK ID:" & plugin_Id & " TOKEN:" & Token)
            Else
                status = BackGroundTaskPluginStatusENUM.Err
                Logger.Info("Plugin Init Failed  ID:" & plugin_Id & " TOKEN:" & Token & " RC:" & rc_)
            End If

        End If
        ' The registration rc is returned, not Do_Init's result, so a 0 here can still mean status
        ' is Err.
        Return rdoReg.rc
    End Function
    Public Function isAuthorized() As Boolean
        Return True
    End Function
    Public Function getParms() As Boolean
        Return True
    End Function
    Protected Overridable Function Do_Init(rdoRegister As ResponseDataObject) As Integer
        ' The default accepts any registration. An override returning nonzero makes Initialize set
        ' status to Err.
        Return 0
    End Function
    ''' <summary>
    ''' One step of the plugin's background work, which the BackGroundTask_Manager runs.
    ''' </summary>
    Public Overridable Sub Do_Work()
    End Sub
    Protected Overridable Sub int_Dispose(ByVal disposedValue As Boolean)

    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' int_Dispose runs while ws_Client, TaskManager and Logger are still set, so
                ' overrides can use them.
                int_Dispose(disposing)

                TaskManager = Nothing
                ws_Client = Nothing
                Logger.Info("Disposed Plugin:" & plugin_Id)

                Logger = Nothing

            End If

            ' Set even when disposing is False, so a later Dispose call does nothing and never
            ' touches the cleared Logger.
            Me.disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Enum BackGroundTaskPluginStatusENUM
        Unbind
        notInitialized
        initialized
        Active
        Busy
        Talking
        Err
    End Enum

End Class
