' Wraps calls to endpoints under the "WiseClient/" path of a configured site address. The GET
' helpers build a query carrying a token and plugin id, send it through HttpWebRequest, turn the
' JSON reply into a ResponseDataObject and decrypt its data field with ByteCrypto. Post_Obj
' serializes a ReqDataObject to JSON, sends it through postMessage and turns failures into a
' ResponseDataObject carrying the status code and a message. SiteUrlAddress is set only by the
' one-argument constructor.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json
Imports System.Net
Imports System.Threading.Tasks
Imports System.IO

Public Class WsClient

    Private BaseClientUrl As String = "WiseClient/"
    Private GetParameterRoles As String = "GetRoles"
    Private RegisterDevice As String = "RegisterDevice"
    Private SiteUrlAddress As String = ""
    Private Client As HttpClient

    ''' <summary>
    ''' Plain concatenation inserts no separator, so for a site address S and action "GetRoles" the
    ''' result is S + "WiseClient/GetRoles".
    ''' </summary>
    Private Function getWiseUrl(ByVal action As String) As String
        Return SiteUrlAddress + getWiseUri(action)
    End Function

    Private Function getWiseUri(ByVal action As String) As String
        Return BaseClientUrl + action
    End Function

    ''' <summary>
    ''' Runs the parameterless constructor first, then stores the base address that every request
    ''' URL starts with.
    ''' </summary>
    Public Sub New(ByVal p_SiteUrlAddress As String)
        Me.New()
        Me.SiteUrlAddress = p_SiteUrlAddress
    End Sub

    Public Sub New()
    End Sub

    Function Register_Device(ByVal p_Token As String, ByVal p_plugin_id As String) As ResponseDataObject
        ' Token and plugin id are appended to the query string as given.
        Dim request As HttpWebRequest = WebRequest.Create(getWiseUrl(RegisterDevice & "?token=" & p_Token & "&Plugin_id=" & p_plugin_id))
        Return Get_Obj(request)
    End Function


    Function GetRoles(ByVal p_Token As String, ByVal p_Plugin_id As String) As ResponseDataObject
        Dim request As HttpWebRequest = WebRequest.Create(getWiseUrl(GetParameterRoles & "?token=" & p_Token & "&Plugin_id=" & p_Plugin_id))
        Return Get_Obj(request)
    End Function

    ''' <summary>
    ''' The caller picks the action path through p_uri, so any endpoint under WiseClient/ can be
    ''' fetched.
    ''' </summary>
    Function GetPath(ByVal p_Token As String, ByVal p_uri As String, ByVal p_Plugin_id As String) As ResponseDataObject
        Dim request As HttpWebRequest = WebRequest.Create(getWiseUrl(p_uri & "?token=" & p_Token & "&Plugin_id=" & p_Plugin_id))
        Return Get_Obj(request)
    End Function

    ''' <summary>
    ''' Blocks until the POST finishes. Any exception, including an unusable base address, becomes a
    ''' 500 response whose reason phrase is the exception message, so callers only need to check the
    ''' status.
    ''' </summary>
    Public Function postMessage(target As String, encodedContent As StringContent) As HttpResponseMessage
        Dim httpClient As HttpClient = New HttpClient()
        Dim result As HttpResponseMessage = New HttpResponseMessage()

        Try
            httpClient.BaseAddress = New Uri(SiteUrlAddress)
            httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            Dim postTask As Task(Of HttpResponseMessage) = httpClient.PostAsync(BaseClientUrl + target, encodedContent)
            postTask.Wait()

            result = postTask.Result
        Catch ex As Exception
            result = New HttpResponseMessage(HttpStatusCode.InternalServerError)
            result.ReasonPhrase = ex.Message
        End Try

        httpClient.Dispose()
        Return result
    End Function

    Function Post_Obj(ByVal target As String, ByVal d As ReqDataObject, Optional ByVal isDataDecrypt As Boolean = True) As ResponseDataObject
        Dim encodedContent As StringContent = New StringContent(JsonConvert.SerializeObject(d), Encoding.UTF8, "application/json")
        Dim p_Ret As New ResponseDataObject
        Dim result As HttpResponseMessage = postMessage(target, encodedContent)

        If result.IsSuccessStatusCode Then
            Dim resultString As String = result.Content.ReadAsStringAsync().Result
            p_Ret = JsonConvert.DeserializeObject(resultString, p_Ret.GetType)
            ' isDataDecrypt = False leaves data exactly as the server sent it.
            If isDataDecrypt Then p_Ret.data = ByteCrypto.Decrypt(p_Ret.data, "YOUR_DATA_KEY", ByteCrypto.optionENUM.Return_DecryptOnly)
        Else
            ' rc takes the numeric HTTP status. The message names the request's Name and the
            ' reason phrase.
            p_Ret = New ResponseDataObject
            p_Ret.rc = result.StatusCode
            p_Ret.Message = "Errore invio :" + d.Name + " status:" & result.ReasonPhrase
        End If
        Return p_Ret
    End Function

    ''' <summary>
    ''' Errors are shown in a message box instead of being raised. The caller then receives the
    ''' empty ResponseDataObject created at the start.
    ''' </summary>
    Function Get_Obj(ByVal request As HttpWebRequest) As ResponseDataObject
        Dim p_Ret As New ResponseDataObject
        request.Method = "GET"
        request.Accept = "application/json"

        Try
            Dim resp As WebResponse = request.GetResponse

            ' Disposing the reader also closes the response stream.
            Using reader As StreamReader = New StreamReader(resp.GetResponseStream)
                Dim resultString As String = reader.ReadToEnd()
                p_Ret = JsonConvert.DeserializeObject(resultString, p_Ret.GetType)
                p_Ret.data = ByteCrypto.Decrypt(p_Ret.data, "YOUR_DATA_KEY", ByteCrypto.optionENUM.Return_DecryptOnly)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return p_Ret
    End Function
End Class
