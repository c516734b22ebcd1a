' Splits a decrypted message body at its first byte of value 27. The ASCII text before that byte
' gives Target_IP and Target_Port, and the bytes from it onward become buffer. Decoding runs only
' from the constructor taking a sender and raw buffer.
Imports System.Text

Public Class Msg_MSGT2031
    Inherits Msg_Base
    Public Target_IP As String = ""
    Public Target_Port As Integer = 0
    Public buffer() As Byte
    Public Sub New(RawMsg As String)
        MyBase.New("", "MSGT", RawMsg)
    End Sub

    Public Sub New(p_from As String, Raw_Buffer As String)
        MyBase.New(p_from, Raw_Buffer)

        decodeMsg(Me.msg_Body)

    End Sub
    Private Sub decodeMsg(bff As String)
        Try
            Dim decryptedData As Byte() = ByteCrypto.DecryptBytes(bff, "ENCRYPTION_KEY_PLACEHOLDER")
            Dim Ip_Port As String
            Dim pos As Integer = ricercaLineare(decryptedData, 27)
            If pos >= 0 Then
                ' The byte of value 27 is kept as buffer's first element.
                buffer = decryptedData.Skip(pos).ToArray
                Ip_Port = Encoding.ASCII.GetString(decryptedData.Take(pos).ToArray)
                Dim ar() As String = Ip_Port.Split(";"c)
                ' The header must split into exactly three fields, and the first field is
                ' discarded.
                If ar.Length = 3 Then
                    Target_IP = ar(1)
                    Target_Port = Integer.Parse(ar(2))
                End If


            End If
        Catch ex As Exception
            ' A bad port number or failed decryption is logged to the console. Target_IP stays
            ' empty and Target_Port stays zero.
            Console.WriteLine("decodeMessage Error :" & bff)
        End Try
    End Sub


End Class
