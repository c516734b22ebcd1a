''' <summary>
''' Stands in for the WiseClient web server, which can't be had here. It serves on 127.0.0.1 the
''' actions that WsClient calls, for the devices of a settings file, and keeps what the Lynx plugin
''' sends in a store folder.
''' Start: WiseServerStub.exe port devices.txt store-folder
''' </summary>
Public Module WiseServer

    Private Const DataKey As String = "YOUR_DATA_KEY"
    Private Const LynxKey As String = "ENCRYPTION_KEY_PLACEHOLDER"

    Sub Main(args As String())
        Start(args(0), args(1), args(2))
        Console.WriteLine("WiseClient server stand-in on http://127.0.0.1:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Function Start(port As Integer, devicesFile As String, store As String) As HttpListener
        Dim devices = File.ReadAllLines(devicesFile).Where(Function(l) l <> "" AndAlso Not l.StartsWith("#")).Select(Function(l) l.Split(";"c)).ToList
        Directory.CreateDirectory(store)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Task.Run(Sub()
                     Do
                         Dim ctx = listener.GetContext()
                         Try
                             Dim body = Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(Serve(ctx.Request, devices, store)))
                             ctx.Response.ContentType = "application/json"
                             ctx.Response.OutputStream.Write(body, 0, body.Length)
                             ctx.Response.Close()
                         Catch ex As Exception
                             Console.WriteLine(ex.Message)
                             ctx.Response.Abort()
                         End Try
                     Loop
                 End Sub)
        Return listener
    End Function

    Private Function Serve(request As HttpListenerRequest, devices As List(Of String()), store As String) As ResponseDataObject
        Dim action = request.Url.Segments.Last
        Console.WriteLine(request.HttpMethod & " " & request.Url.PathAndQuery)
        Dim req As New ReqDataObject With {.Token = request.QueryString("token"), .Plugin_Id = request.QueryString("Plugin_id")}
        If request.HttpMethod = "POST" Then
            Using reader As New StreamReader(request.InputStream)
                req = JsonConvert.DeserializeObject(Of ReqDataObject)(reader.ReadToEnd)
            End Using
        End If
        Dim device = devices.FirstOrDefault(Function(d) d(0) = req.Token AndAlso d(1) = req.Plugin_Id)
        If device Is Nothing Then Return New ResponseDataObject(1, "Unknown device " & req.Token, "")
        Dim evt = Path.Combine(store, "lynx.evt")
        Select Case action
            Case "RegisterDevice"
                Return New ResponseDataObject(0, "", "")
            Case "GetRoles"
                Return New ResponseDataObject(0, "", ByteCrypto.Encrypt(Text.Encoding.UTF8.GetBytes(device(2)), DataKey))
            Case "GetLynxPath"
                Return New ResponseDataObject(0, "", ByteCrypto.Encrypt(Text.Encoding.UTF8.GetBytes(device(3)), DataKey))
            Case "PostLynx"
                File.WriteAllBytes(Path.Combine(store, req.Name), ByteCrypto.DecryptBytes(req.data, LynxKey))
                Return New ResponseDataObject(0, "", "")
            Case "GetLynxFile"
                If Not File.Exists(evt) Then Return New ResponseDataObject(0, "", "")
                Return New ResponseDataObject(0, File.GetLastWriteTime(evt).ToString("yyyyMMddHHmmssfff"), ByteCrypto.Encrypt(File.ReadAllBytes(evt), LynxKey))
        End Select
        Return New ResponseDataObject(2, "Unknown action " & action, "")
    End Function

End Module
