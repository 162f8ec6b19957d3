Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class ConnectTests
    <Fact>
    Public Sub ConnectsByItselfToTheOneSavedHandheld()
        Using run As New ProgramRun()
            run.StartHandheld("HH7", "00112233AA07", 7)
            run.SaveDevices(Tuple.Create("HH7", "00112233AA07", True))
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Assert.Contains("Connected ( handheld number 7 )", run.Status)
            ' The log sits in the home folder given as the fourth argument.
            Assert.Contains("BT connection to HH7 hhnum 7", File.ReadAllText(run.HomeFile("\stockmate_liquor.log")))
        End Using
    End Sub

    <Fact>
    Public Sub FailsWithNoHandheldThenTheLogoConnects()
        Using run As New ProgramRun()
            run.SaveDevices(Tuple.Create("HH7", "00112233AA07", True))
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Assert.Contains("Could not connect.", run.Status)
            Assert.Contains("Failed BT connection to HH7", File.ReadAllText(run.HomeFile("\stockmate_liquor.log")))
            Assert.False(run.Read(Function() run.Form.RetrieveButton.Enabled))

            ' Once the handheld has registered, the logo click retries the saved device and
            ' enables Retrieve.
            run.StartHandheld("HH7", "00112233AA07", 7)
            run.Click(run.Form.Image1)
            Assert.Contains("Connected ( handheld number 7 )", run.Status)
            Assert.True(run.Read(Function() run.Form.RetrieveButton.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub TheChosenDeviceIsSavedAndConnected()
        Using run As New ProgramRun()
            run.StartHandheld("HH7", "00112233AA07", 7)
            run.StartHandheld("HH8", "00112233AA08", 8)
            ' HH8 is saved as current, so choosing the first entry must move the current flag to
            ' HH7 in the saved file.
            run.SaveDevices(Tuple.Create("HH7", "00112233AA07", False), Tuple.Create("HH8", "00112233AA08", True))
            run.Start("L", "12", "Main Bar", run.Home, "3")
            run.Run(Sub() run.Form.BluetoothComboBox.SelectedIndex = 0)
            ' Addresses are saved as decimal Int64 text: 00112233AA07 becomes 73588255239, and the
            ' flag becomes True or False.
            Assert.Equal({"""HH7"",""" & &H112233AA07L & """,""True""", """HH8"",""" & &H112233AA08L & """,""False"""},
                         File.ReadAllLines(run.Settings("bluetooth_settings.txt")))
            run.Click(run.Form.ButtonConnect)
            Assert.Contains("Connected ( handheld number 7 )", run.Status)
        End Using
    End Sub

    ''' <summary>A handheld that answers every text with the frames that reply makes of it, and hangs up after its first answer if asked.</summary>
    Private Shared Sub FakeHandheld(ByVal run As ProgramRun, ByVal address As String, ByVal reply As Func(Of String, Byte()), Optional ByVal hangUp As Boolean = False)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        File.WriteAllLines(Path.Combine(run.Folder, "air", address), {"Fake", CType(listener.LocalEndpoint, IPEndPoint).Port.ToString()})
        Dim server As New Thread(
            Sub()
                Using client As TcpClient = listener.AcceptTcpClient()
                    Dim reader As New BinaryReader(client.GetStream())
                    reader.ReadBytes(16)
                    ' When the program hangs up, reading past the end throws EndOfStreamException,
                    ' an IOException, which ends the conversation quietly.
                    Try
                        Do
                            ' The marker, block and checksum are read only to stay in step and are
                            ' never checked, so every text gets a reply whatever it carries.
                            Dim text As String = System.Text.Encoding.UTF8.GetString(reader.ReadBytes(reader.ReadInt32()))
                            reader.ReadInt32()
                            reader.ReadBytes(CInt(reader.ReadInt64()))
                            reader.ReadInt64()
                            Dim bytes As Byte() = reply(text)
                            client.GetStream().Write(bytes, 0, bytes.Length)
                        Loop Until hangUp
                    Catch ex As IOException
                    End Try
                End Using
                ' Only one connection is ever served, so a later connect attempt finds no
                ' listener.
                listener.Stop()
            End Sub) With {.IsBackground = True}
        server.Start()
    End Sub

    ''' <summary>A text frame and a one-byte block frame carrying the given checksum (65537 is right).</summary>
    Private Shared Function Frames(ByVal text As String, Optional ByVal checksum As Long = 65537) As Byte()
        ' For HHNUM 3 this is 4 + 7 text bytes, 4 for -2, 8 for the length, 1 block byte and 8
        ' checksum bytes, 32 in all; Adler32 of one zero byte has a = 1 and b = 1, giving 65536 +
        ' 1 = 65537.
        Using stream As New MemoryStream(), writer As New BinaryWriter(stream)
            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
            writer.Write(bytes.Length)
            writer.Write(bytes)
            writer.Write(-2)
            writer.Write(1L)
            writer.Write(CByte(0))
            writer.Write(checksum)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>A block with a wrong checksum, and a block the handheld hangs up in after sending its text and block header (23 of 32 bytes).</summary>
    <Theory>
    <InlineData(12345L, 32)>
    <InlineData(65537L, 23)>
    Public Sub ABlockWithAWrongChecksumOrCutShortDropsTheConnection(ByVal checksum As Long, ByVal sent As Integer)
        Using run As New ProgramRun()
            ' The first case sends whole frames carrying 12345 and keeps the line open; sent < 32
            ' makes the second hang up after its cut reply.
            FakeHandheld(run, "00112233AA09", Function(text) Frames("HHNUM 3", checksum).Take(sent).ToArray(), sent < 32)
            run.SaveDevices(Tuple.Create("Fake", "00112233AA09", True))
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Assert.DoesNotContain("Connected ( handheld", run.Status)
            Assert.Contains("Connection to StockMate lost.", run.Status)
            Assert.False(run.Read(Function() run.Form.connectorCheck()))
        End Using
    End Sub

    <Fact>
    Public Sub AFileReceivedWithAnotherSizeFailsTheSend()
        Using run As New ProgramRun()
            ' Only the exact HHNUM query gets a real answer; every other text, the file send
            ' included, is told one byte arrived.
            FakeHandheld(run, "00112233AA09", Function(text) If(text = "HHNUM", Frames("HHNUM 3"), Frames("FILERECEIVED 1")))
            run.SaveDevices(Tuple.Create("Fake", "00112233AA09", True))
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Assert.Contains("Connected ( handheld number 3 )", run.Status)
            File.WriteAllText(run.HomeFile("five.txt"), "12345")
            ' five.txt holds 5 bytes, so the reply of 1 does not match and BTSendFile returns
            ' False.
            Assert.False(run.Read(Function() run.Form.BTSendFile("/android/data/drabevo.stockmate/files/five.txt", run.HomeFile("five.txt"))))
        End Using
    End Sub
End Class
