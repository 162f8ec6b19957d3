Imports System
Imports System.IO
Imports System.Net
Imports InTheHand.Net
Imports InTheHand.Net.Sockets
Imports InTheHand.Net.Bluetooth

Module FTP_settings
    Function get_ftp_settings() As Short
        Dim h As String
        Dim i As Short
        Dim f1 As TextReader

        On Error GoTo out

        If My.Computer.FileSystem.FileExists(defhomedir & "\ftp_settings.txt") Then
            Dim contents As String
            f1 = My.Computer.FileSystem.OpenTextFileReader(defhomedir & "\ftp_settings.txt")
            contents = f1.ReadToEnd
            f1.Close()
            Dim addressparts() As String = Split(contents, vbNewLine)

            If addressparts.Length > 0 Then

                h = addressparts(0)
                ' Splits at the first colon, e.g. "myhost:21" gives i = 7, so the address is the
                ' left 6 characters "myhost" and the port is the right 9 - 7 = 2 characters "21";
                ' only the port is trimmed in this case.
                i = InStr(1, h, ":")
                If i <> 0 Then
                    FTP_Address = Left(h, i - 1)
                    FTP_Port = Trim(Right(h, Len(h) - i))
                Else
                    FTP_Address = Trim(h)
                End If
            End If

            If addressparts.Length > 1 Then
                h = addressparts(1)
                FTP_Username = Trim(h)
            End If

            If addressparts.Length > 2 Then
                h = addressparts(2)
                FTP_Password = Trim(h)
            End If

            If addressparts.Length > 3 Then
                h = addressparts(3)
                If IsNothing(h) Then
                Else
                    If h = "BT" Then
                    Else
                    End If
                End If
            End If

            If addressparts.Length > 4 Then
                h = addressparts(4)
                If IsNothing(h) Then
                    BTDeviceName = ""
                Else
                    BTDeviceName = h
                End If
            End If

            If addressparts.Length > 5 Then
                h = addressparts(5)
                If IsNothing(h) Then
                    BTDeviceID = 0
                Else
                    ' A non-numeric or empty sixth line makes Long.Parse throw, which jumps to the
                    ' error handler and leaves the Bluetooth values unset.
                    BTDeviceID = Long.Parse(h)
                End If
                ' The device is registered only when both a non-zero ID and a non-empty name were
                ' read.
                If BTDeviceID <> 0 And BTDeviceName <> "" Then
                    btsettings = New BluetoothSettings
                    btsettings.add(BTDeviceName, BTDeviceID.ToString, True)
                End If
                ' Rewrites the file with only its first three lines, so the Bluetooth name and ID
                ' read above are not found again on later calls.
                Dim f2 As TextWriter
                f2 = My.Computer.FileSystem.OpenTextFileWriter(defhomedir & "\ftp_settings.txt", False)
                f2.WriteLine(addressparts(0))
                f2.WriteLine(addressparts(1))
                f2.WriteLine(addressparts(2))
                f2.Close()
            End If

        Else
            FTP_Address = ""
            FTP_Port = ""
            FTP_Username = ""
            FTP_Password = ""
            BTDeviceID = 0
            BTDeviceName = ""
            save_ftp_settings()
        End If

done:
        Exit Function

out:
        If Not IsNothing(f1) Then f1.Close()
        MsgBox(Err.Description)
        Resume done
        Resume Next

    End Function

    Function save_bluetooth_settings()

        If My.Computer.FileSystem.FileExists(defhomedir & "\bluetooth_settings.txt") Then

        Else

        End If

    End Function

    ''' <summary>
    ''' Writes the current address:port, username and password, then a connection type line, to the
    ''' settings file using file number 1.
    ''' </summary>
    Function save_ftp_settings() As Short
        On Error GoTo out

        ' FileClose with no arguments closes every file opened through FileOpen, so file number 1
        ' is free for the open that follows.
        FileClose()
        FileOpen(1, defhomedir & "\ftp_settings.txt", OpenMode.Output)
        PrintLine(1, FTP_Address & ":" & FTP_Port)
        PrintLine(1, FTP_Username)
        PrintLine(1, FTP_Password)


        ' isBluetooth is fixed at False, so the fourth line written is always "BT".
        Dim isBluetooth As Boolean = False
        If isBluetooth Then
            PrintLine(1, "FTP") ' ftp
        Else
            PrintLine(1, "BT") 'bluetooth
        End If

