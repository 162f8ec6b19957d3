' Checks the disk for files and writable folders, and keeps the list of known Bluetooth devices in
' bluetooth_settings.txt under defhomedir. BluetoothSettings holds three parallel lists, where
' index i of names, addresses and current describes one device, so every change touches all three.
' The constructor loads the file, and each editing method rewrites it through write. The entry
' flagged current is copied to BTDeviceID and BTDeviceName on load and by add.
Imports InTheHand.Net
Imports InTheHand.Net.Bluetooth
Imports System.IO

Module files
    ''' <summary>
    ''' Dir with the Hidden attribute also matches hidden files and returns an empty string when
    ''' nothing matches; errors 53 and 76 (file or path not found) give False without a message.
    ''' </summary>
    Public Function file_exists(ByRef fname As String) As Short
        ' Parameters: File to find
        ' Returns: TRUE/FALSE

        On Error GoTo FileExistError

        'Uses Dir to see if the file is available
        If Dir(fname, FileAttribute.Hidden) <> "" Then
            file_exists = True ' File exists
        Else
            file_exists = False ' Doesn't exist
        End If


FileExistEnd:
        Exit Function

FileExistError:
        If Err.Number <> 53 And Err.Number <> 76 Then MsgBox(Err.Description)
        Resume FileExistEnd
        Resume Next
    End Function

    ''' <summary>
    ''' Checks that a folder exists and is writable by creating, closing and deleting a file named
    ''' 1234.1234 in it; any failure skips the True assignment and leaves False.
    ''' </summary>
    Public Function path_exists(ByRef pname As String) As Short
        ' Parameters: Path to check  ' Returns: TRUE/FALSE

        Dim lFileNum As Short
        On Error GoTo FileExistError

        lFileNum = 1

        FileOpen(lFileNum, pname & "\1234.1234", OpenMode.Output)
        FileClose(lFileNum)
        Kill(pname & "\1234.1234")
        path_exists = True
        Exit Function

FileExistError:
        If Err.Number <> 76 And Err.Number <> 53 Then MsgBox(Err.Description)
        Resume Leave1
        Resume Next
Leave1:


    End Function

End Module

    Public Class BluetoothSettings

        Public names As List(Of String)
        Public addresses As List(Of Int64)
        Public current As List(Of Boolean)
        Private btfilename As String = defhomedir & "\bluetooth_settings.txt"
        Public Sub New()
            names = New List(Of String)
            addresses = New List(Of Int64)
            current = New List(Of Boolean)

            ' With no settings file the lists stay empty and the global device fields keep their
            ' values.
            If File.Exists(btfilename) Then
                Dim parser As New FileIO.TextFieldParser(btfilename)
                parser.TextFieldType = FileIO.FieldType.Delimited
                parser.Delimiters = New String() {","}
                parser.HasFieldsEnclosedInQuotes = True
                While Not parser.EndOfData
                    Try
                        ' Each line holds a name, a numeric address and True or False; only
                        ' malformed quoting is caught, so a bad number or a missing field raises
                        ' an exception out of the constructor.
                        Dim fields As String() = parser.ReadFields
                        names.Add(fields(0))
                        addresses.Add(Int64.Parse(fields(1)))
                        current.Add(Boolean.Parse(fields(2)))
                        ' When several lines are flagged current, the last one sets the global
                        ' device fields.
                        If current(current.Count - 1) Then
                            BTDeviceID = addresses(current.Count - 1)
                            BTDeviceName = names(current.Count - 1)
                        End If
                    Catch ex As FileIO.MalformedLineException
                        MsgBox("Error in bluetooth settings file")
                        If Debugger.IsAttached Then Stop
                    End Try
                End While
                parser.Close()
            End If

        End Sub

        Public Sub write()
            ' The whole file is rewritten from the lists. Every field is quoted, and quotes in a
            ' name doubled, so names containing commas or quotes read back through the
            ' quoted-field parser.
            If File.Exists(btfilename) Then File.Delete(btfilename)
            Dim writer As New StreamWriter(btfilename)
            For ctr As Int64 = 0 To names.Count - 1
                ' For the name Kitchen "A", address 123 and True, this writes "Kitchen
                ' ""A""","123","True".
                writer.WriteLine("""" & names(ctr).Replace("""", """""") & """,""" & addresses(ctr) & """,""" & current(ctr) & """")
            Next
            writer.Close()
        End Sub

        ''' <summary>
        ''' Overwrites every entry that matches by name or by address; when selected is set, the
        ''' same pass clears each other flag, and the address string must be numeric to be stored as
        ''' Int64.
        ''' </summary>
        Public Sub add(ByVal name As String, ByVal address As String, ByVal selected As Boolean)
            'clear flag
            Dim found As Boolean = False
            For ctr As Int64 = 0 To names.Count - 1
                If selected Then
                    current(ctr) = False
                End If
                If names(ctr) = name Or addresses(ctr) = address Then
                    names(ctr) = name
                    addresses(ctr) = address
                    current(ctr) = selected
                    found = True
                End If
            Next
            If Not found Then
                names.Add(name)
                addresses.Add(address)
                current.Add(selected)
            End If
            write()
            If selected Then
                BTDeviceName = name
                BTDeviceID = address
            End If
        End Sub
        Public Sub remove(ByVal name As String)
            'find index
            Dim found As Boolean = False
            Dim ctr As Int64 = 0
            ' After Exit For, ctr still holds the matching index used by RemoveAt below, so only
            ' the first entry with that name is removed.
            For ctr = 0 To names.Count - 1
                If names(ctr) = name Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                Dim wasCurrent As Boolean = current(ctr)
                names.RemoveAt(ctr)
                addresses.RemoveAt(ctr)
                current.RemoveAt(ctr)
                ' Keeps one entry flagged when the current device is removed; the global device
                ' fields are not changed here.
                If wasCurrent And current.Count > 0 Then
                    'make the first remaining the current
                    current(0) = True
                End If
            End If
            write()
        End Sub

        ''' <summary>
        ''' l is a zero-based index: for three entries and l = 1 the flags become False, True,
        ''' False, and an out-of-range l clears them all.
        ''' </summary>
        Public Sub setCurrent(ByVal l As Long)
            For ctr As Int64 = 0 To current.Count - 1
                current(ctr) = False
                If ctr = l Then
                    current(ctr) = True
                End If
            Next
            write()
        End Sub

        ''' <summary>
        ''' Renames every entry with that address and rewrites the file even when none matched.
        ''' </summary>
        Public Sub updateName(ByVal deviceID As Int64, ByVal newname As String)
            For ctr As Int64 = 0 To addresses.Count - 1
                If addresses(ctr) = deviceID Then
                    names(ctr) = newname
                End If
            Next
            write()
        End Sub

    End Class
