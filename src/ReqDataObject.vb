''' <summary>
''' The JSON body of a POST to the server.
''' </summary>
Public Class ReqDataObject
    Public Token As String
    Public Plugin_Id As String
    Public Name As String
    Public DataDate As String
    Public data As String

    ''' <summary>
    ''' The date goes as 17 digits, yyyyMMddHHmmssfff, the form of the GetLynxFile reply's Message.
    ''' </summary>
    Public Sub setDataDate(p_date As DateTime)
        DataDate = p_date.ToString("yyyyMMddHHmmssfff")
    End Sub
End Class
