''' <summary>
''' Tests that the Bluetooth device list keeps each device's name, address and current flag in step,
''' and that the list survives in its settings file. Saved() builds a fresh BluetoothSettings for
''' every check, so each assertion sees what earlier calls left behind rather than one object's
''' memory. The facts cover adding, renaming, choosing and removing devices, reading a quoted name
''' at the next start, and moving a device out of the old FTP settings file.
''' </summary>
Public Class SettingsTests
    ''' <summary>
    ''' Each row becomes "name,address,current", where the row index pairs the three lists.
    ''' </summary>
    Private Shared Function Saved() As String()
        Dim settings As New BluetoothSettings()
        Return settings.names.Select(Function(name, row) name & "," & settings.addresses(row) & "," & settings.current(row)).ToArray()
    End Function

    <Fact>
    Public Sub BluetoothSettingsKeepOneCurrentDeviceInTheFile()
        Using run As New ProgramRun()
            Dim settings As New BluetoothSettings()
            settings.add("HH1", "1", True)
            ' Adding HH2 as current clears HH1's flag, so at most one row is current, and
            ' BTDeviceName follows it.
            settings.add("HH2", "2", True)
            Assert.Equal({"HH1,1,False", "HH2,2,True"}, Saved())
            Assert.Equal("HH2", BTDeviceName)
            ' The address "1" already exists, so this renames that row instead of adding one, and
            ' False leaves HH2 current.
            settings.add("Renamed", "1", False)
            settings.updateName(2, "Bar")
            Assert.Equal({"Renamed,1,False", "Bar,2,True"}, Saved())
            settings.setCurrent(0)
            Assert.Equal({"Renamed,1,True", "Bar,2,False"}, Saved())
            ' Removing the current row passes the current flag to the one device left.
            settings.remove("Renamed")
            Assert.Equal({"Bar,2,True"}, Saved())
        End Using
    End Sub

    <Fact>
    Public Sub ANameWithQuotesIsReadBackAtTheNextStart()
        Using run As New ProgramRun()
            Dim settings As New BluetoothSettings()
            settings.add("Tom's ""Bar"" handheld", "1", True)
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Assert.Empty(run.Messages)
            Assert.Equal({"Tom's ""Bar"" handheld"}, run.Read(Function() run.Form.BluetoothComboBox.Items.Cast(Of String)().ToArray()))
        End Using
    End Sub

    <Fact>
    Public Sub OldFtpSettingsHandTheirDeviceToTheBluetoothSettings()
        Using run As New ProgramRun()
            ' The six old lines are host:port, user, password, the BT marker, the device name and
            ' its address; reading them splits host from port at the colon, moves the device into
            ' the Bluetooth list as current, and rewrites the file with only the first three
            ' lines.
            File.WriteAllText(run.Settings("ftp_settings.txt"), String.Join(vbCrLf, "10.0.0.5:2121", "user", "secret", "BT", "HH7", "73588255419"))
            get_ftp_settings()
            Assert.Equal({"10.0.0.5", "2121", "user", "secret"}, {FTP_Address, FTP_Port, FTP_Username, FTP_Password})
            Assert.Equal({"HH7,73588255419,True"}, Saved())
            Assert.Equal({"10.0.0.5:2121", "user", "secret"}, File.ReadAllLines(run.Settings("ftp_settings.txt")))
        End Using
    End Sub
End Class
