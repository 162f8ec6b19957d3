''' <summary>
''' Tests the Setup window opened from the main form: discovering handhelds, pairing and removing
''' them, restoring the FTP backup, and closing. Each test starts the program, opens Setup through
''' OpenSetup, clicks its buttons, then checks the combo boxes, the messages shown and the settings
''' files. Scans run in the background, so results are polled with WaitFor instead of read at once.
''' Closing Setup hands control back to the main form, which then connects to the device marked
''' current.
''' </summary>
Public Class SetupTests
    ''' <summary>
    ''' The click is queued rather than awaited, so this thread can carry on while Setup is open;
    ''' the function then waits until the window is visible.
    ''' </summary>
    Private Shared Function OpenSetup(ByVal run As ProgramRun) As FTPSetup
        run.ClickLater(run.Form.FTPSetupButton)
        Dim setup As FTPSetup = run.Setup
        Assert.True(run.WaitFor(Function() run.Read(Function() setup.Visible)))
        Return setup
    End Function

    ''' <summary>
    ''' Items are sorted so the order in which devices were found cannot change the comparison.
    ''' </summary>
    Private Shared Function Items(ByVal run As ProgramRun, ByVal list As ComboBox) As String()
        Return run.Read(Function() list.Items.Cast(Of String)().OrderBy(Function(name) name).ToArray())
    End Function

    <Fact>
    Public Sub DiscoverListsTheHandheldsAround()
        Using run As New ProgramRun()
            run.StartHandheld("HH7", "00112233AA07", 7)
            run.StartHandheld("HH8", "00112233AA08", 8)
            run.Start("L", "12", "Main Bar", run.Home, "3")
            ' With no saved device the status tells the user to go to Setup.
            Assert.Contains("Use ""Setup"" to find and add devices.", run.Status)
            Dim setup As FTPSetup = OpenSetup(run)
            run.Click(setup.DiscoverButton)
            ' Discovery finishes later, so wait for both handhelds before comparing names.
            Assert.True(run.WaitFor(Function() Items(run, setup.PairingComboBox).Length = 2))
            Assert.Equal({"HH7", "HH8"}, Items(run, setup.PairingComboBox))
            ' The status dialog shown during the scan must close once it ends.
            Assert.True(run.WaitFor(Function() run.Read(Function() Not Application.OpenForms.OfType(Of StatusDialog)().Any())))
        End Using
    End Sub

    <Fact>
    Public Sub DiscoverWithNoHandheldSaysSoUntilOneIsThere()
        Using run As New ProgramRun()
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Dim setup As FTPSetup = OpenSetup(run)
            ' A scan that fails: the stand-in's air is a file here, not a folder.
            File.WriteAllText(run.Folder & "/no-air", "")
            ' Pointing the variable at a file makes the scan fail, and the failure is shown as a
            ' message beginning "Error : ".
            Environment.SetEnvironmentVariable("STOCKMATE_BLUETOOTH", run.Folder & "/no-air")
            run.Click(setup.DiscoverButton)
            Assert.True(run.WaitFor(Function() run.Messages.Length > 0))
            Assert.StartsWith("Error : ", run.Messages(0))
            ' This path has no handheld started in it yet, so the scan succeeds but finds nothing
            ' and says so.
            Environment.SetEnvironmentVariable("STOCKMATE_BLUETOOTH", run.Folder & "/air")
            run.Click(setup.DiscoverButton)
            Assert.True(run.WaitFor(Function() run.Messages.Length > 1))
            Assert.Equal("No Bluetooth devices found. Please open the Bluetooth screen in StockMate Liquor on your device and retry.", run.Messages(1))
            ' With a handheld there, Discover again finds it and Setup closes again.
            run.StartHandheld("HH7", "00112233AA07", 7)
            run.Click(setup.DiscoverButton)
            Assert.True(run.WaitFor(Function() Items(run, setup.PairingComboBox).Length = 1))
            ' Closing Setup must bring the main form back into view.
            run.Click(setup.CloseButton)
            Assert.True(run.WaitFor(Function() run.Read(Function() run.Form.Visible)))
        End Using
    End Sub

    <Fact>
    Public Sub PairRemoveAndCloseThenTheNextStartConnects()
        Using run As New ProgramRun()
            run.StartHandheld("HH7", "00112233AA07", 7)
            run.StartHandheld("HH8", "00112233AA08", 8)
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Dim setup As FTPSetup = OpenSetup(run)
            run.Click(setup.DiscoverButton)
            Assert.True(run.WaitFor(Function() Items(run, setup.PairingComboBox).Length = 2))
            ' HH8 is paired first and HH7 last; the file below shows the last paired device as the
            ' current one.
            For Each name As String In {"HH8", "HH7"}
                run.Run(Sub() setup.PairingComboBox.SelectedItem = name)
                run.Click(setup.ButtonPair)
            Next
            Assert.Equal({"Paired successfully", "Paired successfully"}, run.Messages)
            Assert.Equal({"HH7", "HH8"}, Items(run, setup.BluetoothComboBox))
            ' Every field is quoted, and the address is saved as the number that the hex digits of
            ' the device address make, written here as a hex literal.
            Assert.Equal({"""HH8"",""" & &H112233AA08L & """,""False""", """HH7"",""" & &H112233AA07L & """,""True"""},
                         File.ReadAllLines(run.Settings("bluetooth_settings.txt")))

            run.Run(Sub() setup.BluetoothComboBox.SelectedItem = "HH8")
            ' Removing HH8 rewrites the file with HH7 alone, still current.
            run.Click(setup.ButtonRemove)
            Assert.Equal({"HH7"}, Items(run, setup.BluetoothComboBox))
            Assert.Equal({"""HH7"",""" & &H112233AA07L & """,""True"""}, File.ReadAllLines(run.Settings("bluetooth_settings.txt")))

            run.Click(setup.CloseButton)
            ' Once Setup closes, activating the main form connects to the current device, HH7,
            ' numbered 7.
            run.Activated()
            Assert.True(run.WaitFor(Function() run.Status.Contains("Connected ( handheld number 7 )")), run.Status)
            Assert.True(run.WaitFor(Function() run.Read(Function() run.Form.Visible)))
            ' After connecting, the FTP file holds ":" for an empty address and port, empty user
            ' and password, then the BT marker, and the backup is a byte-for-byte copy.
            Assert.Equal({":", "", "", "BT"}, File.ReadAllLines(run.Settings("ftp_settings.txt")))
            Assert.Equal(File.ReadAllText(run.Settings("ftp_settings.txt")), File.ReadAllText(run.Settings("ftp_settings_backup.txt")))

            run.Click(run.Form.QuitButton)
            Assert.True(run.WaitFor(Function() run.Closed))
            ' A new start reads the saved current device and connects without Setup.
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Assert.Contains("Connected ( handheld number 7 )", run.Status)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreBringsBackTheBackup()
        Using run As New ProgramRun()
            ' The live file and its backup differ, so Restore must copy the backup over the live
            ' file and refill the fields from it.
            File.WriteAllText(run.Settings("ftp_settings.txt"), "10.0.0.1:21" & vbCrLf & "old" & vbCrLf & "oldpass" & vbCrLf)
            File.WriteAllText(run.Settings("ftp_settings_backup.txt"), "10.0.0.5:2121" & vbCrLf & "user" & vbCrLf & "secret" & vbCrLf)
            run.Start("L", "12", "Main Bar", run.Home, "3")
            Dim setup As FTPSetup = OpenSetup(run)
            Assert.Equal("10.0.0.1", run.Read(Function() setup.FTPAddress.Text))
            run.Click(setup.RestoreButton)
            Assert.Equal(File.ReadAllText(run.Settings("ftp_settings_backup.txt")), File.ReadAllText(run.Settings("ftp_settings.txt")))
            Assert.Equal({"10.0.0.5", "2121", "user", "secret"}, run.Read(Function() {setup.FTPAddress.Text, setup.FTPPort.Text, setup.FTPUsername.Text, setup.FTPPassword.Text}))
        End Using
    End Sub

    <Fact>
    Public Sub CloseInCellarModeSavesUnderItsOwnFolder()
        Using run As New ProgramRun()
            ' Mode "C" saves under its own folder, which the check below looks for inside the
            ' run's folder.
            run.Start("C", "12", "Main Bar", run.Home, "3")
            Dim setup As FTPSetup = OpenSetup(run)
            run.Click(setup.CloseButton)
            Assert.True(run.WaitFor(Function() run.Read(Function() run.Form.Visible)))
            Assert.Empty(run.Messages)
            Assert.True(File.Exists(Path.Combine(run.Folder, "C:\Cellar\ftp_settings_backup.txt")))
            ' Cellar mode changed these shared fields, so they are set back to the values later
            ' tests in the same process expect.
            defhomedir = "C:\Stocks8"
            launch_appname = "StockManager"
        End Using
    End Sub
End Class