closefile:
        FileClose()
        Exit Function
out:
        MsgBox(Err.Description)
        Resume closefile
        Resume Next
    End Function

    Function ftp_dir(ByVal folder As String, ByVal flagErrors As Boolean) As String()
        Dim names As New List(Of String)

        Dim reqFTP As FtpWebRequest
        Dim lineStr As String
        Dim retval As Boolean = False

        Dim server_url As String = "FTP://" & FTP_Address & ":" & FTP_Port & folder

        reqFTP = CType(WebRequest.Create(server_url), FtpWebRequest)
        reqFTP.Method = WebRequestMethods.Ftp.ListDirectory
        reqFTP.KeepAlive = False
        reqFTP.Credentials = New NetworkCredential(FTP_Username, FTP_Password)
        Try

            retval = False

            Dim response As FtpWebResponse = CType(reqFTP.GetResponse(), FtpWebResponse)
            Dim responseStream As Stream = response.GetResponseStream()
            Dim reader As New StreamReader(responseStream)

            lineStr = reader.ReadLine()
            Do While Not lineStr Is Nothing

                names.Add(lineStr)

                lineStr = reader.ReadLine()
            Loop
            reader.Close()
            response.Close()

            Return names.ToArray()
        Catch ex As WebException
            Dim message As String

            If flagErrors Then
                Dim ftpResponse As FtpWebResponse = TryCast(ex.Response, FtpWebResponse)
                Dim statusCode As FtpStatusCode = FtpStatusCode.Undefined
                ' statusCode stays Undefined when the server gave no FTP response, such as when
                ' the connection itself failed, which is reported as a wrong address or port.
                If ftpResponse IsNot Nothing Then statusCode = ftpResponse.StatusCode

                If statusCode = FtpStatusCode.NotLoggedIn Then
                    Main.update_status("Incorrect username or password")
                    message = "Login to " & FTP_Address & " incorrect username or password"
                    Call add_to_audit_trail(message)
                End If

                If statusCode = FtpStatusCode.Undefined Then
                    Main.update_status("The server address or port number is incorrect, or the FTP server is not running on the device.")
                    message = "Login to " & FTP_Address & " failed"
                    Call add_to_audit_trail(message)
                End If
                retval = True
                message = ex.Message
                ' A 550 "file unavailable" reply is treated as an empty folder, so the caller gets
                ' an empty array rather than Nothing.
                If statusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then
                    'no files in folder
                    retval = False
                End If
            End If

            message = "ftp_dir " & folder & " " & ex.ToString
            Call add_to_audit_trail(message)

        End Try
        reqFTP = Nothing

        ' Nothing is returned only when flagErrors is True and the failure was not the
        ' empty-folder case; with flagErrors False a failure yields whatever names were collected,
        ' normally none.
        If retval Then
            Return Nothing
        Else
            Return names.ToArray
        End If


    End Function

    ''' <summary>
    ''' Returns True only when the server accepted the delete; any exception counts as failure, and
    ''' ftp_deletefolder uses that False result to detect that an entry is a folder.
    ''' </summary>
    Function ftp_deletefile(ByVal filename As String, ByVal flagErrors As Boolean) As Boolean
        Dim retval As Boolean = False
        Dim reqFTP As FtpWebRequest = Nothing
        Dim response As FtpWebResponse = Nothing

        Dim server_url As String = "FTP://" & FTP_Address & ":" & FTP_Port & filename
        Try

            reqFTP = CType(WebRequest.Create(server_url), FtpWebRequest)
            reqFTP.KeepAlive = False
            reqFTP.Method = WebRequestMethods.Ftp.DeleteFile
            reqFTP.Credentials = New NetworkCredential(FTP_Username, FTP_Password)


            response = CType(reqFTP.GetResponse(), FtpWebResponse)
            response.Close()
            retval = True

        Catch ex As Exception
            If flagErrors Then
                Main.update_status("Failed to delete file " & filename)
                Call add_to_audit_trail("Failed to delete file " & filename)
            End If
        End Try

        Return retval
    End Function

    Function ftp_sendfile(ByVal server_filename As String, ByVal local_filename As String) As Boolean

        Return Main.BTSendFile(server_filename, local_filename)

    End Function

    ''' <summary>
    ''' Tries the upload while attempt is below 3, so at most two attempts are made, each with a new
    ''' WebClient, and every failed attempt is written to the audit trail.
    ''' </summary>
    Function ftp_sendfile_binary(ByVal server_filename As String, ByVal local_filename As String) As Boolean
        Dim retval As Boolean = False

        Dim attempt As Integer = 1
        While attempt < 3 And retval = False
            Using client As WebClient = New WebClient
                client.Credentials = New NetworkCredential(FTP_Username, FTP_Password)


                Try
                    client.UploadFile("FTP://" & FTP_Address & ":" & FTP_Port & server_filename, local_filename)
                    retval = True
                Catch ex As Exception
                    Dim message As String = "Send failed " & server_filename & " attempt " & attempt & " " & ex.ToString
                    Call add_to_audit_trail(message)
                    attempt = attempt + 1
                End Try
            End Using
        End While

        ' The status line is updated only after both attempts have failed.
        If retval = False Then
            Main.update_status("Failed to send file " & server_filename)
        End If

        Return retval

    End Function

    Function ftp_getfile(ByVal server_filename As String, ByVal local_filename As String) As Boolean
        Return Main.BTGetFile(server_filename, local_filename)
    End Function


    Function ftp_createfolder(ByVal folder As String, ByVal flagErrors As Boolean) As Boolean
        Dim retval As Boolean = False
        Dim reqFTP As FtpWebRequest = Nothing
        Dim response As FtpWebResponse = Nothing


        Dim server_url As String = "FTP://" & FTP_Address & ":" & FTP_Port & folder
        Dim attempt As Integer = 1
        ' Repeats up to the shared retries count; if retries is 0 or less no request is made and
        ' False is returned.
        While attempt <= retries And retval = False
            Try

                reqFTP = CType(WebRequest.Create(server_url), FtpWebRequest)
                reqFTP.KeepAlive = False
                reqFTP.Method = WebRequestMethods.Ftp.MakeDirectory
                reqFTP.Credentials = New NetworkCredential(FTP_Username, FTP_Password)
                response = CType(reqFTP.GetResponse(), FtpWebResponse)

                response.Close()
                retval = True
            Catch ex As Exception
                If flagErrors Then
                    Main.update_status(ex.ToString)
                    Call add_to_audit_trail("Failed to create folder " & folder & " attempt " & attempt & " " & ex.ToString)
                End If
                attempt = attempt + 1
            End Try
        End While
        ' The final status message replaces the per-attempt exception text that was shown during
        ' the retries.
        If retval = False And flagErrors = True Then
            Main.update_status("Failed to create folder " & folder)
        End If


        Return retval
    End Function

    ''' <summary>
    ''' Deletes a folder tree: each listed entry is first tried as a file, and when that fails it is
    ''' treated as a subfolder and emptied recursively before the folder itself is removed.
    ''' </summary>
    Function ftp_deletefolder(ByVal foldername As String, ByVal flagErrors As Boolean) As Boolean
        Dim retval As Boolean = False

        Dim foldercontents As String() = ftp_dir(foldername, flagErrors)
        ' When the listing returns Nothing, no delete is attempted and the function ends without
        ' setting a result, so it returns the Boolean default False.
        If foldercontents IsNot Nothing Then

            For Each f As String In foldercontents
                If f = "." Or f = ".." Or f = "" Then
                Else
                    ' Nested calls pass False for flagErrors, so failures inside subfolders are
                    ' not reported and their results are ignored; only the outer RemoveDirectory
                    ' result is returned.
                    If ftp_deletefile(foldername & "/" & f, False) Then
                    Else
                        ftp_deletefolder(foldername & "/" & f, False)
                    End If
                End If
            Next

            Dim reqFTP As FtpWebRequest = Nothing
            Dim response As FtpWebResponse = Nothing

            Dim server_url As String = "FTP://" & FTP_Address & ":" & FTP_Port & foldername
            Try

                reqFTP = CType(WebRequest.Create(server_url), FtpWebRequest)
                reqFTP.KeepAlive = False
                reqFTP.Method = WebRequestMethods.Ftp.RemoveDirectory
                reqFTP.Credentials = New NetworkCredential(FTP_Username, FTP_Password)
                response = CType(reqFTP.GetResponse(), FtpWebResponse)
                response.Close()

                retval = True
            Catch ex As Exception

                If flagErrors Then
                    Main.update_status("Failed to delete folder " & foldername)
                    Call add_to_audit_trail("Failed to delete folder " & foldername)
                End If
                retval = False
            End Try
            Return retval
        End If
    End Function

End Module
