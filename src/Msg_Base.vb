Public Class Msg_Base
    Public msg_From As String
    Public msg_Type As String
    Public msg_Body As String = ""

    Public Sub New(p_from As String, p_type As String, p_body As String)
        msg_From = p_from
        msg_Type = p_type
        msg_Body = p_body
    End Sub

    ''' <summary>
    ''' Raw_Buffer is written "type;body".
    ''' </summary>
    Public Sub New(p_from As String, Raw_Buffer As String)
        Dim parts() As String = Raw_Buffer.Split(New Char() {";"c}, 2)
        msg_From = p_from
        msg_Type = parts(0)
        If parts.Length > 1 Then msg_Body = parts(1)
    End Sub

    ''' <summary>
    ''' The index of the first byte equal to value, else -1.
    ''' </summary>
    Public Function ricercaLineare(ar() As Byte, value As Byte) As Integer
        Return Array.IndexOf(ar, value)
    End Function
End Class
