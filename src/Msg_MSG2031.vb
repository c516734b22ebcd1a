' Decodes a message body that decrypts to an ASCII header followed by a payload. The header runs
' up to the first byte of value 27 and carries the target IP and port. Only the two-argument
' constructor decodes.
Imports System.Text

Public Class Msg_MSG2031
    Inherits Msg_Base
    Public Target_IP As String = ""
    Public Target_Port As Integer = 0
    Public buffer() As Byte
    Public Sub New(RawMsg As String)
        MyBase.New("", "MSGT", RawMsg)
    End Sub

    Public Sub New(p_from As String, Raw_Buffer As String)
        MyBase.New(p_from, Raw_Buffer)

        decodemsg(Me.msg_Body)

    End Sub
    Private Sub decodemsg(bff As String)
        Try

            Dim decryptedData As Byte() = ByteCrypto.DecryptBytes(bff, "ENCRYPTION_KEY_PLACEHOLDER")
            Dim Ip_Port As String
            Dim pos As Integer = ricercaLineare(decryptedData, 27)
            If pos >= 0 Then
                ' buffer starts at the byte of value 27 itself.
                buffer = decryptedData.Skip(pos).ToArray
                Ip_Port = Encoding.ASCII.GetString(decryptedData.Take(pos).ToArray)
                Dim ar() As String = Ip_Port.Split(";"c)
                If ar.Length = 3 Then
                    Target_IP = ar(1)
                    Target_Port = Integer.Parse(ar(2))
                End If

            End If
        Catch ex As Exception
            ' Parse or decrypt failures are only written to debug output, leaving the defaults in
            ' place.
            Debug.WriteLine("decodeMessage Error :" & bff)
        End Try
    End Sub

End Class
