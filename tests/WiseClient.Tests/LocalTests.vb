''' <summary>
''' The jobs that run without the server.
''' </summary>
Public Class LocalTests

    Private Const LynxKey As String = "ENCRYPTION_KEY_PLACEHOLDER"

    Private Shared Function RawBuffer(plain As Byte()) As String
        ' The buffer has the "type;body" shape that Msg_Base splits on the first ";", with the
        ' body being the Base64 of the IV and cipher under LynxKey.
        Return "MSGT2031;" & ByteCrypto.Encrypt(plain, LynxKey)
    End Function

    <Fact>
    Sub Decoders_TakeAddressPortAndPayload()
        Dim raw = RawBuffer(Encoding.ASCII.GetBytes("2031;127.0.0.1;9100").Concat({27, 1, 2}.Select(Function(b) CByte(b))).ToArray)
        Dim m1 As New Msg_MSG2031("peer", raw)
        Dim m2 As New Msg_MSGT2031("peer", raw)
        For Each m In New Object() {m1, m2}
            Assert.Equal("127.0.0.1", m.Target_IP)
            Assert.Equal(9100, m.Target_Port)
            Assert.Equal(New Byte() {27, 1, 2}, m.buffer)
        Next
    End Sub

    <Fact>
    Sub Decoders_WithoutByte27_LeaveTargetEmpty()
        ' There is no byte 27 here, so both decoders are expected to leave the target empty (IP
        ' "", port 0, buffer Nothing) even though the text names an address.
        Dim raw = RawBuffer(Encoding.ASCII.GetBytes("2031;127.0.0.1;9100;"))
        For Each m In New Object() {New Msg_MSG2031("peer", raw), New Msg_MSGT2031("peer", raw)}
            Assert.Equal("", m.Target_IP)
            Assert.Equal(0, m.Target_Port)
            Assert.Null(m.buffer)
        Next
    End Sub

    <Fact>
    Sub CheckForNewFile_ChoosesByTypeNameAndDate_OldestFirst()
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)).FullName
        Dim since = New DateTime(2026, 1, 1)
        ' Each entry is "name|days after since". Only new.lif (+3) and newer.jpg (+1) are both
        ' later than since and of a listed type. old.lif is older, skip.lif is excluded by name,
        ' and note.txt has the wrong type.
        For Each f In {"new.lif|3", "newer.jpg|1", "old.lif|-1", "skip.lif|2", "note.txt|2"}
            Dim name = f.Split("|"c)
            File.WriteAllText(Path.Combine(dir, name(0)), "x")
            File.SetLastWriteTime(Path.Combine(dir, name(0)), since.AddDays(CInt(name(1))))
        Next
        ' Types are separated by ";" while excluded names end with ",". The expected order follows
        ' write time, so newer.jpg (+1) comes before new.lif (+3), not name order.
        Dim found = New FileMan(dir).CheckForNewFile(".jpg;.lif", "skip.lif,", since)
        Assert.Equal({"newer.jpg", "new.lif"}, found.Select(Function(f) f.Name))
        ' A folder that does not exist is expected to give an empty result instead of throwing.
        Assert.Empty(New FileMan(Path.Combine(dir, "missing")).CheckForNewFile(".lif", "", since))
    End Sub

    <Fact>
    Sub Layer_DrawStringAndClear_ReachTheScreen()
        Using form As New frmLayer1
            form.Show()
            Application.DoEvents()
            Dim r As New Rectangle(0, 0, 200, 80)
            form.DrawString("WW", True, "Courier New", 60, Color.Black, r, Color.White, True, 0)
            Dim shot = ScreenOf(form, r)
            Assert.Contains(Color.Black.ToArgb, shot)
            Assert.Contains(Color.White.ToArgb, shot)
            form.clear()
            Assert.All(ScreenOf(form, r), Sub(c) Assert.Equal(Color.Lime.ToArgb, c))
        End Using
    End Sub

    ''' <summary>
    ''' Copies r from the screen at the form's client position and samples every fourth pixel each
    ''' way, so a window covering the form changes what is read.
    ''' </summary>
    Private Shared Function ScreenOf(form As Form, r As Rectangle) As List(Of Integer)
        Dim pixels As New List(Of Integer)
        Using bmp As New Bitmap(r.Width, r.Height), g = Graphics.FromImage(bmp)
            g.CopyFromScreen(form.PointToScreen(r.Location), Point.Empty, r.Size)
            For x = 0 To r.Width - 1 Step 4
                For y = 0 To r.Height - 1 Step 4
                    pixels.Add(bmp.GetPixel(x, y).ToArgb)
                Next
            Next
        End Using
        Return pixels
    End Function

End Class
