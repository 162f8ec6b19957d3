' Stand-in for the StockMate app on an Android handheld, which these machines lack.
' mono Handheld.exe FOLDER NAME ADDRESS NUMBER: FOLDER is the handheld's storage, NAME its
' Bluetooth name, ADDRESS 12 hex digits, NUMBER its handheld number. It listens on a loopback
' port, registers itself in the Bluetooth stand-in's folder, serves one connection after
' another and prints each command it handles. Enter or Ctrl+C ends it and removes its
' registration.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports ICSharpCode.SharpZipLib.Checksum

Module Handheld
    ' The service GUIDs of src/Publics.vb: liquor_guid and food_guid pick the app.
    ReadOnly Apps As New Dictionary(Of Guid, String) From {
        {New Guid("{39c7763f-edf7-4ec5-a6e8-0fd070f3c2bb}"), "drabevo.stockmate"},
        {New Guid("{39c7763f-edf7-4ec5-a6e8-0fd070f3c2bc}"), "drabevo.stockmatef"}}

    Dim storage As String
    Dim number As Integer
    Dim registration As String
    ''' <summary>The outlet whose products are being received; DONE then marks it not retrieved.</summary>
    Dim productsFor As String = ""

    Sub Main(ByVal args As String())
        storage = args(0)
        number = Integer.Parse(args(3))
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim air As String = Environment.GetEnvironmentVariable("STOCKMATE_BLUETOOTH")
        If String.IsNullOrEmpty(air) Then air = Path.Combine(Path.GetTempPath(), "stockmate-bluetooth")
        Directory.CreateDirectory(air)
        registration = Path.Combine(air, args(2).ToUpperInvariant())
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        File.WriteAllLines(registration, {args(1), port.ToString()})
        AddHandler Console.CancelKeyPress, Sub() File.Delete(registration)
        Dim server As New Threading.Thread(Sub() Serve(listener)) With {.IsBackground = True}
        server.Start()
        Console.WriteLine("Handheld " & args(1) & " (number " & number & ") on port " & port & ". Enter ends it.")
        ' With no console input (started in the background) it runs until it is stopped.
        If Console.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        File.Delete(registration)
    End Sub

    Private Sub Serve(ByVal listener As TcpListener)
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Converse(client.GetStream())
                Catch ex As Exception
                    Console.WriteLine("Connection ended: " & ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Function ReadAll(ByVal reader As BinaryReader, ByVal count As Long) As Byte()
        Dim data As Byte() = reader.ReadBytes(CInt(count))
        If data.Length <> count Then Throw New EndOfStreamException()
        Return data
    End Function

    Private Function Checksum(ByVal block As Byte()) As Long
        Dim adler As New Adler32()
        adler.Update(block)
        Return adler.Value
    End Function

    ''' <summary>Frames both ways: Int32 text length, the UTF-8 text, Int32 -2, Int64 block length, the block, Int64 Adler32.</summary>
    Private Sub Converse(ByVal stream As NetworkStream)
        Dim reader As New BinaryReader(stream)
        Dim writer As New BinaryWriter(stream)
        Dim app As String = Nothing
        If Not Apps.TryGetValue(New Guid(ReadAll(reader, 16)), app) Then Return
        Dim files As String = Path.Combine(storage, "android", "data", app, "files")
        Do
            Dim text As String = Encoding.UTF8.GetString(ReadAll(reader, reader.ReadInt32()))
            If reader.ReadInt32() <> -2 Then Throw New InvalidDataException("No block after " & text)
            Dim block As Byte() = ReadAll(reader, reader.ReadInt64())
            If reader.ReadInt64() <> Checksum(block) Then Throw New InvalidDataException("Checksum does not match")
            Console.WriteLine(text)
            Dim reply As Tuple(Of String, Byte()) = Handle(text, block, files)
            If reply IsNot Nothing Then
                Dim textbytes As Byte() = Encoding.UTF8.GetBytes(reply.Item1)
                writer.Write(textbytes.Length)
                writer.Write(textbytes)
                writer.Write(-2)
                writer.Write(CLng(reply.Item2.Length))
                writer.Write(reply.Item2)
                writer.Write(Checksum(reply.Item2))
                writer.Flush()
            End If
        Loop
    End Sub

    Private Function Reply(ByVal text As String, Optional ByVal block As Byte() = Nothing) As Tuple(Of String, Byte())
        Return Tuple.Create(text, If(block, New Byte() {0}))
    End Function

    Private Function FlagFile(ByVal files As String, ByVal outlet As String) As String
        Return Path.Combine(files, "out" & outlet, "flagfile.txt")
    End Function

    ''' <summary>Deletes a folder and returns the number of files it held.</summary>
    Private Function DeleteFolder(ByVal folder As String) As Integer
        If Not Directory.Exists(folder) Then Return 0
        Dim count As Integer = Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Length
        Directory.Delete(folder, True)
        Return count
    End Function

    ''' <summary>Does what a text asks; the result is the reply, or Nothing for texts that get none.</summary>
    Private Function Handle(ByVal text As String, ByVal block As Byte(), ByVal files As String) As Tuple(Of String, Byte())
        Dim words As String() = text.Split(" "c)
        Select Case words(0)
            Case "HHNUM"
                Return Reply("HHNUM " & number)
            Case "AUTHORISE"
                number = Integer.Parse(words(1))
            Case "FLAGFILEEXISTS"
                Return Reply("FLAGFILEEXISTS " & If(File.Exists(FlagFile(files, words(1))), 1, 0))
            Case "DELETEFLAGFILE"
                File.Delete(FlagFile(files, words(1)))
            Case "TIDY"
                If Not Directory.Exists(files) Then Return Reply("TIDYDONE 0")
                Return Reply("TIDYDONE " & Directory.GetDirectories(files, "out*").Sum(AddressOf DeleteFolder))
            Case "OUTLETTIDY"
                Return Reply("TIDYDONE " & DeleteFolder(Path.Combine(files, words(1))))
            Case "SENDPRODUCTS"
                productsFor = words(1)
            Case "DONE"
                If productsFor <> "" Then
                    Directory.CreateDirectory(Path.Combine(files, "out" & productsFor))
                    File.WriteAllText(FlagFile(files, productsFor), "not retrieved")
                End If
                productsFor = ""
            Case "RETRIEVECOUNT", "SENDAPP"
            Case Else
                If text.StartsWith("GETFILE#") Then
                    Dim wanted As String = Path.Combine(files, text.Split("#"c)(1))
                    If Not File.Exists(wanted) Then Return Reply("NOFILE")
                    Return Reply("FILE " & text.Split("#"c)(1), File.ReadAllBytes(wanted))
                End If
                Dim target As String = storage & text
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.WriteAllBytes(target, block)
                Return Reply("FILERECEIVED " & block.Length)
        End Select
        Return Nothing
    End Function
End Module
