''' <summary>
''' The JSON reply of every server call.
''' </summary>
Public Class ResponseDataObject
    Public rc As Integer
    Public Message As String
    Public data As String

    Public Sub New()
    End Sub

    Public Sub New(p_rc As Integer, p_Message As String, p_data As String)
        rc = p_rc
        Message = p_Message
        data = p_data
    End Sub
End Class
