' Paints text or a solid fill straight onto the form's surface, first moving calls from other
' threads onto the UI thread. DrawString creates its brushes, font and format on each call, draws
' through a temporary Graphics and frees them all afterwards. clear passes empty text to fill the
' whole form with lime. Nothing is retained, so a later repaint of the form can erase the drawing.
Imports System.Drawing.Text


Public Class frmLayer1

    Public Delegate Sub DrawStringDelegate(p_text As String, alignsx As Boolean, p_font As String, p_fontSize As Integer, p_color As Color, p_r As Rectangle, p_backcolor As Color, p_clear As Boolean, modules As Byte)
    Public Overloads Sub DrawString(p_text As String, alignsx As Boolean, p_font As String, p_fontSize As Integer, p_color As Color, p_r As Rectangle, p_backcolor As Color, p_clear As Boolean, modules As Byte)
        If Me.InvokeRequired Then
            Dim d As New DrawStringDelegate(AddressOf DrawString)
            ' Invoke blocks until the UI thread has run this same method with the packed
            ' arguments, where InvokeRequired is then False.
            Me.Invoke(d, New Object() {p_text, alignsx, p_font, p_fontSize, p_color, p_r, p_backcolor, p_clear, modules})
        Else
            Dim backbrush As SolidBrush = New SolidBrush(p_backcolor)
            ' Because of GraphicsUnit.Pixel, the size is measured in pixels rather than points.
            Dim drawfont As Font = New Font(p_font, p_fontSize, GraphicsUnit.Pixel)
            Dim drawbrush As SolidBrush = New SolidBrush(p_color)
            Dim drawformat As New StringFormat


            Try
                Dim gr As Graphics = Me.CreateGraphics
                ' Text is drawn without antialiasing.
                gr.TextRenderingHint = TextRenderingHint.SingleBitPerPixel

                If p_clear Then
                    gr.FillRectangle(backbrush, p_r)

                End If

                If p_text <> "" Then
                    If alignsx Then
                        drawformat.Alignment = StringAlignment.Near
                    Else
                        ' When alignsx is False, the text sits against the right edge of p_r.
                        drawformat.Alignment = StringAlignment.Far
                    End If
                    gr.DrawString(p_text, drawfont, drawbrush, p_r, drawformat)
                End If
                gr.Dispose()

            Catch ex As Exception

            Finally
                ' Cleanup runs even when drawing throws, since the Catch above swallows the
                ' exception.
                backbrush.Dispose()
                drawfont.Dispose()
                drawbrush.Dispose()
                drawformat.Dispose()

            End Try
        End If

    End Sub


#Region "Tick Aktions"

    Public Sub clear()

        Dim txt_font As String = "Courier New"
        Dim txt_fontSize As Integer = 60

        ' Empty text skips the DrawString call, so only the lime fill of a form-sized rectangle
        ' happens.
        DrawString("", True, txt_font, txt_fontSize, Color.Black, New Rectangle(0, 0, Me.Width, Me.Height), Color.Lime, True, 0)

    End Sub

#End Region

End Class
