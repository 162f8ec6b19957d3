''' <summary>
''' Stores the HomeDir path in link.txt inside the fixed defhomedir folder. get_settings takes the
''' file's first trimmed line and uses defhomedir if the file is missing, the line is blank or the
''' path does not exist. It tells the user when it picks another path or falls back. save_settings
''' overwrites the file with HomeDir. Errors are shown in a message box.
''' </summary>
Module settings
    Function get_settings() As Short

        On Error GoTo err_

        ' FileClose with no arguments closes every file opened with FileOpen, so file number 1 is
        ' free to reuse.
        FileClose()

        Dim filename As String
        Dim homedir_network As String

        filename = defhomedir & "\link.txt"

        If file_exists(filename) Then

            FileOpen(1, defhomedir & "\link.txt", OpenMode.Input)
            homedir_network = LineInput(1)
            homedir_network = Trim(homedir_network)
            FileClose()

            If IsDBNull(homedir_network) Or homedir_network = "" Then

                homedir_network = defhomedir

            End If


            If path_exists(homedir_network) Then

                If homedir_network <> defhomedir Then
                    MsgBox("Network path set to  " & vbCr & vbCr & homedir_network, MsgBoxStyle.Information, productname)
                End If

                HomeDir = homedir_network

            Else
                MsgBox("Network path not found  " & vbCr & vbCr & homedir_network & vbCr & vbCr & "defaulting to " & defhomedir, MsgBoxStyle.Exclamation, productname)
                HomeDir = defhomedir


            End If

        Else
            HomeDir = defhomedir

        End If

exit_:
        FileClose()

        Exit Function
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Function

    Function save_settings() As Short

        On Error GoTo err_

        FileClose()

        FileOpen(1, defhomedir & "\link.txt", OpenMode.Output)

        PrintLine(1, HomeDir)

exit_:
        FileClose()

        Exit Function
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Function
End Module
