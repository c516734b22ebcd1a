' Keeps a Lynx folder in step with the web service in both directions. Watched files are read,
' encrypted and posted one at a time. lynx.evt is fetched, decrypted and written locally only when
' the server timestamp is newer than the last one written. That timestamp is the only state kept
' between fetch calls.
Imports System.IO
Imports WiseClient.LibDgt

Public Class BackGroundFileWatcher_Lynx_Plugin
    Inherits BackGroundFileWatcher_Plugin

    Private GetLynxPath As String = "GetLynxPath"
    Private PostLynx As String = "PostLynx"
    Private GetLynxEvt As String = "GetLynxFile"

    ''' <summary>
    ''' Nothing gives DateTime.MinValue, so the first valid server timestamp always counts as newer.
    ''' </summary>
    Private LastWriteDate_LynxEvt As DateTime = Nothing

    Public Sub New(p_PluginId As String,
                   p_WS_Client As WsClient,
                   p_token As String,
                   p_btm As BackGroundTask_Manager,
                   logger As NLog.Logger)
        MyBase.New(p_PluginId, "BackGroundFileWatcher_Lynx_Plugin", p_WS_Client, p_token, p_btm, logger)

    End Sub
    Public Overrides Function init() As Integer
        MyBase.init()
        ' Runs after MyBase.init, so this assignment replaces any value the base left in
        ' ExcludedFiles.
        ExcludedFiles = "lynx.evt,lynx.sch,"
        Return 0
    End Function

    Protected Overrides Function ProcessFile(fi As FileSystemInfo) As ResponseDataObject
        Dim req As New ReqDataObject
        req.Token = Token

        Dim arByte = File.ReadAllBytes(fi.FullName)
        req.data = ByteCrypto.Encrypt(arByte, "ENCRYPTION_KEY_PLACEHOLDER")

        req.Name = fi.Name
        req.setDataDate(fi.LastWriteTime)
        req.Plugin_Id = plugin_Id
        Dim resp = ws_Client.Post_Obj(PostLynx, req, True)
        ' A nonzero rc only sets statusMessage, and the response is still returned.
        If resp.rc <> 0 Then
            statusMessage = resp.Message
        End If
        Return resp
    End Function
    Protected Overrides Sub redo_pathInit()
        GetPathinit(GetLynxPath)
    End Sub
    Protected Overrides Function getFileType() As String
        Return ".jpg;.lif"
    End Function


    Protected Overrides Function ProcessGetFile(local_filepath As String) As ResponseDataObject
        Dim req As New ReqDataObject
        req.Token = Token

        req.Name = "lynx.evt"
        req.setDataDate(LastWriteDate_LynxEvt)
        req.data = ""
        req.Plugin_Id = plugin_Id
        Dim Resp As New ResponseDataObject
        Try
            Resp = ws_Client.Post_Obj(GetLynxEvt, req, False)
            If (Resp.rc = 0) Then

                If Resp.Message <> "" Then

                    ' A 17-character message is read as yyyyMMddHHmmssfff, with offsets 0, 4, 6,
                    ' 8, 10, 12 and 14 giving year through three-digit milliseconds. Any other
                    ' non-empty message skips the write and returns the response unchanged.
                    If Resp.Message.Trim.Length = 17 Then
                        Dim LastFileDate As New DateTime(CType(Resp.Message.Substring(0, 4), Integer), CType(Resp.Message.Substring(4, 2), Integer), CType(Resp.Message.Substring(6, 2), Integer), CType(Resp.Message.Substring(8, 2), Integer), CType(Resp.Message.Substring(10, 2), Integer), CType(Resp.Message.Substring(12, 2), Integer), CType(Resp.Message.Substring(14, 3), Integer), DateTimeKind.Local)
                        ' An equal timestamp is ignored. The stored date advances only after the
                        ' write succeeds.
                        If LastFileDate > LastWriteDate_LynxEvt Then

                            Dim arByte = ByteCrypto.DecryptBytes(Resp.data, "ENCRYPTION_KEY_PLACEHOLDER")
                            If local_filepath.EndsWith("\") Or local_filepath.EndsWith("/") Then
                                File.WriteAllBytes(local_filepath & req.Name, arByte)
                            Else
                                File.WriteAllBytes(local_filepath & "/" & req.Name, arByte)
                            End If
                            LastWriteDate_LynxEvt = LastFileDate
                        End If
                    End If
                Else
                    statusMessage = "no Update in path :" & local_filepath
                    ' An empty message with rc 0 becomes rc 20.
                    Resp = New ResponseDataObject(20, statusMessage, "")
                End If
            End If

        Catch ex As Exception
            statusMessage = "Error retrieving or writing Lynx Evt File in path :" & local_filepath & " ex.message "
            ' Bad timestamp digits, decrypt errors and write errors all end here as rc -13, with
            ' the stored date unchanged.
            Resp = New ResponseDataObject(-13, statusMessage, "")
        End Try
        Return Resp

    End Function
End Class
