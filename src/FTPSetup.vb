' Edits the FTP connection settings and the saved Bluetooth device list, and hides Main while the
' form is open. Discover switches the form into Bluetooth mode, and a BackgroundWorker scans for
' devices off the UI thread. Its completion handler fills the pairing list from the
' discoveredDevices field, and Pair searches that field by name to store a device in btsettings.
' Closing happens in two stages: FormClosing validates the address and port only when Bluetooth is
' unchecked, and can cancel the close. FormClosed then copies the text boxes into the shared FTP
' globals, saves them, refreshes the backup file and writes btsettings.
Imports System.ComponentModel
Imports InTheHand.Net
Imports InTheHand.Net.Bluetooth
Imports InTheHand.Net.Sockets
Imports System
Imports System.IO

Friend Class FTPSetup

    ''' <summary>
    ''' Filled by BTWorker_DoWork on the worker thread and read only afterwards, by the completion
    ''' handler and ButtonPair_Click; it stays Nothing until a scan has finished, which
    ''' ButtonPair_Click checks.
    ''' </summary>
    Dim discoveredDevices() As BluetoothDeviceInfo
    Dim pairedDevices() As BluetoothDeviceInfo
    ''' <summary>
    ''' Serves as the loop variable when scan results are listed.
    ''' </summary>
    Dim thisdevice As BluetoothDeviceInfo

    Private WithEvents BTWorker As New BackgroundWorker()

    ''' <summary>
    ''' Shared by the scan and the pairing step; the scan's dialog is disposed in
    ''' BTWorker_RunWorkerCompleted whether the scan failed or not.
    ''' </summary>
    Dim msgform As StatusDialog

    Private Sub FTPSetup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Loads the shared FTP globals into the boxes; FormClosed writes them back from the same
        ' boxes.
        FTPAddress.Text = FTP_Address
        FTPPort.Text = FTP_Port
        FTPUsername.Text = FTP_Username
        FTPPassword.Text = FTP_Password
        Main.Hide()

        Me.BringToFront()

        PairingComboBox.Items.Clear()
    End Sub

    Private Sub FTPSetup_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If BluetoothCheckBox.Checked And (PairingComboBox.SelectedItem <> "") Then
        Else
        End If

        ' save_ftp_settings takes no arguments, so the globals are updated before it is called.
        FTP_Address = FTPAddress.Text
        FTP_Port = FTPPort.Text
        FTP_Username = FTPUsername.Text
        FTP_Password = FTPPassword.Text

        Application.DoEvents()
        FTP_settings.save_ftp_settings()

        ' The backup is taken after the save, so it mirrors the settings just written, and
        ' RestoreButton returns to them.
        save_copy()

        btsettings.write()

        Main.loadBluetoothDevices()

    End Sub

    Private Sub CloseButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Deletes any old backup and copies ftp_settings.txt over it; any failure, such as a missing
    ''' settings file, is shown in a message box and the function exits.
    ''' </summary>
    Private Function save_copy() As Boolean
        On Error GoTo UpdateErr
        If file_exists(defhomedir & "\ftp_settings_backup.txt") Then
            Kill(defhomedir & "\ftp_settings_backup.txt")
        End If
        FileCopy(defhomedir & "\ftp_settings.txt", defhomedir & "\ftp_settings_backup.txt")
ExitHere:
        Exit Function
UpdateErr:
        MsgBox(Err.Description)
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Normalises the address in place, then checks that it is four numeric parts split at the
    ''' first three dots; on failure it shows a message and moves focus to the box. Example: "192.
    ''' 168.1.10" loses its space and splits into 192, 168, 1 and 10, so it passes; "10.0.0" leaves
    ''' str4 unset and fails.
    ''' </summary>
    Private Function FTPAddress_Validate() As Boolean

        Dim a, b As Short
        Dim Finished As Boolean
        Dim Str1, str2, str3, str4 As String

        Dim valid As Boolean = True

        FTPAddress.Text = Trim(FTPAddress.Text)

        a = 1
        Do While Not Finished
            ' The search restarts at the removed space's position because the text shifts left, so
            ' in "1  2" the second space moves to position 2 and is found again.
            a = InStr(a, FTPAddress.Text, " ") 'finds the first space
            If a <> 0 Then
                FTPAddress.Text = Strings.Left(FTPAddress.Text, a - 1) & Strings.Right(FTPAddress.Text, Len(FTPAddress.Text) - a)
            Else
                Finished = True
            End If
        Loop
        a = InStr(1, FTPAddress.Text, ".") 'finds the first dot
        If a = 0 Then
        Else
            Str1 = Strings.Left(FTPAddress.Text, a - 1)
            ' Each nested step continues only if a character follows the dot; otherwise the later
            ' parts stay Nothing.
            If a < Len(FTPAddress.Text) Then
                b = a
                a = InStr(a + 1, FTPAddress.Text, ".") 'finds the next dot
                If a = 0 Then

                Else
                    str2 = Mid(FTPAddress.Text, b + 1, a - b - 1)
                    If a < Len(FTPAddress.Text) Then
                        b = a
                        a = InStr(a + 1, FTPAddress.Text, ".") 'finds the next dot
                        If a = 0 Then

                        Else
                            str3 = Mid(FTPAddress.Text, b + 1, a - b - 1)
                            If a < Len(FTPAddress.Text) Then
                                str4 = Strings.Right(FTPAddress.Text, Len(FTPAddress.Text) - a)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Nothing compares equal to "" in VB, so any address with fewer than four parts stops
        ' here.
        If str4 = "" Then
            MsgBox("The Address must be four numbers separated by dots", MsgBoxStyle.Exclamation, "FTP")
            FTPAddress.Focus()
            valid = False
            Return valid
        End If

        If Not IsNumeric(Str1) Or Not IsNumeric(str2) Or Not IsNumeric(str3) Or Not IsNumeric(str4) Then
            MsgBox("The Address must be four numbers separated by dots", MsgBoxStyle.Exclamation, "FTP")
            FTPAddress.Focus()
            valid = False
            Return valid
        End If
        Return valid

    End Function

    ''' <summary>
    ''' Trims the text and removes every space; for numeric text it then drops the first dot and the
    ''' first comma, so "2,100" becomes "2100". Non-numeric text shows a message and takes focus.
    ''' </summary>
    Private Function FTPPort_Validate() As Boolean
        Dim Finished As Boolean
        Dim a As Short
        Dim valid As Boolean = True

        'get rid of any leading or trailing spaces
        FTPPort.Text = Trim(FTPPort.Text)
        'get rid of all the spaces
        a = 1
        Do While Not Finished
            a = InStr(a, FTPPort.Text, " ") 'finds the first space after
            If a <> 0 Then
                FTPPort.Text = Strings.Left(FTPPort.Text, a - 1) & Strings.Right(FTPPort.Text, Len(FTPPort.Text) - a)
            Else
                Finished = True
            End If
        Loop

        If IsNumeric(FTPPort.Text) Then
            a = InStr(1, FTPPort.Text, ".") 'find a decimal point
            If a <> 0 Then
                FTPPort.Text = Strings.Left(FTPPort.Text, a - 1) & Strings.Right(FTPPort.Text, Len(FTPPort.Text) - a)
            End If
            a = InStr(1, FTPPort.Text, ",") 'find a comma
            If a <> 0 Then
                FTPPort.Text = Strings.Left(FTPPort.Text, a - 1) & Strings.Right(FTPPort.Text, Len(FTPPort.Text) - a)
            End If
        Else
            MsgBox("The Port must be numeric", MsgBoxStyle.Exclamation, "FTP")
            FTPPort.Focus()
            valid = False
        End If

        ' Rechecked so that the result reflects the text after stripping.
        If Not IsNumeric(FTPPort.Text) Then
            valid = False
        End If
        Return valid

    End Function

    ''' <summary>
    ''' Does nothing when there is no backup. Otherwise it replaces the settings file with the
    ''' backup, reloads the globals through get_ftp_settings and copies them into the boxes; errors
    ''' are shown through ErrorToString.
    ''' </summary>
    Private Sub RestoreButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RestoreButton.Click

        On Error GoTo UpdateErr
        If file_exists(defhomedir & "\ftp_settings_backup.txt") Then 'is there a backup file
            If file_exists(defhomedir & "\ftp_settings.txt") Then
                Kill(defhomedir & "\ftp_settings.txt") 'get rid of the current file
            End If
            FileCopy(defhomedir & "\ftp_settings_backup.txt", defhomedir & "\ftp_settings.txt") 'put the backup file in its place
            Application.DoEvents()
            FTP_settings.get_ftp_settings()
            Application.DoEvents()
            'refresh the screen
            FTPAddress.Text = FTP_Address
            FTPPort.Text = FTP_Port
            FTPUsername.Text = FTP_Username
            FTPPassword.Text = FTP_Password
        Else
            GoTo ExitHere
        End If
ExitHere:
        Exit Sub
UpdateErr:
        MsgBox(ErrorToString())
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Bluetooth mode enables the device picker and locks the FTP fields; switching it off unlocks
    ''' them and requests cancellation of BTWorker. Setting Checked here also raises CheckedChanged.
    ''' </summary>
    Private Sub switchBluetooth(ByVal _on As Boolean)
        BluetoothCheckBox.Checked = _on
        PairingComboBox.Enabled = _on
        FTPAddress.Enabled = Not _on
        FTPPort.Enabled = Not _on
        FTPUsername.Enabled = Not _on
        FTPPassword.Enabled = Not _on
        If _on = False Then
            BTWorker.WorkerSupportsCancellation = True
            BTWorker.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so it stores its results in fields instead of touching controls;
    ''' an exception thrown here reaches the completion handler as e.Error. DiscoverDevices blocks
    ''' until the inquiry ends.
    ''' </summary>
    Private Sub BTWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BTWorker.DoWork
        Using btClient As BluetoothClient = New BluetoothClient()

            'Get Discovered and Paired devices
            Me.discoveredDevices = btClient.DiscoverDevices().ToArray()
            Me.pairedDevices = btClient.PairedDevices.ToArray()
        End Using
    End Sub
    Private Sub BTWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BTWorker.RunWorkerCompleted
        msgform.Dispose()
        If e.Error IsNot Nothing Then
            switchBluetooth(False)
            MsgBox("Error : " & e.Error.Message)
            Exit Sub
        End If
        ' If the scan finds nothing, Bluetooth mode is switched off so that the FTP fields become
        ' editable again.
        PairingComboBox.Items.Clear()
        'Show nearby devices
        If Me.discoveredDevices.Length = 0 Then
            'failed to find any device through scanning
            switchBluetooth(False)
            MsgBox("No Bluetooth devices found. Please open the Bluetooth screen in " & app_name & " on your device and retry.")
        Else
            For Each thisdevice In discoveredDevices
                PairingComboBox.Items.Add(thisdevice.DeviceName)
                ' Each device found refreshes its stored name, keyed by its 64-bit address, and
                ' the saved list is rebuilt so that renamed entries show at once.
                btsettings.updateName(thisdevice.DeviceAddress.ToInt64, thisdevice.DeviceName)
                loadBluetoothDevices()
            Next

            ' Reselects the previously chosen device by name; if several entries match, the last
            ' one stays selected.
            For Each cb_item As String In PairingComboBox.Items
                If cb_item = BTDeviceName Then
                    PairingComboBox.SelectedItem = cb_item
                End If
            Next
        End If
    End Sub

    Private Sub BluetoothCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BluetoothCheckBox.CheckedChanged


    End Sub

    ''' <summary>
    ''' getBTDevices treats a Nothing result as Bluetooth being unavailable.
    ''' </summary>
    Public Function getActiveRadio() As BluetoothRadio
        Return BluetoothRadio.Default
    End Function


    Private Sub getBTDevices()
        Try
            'get the available bluetooth radio on device
            Dim radio As BluetoothRadio = getActiveRadio()

            If IsNothing(radio) Then
                switchBluetooth(False)
                MsgBox("Please enable bluetooth")
                Exit Sub
            End If

            ' RunWorkerAsync throws while a scan is still busy, so a second Discover lands in the
            ' Catch before it makes a dialog, and switches Bluetooth off.
            BTWorker.RunWorkerAsync()

            ' The completion handler disposes this dialog; that handler is raised through the UI
            ' message loop, so it cannot run before this method has created the dialog.
            msgform = New StatusDialog()
            msgform.setText("Find Bluetooth Devices", "Scanning")
            msgform.Show()
        Catch ex As Exception
            MsgBox("Error : " & ex.Message)
            switchBluetooth(False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts in Bluetooth mode with the saved devices listed, and clears the picker text so that
    ''' no stale name shows before a scan.
    ''' </summary>
    Private Sub FTPSetup_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        BluetoothCheckBox.Checked = True
        loadBluetoothDevices()
        PairingComboBox.Text = ""
    End Sub

    ''' <summary>
    ''' Validation runs only in FTP mode, and either failing check cancels the close. Both checks
    ''' always run, so both messages can appear. Main.autoLogin is set even when the close is
    ''' cancelled.
    ''' </summary>
    Private Sub FTPSetup_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Main.loadBluetoothDevices()

        If BluetoothCheckBox.Checked <> True Then
            If Not FTPAddress_Validate() Then
                e.Cancel = True
            End If
            If Not FTPPort_Validate() Then
                e.Cancel = True
            End If
        End If

        Main.autoLogin = True
    End Sub

    ''' <summary>
    ''' Removes the selected device from btsettings by name and from the list, then selects the
    ''' first remaining entry and refreshes Main's list.
    ''' </summary>
    Private Sub ButtonRemove_Click(sender As Object, e As EventArgs) Handles ButtonRemove.Click
        If BluetoothComboBox.Items.Count > 0 AndAlso BluetoothComboBox.SelectedIndex >= 0 Then
            btsettings.remove(BluetoothComboBox.SelectedItem)
            BluetoothComboBox.Items.RemoveAt(BluetoothComboBox.SelectedIndex)
        End If
        If BluetoothComboBox.Items.Count = 0 Then
            BluetoothComboBox.Items.Clear()
        End If
        If BluetoothComboBox.Items.Count > 0 Then
            BluetoothComboBox.SelectedIndex = 0
        End If
        Main.loadBluetoothDevices()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from btsettings, whose names, current and addresses lists share an index.
    ''' The last entry flagged current is selected and sets BTDeviceID and BTDeviceName; if none is
    ''' flagged, the globals keep their values.
    ''' </summary>
    Public Sub loadBluetoothDevices()
        BluetoothComboBox.Items.Clear()
        Dim current As Long
        Dim isCurrent As Boolean = False
        For i As Long = 0 To btsettings.names.Count - 1
            BluetoothComboBox.Items.Add(btsettings.names(i))
            If btsettings.current(i) = True Then
                current = i
                isCurrent = True
            End If
        Next
        If isCurrent = True Then
            BluetoothComboBox.SelectedIndex = current
            BTDeviceID = btsettings.addresses(current)
            BTDeviceName = btsettings.names(current)
        End If
    End Sub

    Private Sub DiscoverButton_Click(sender As Object, e As EventArgs) Handles DiscoverButton.Click
        'discover
        switchBluetooth(True)
        getBTDevices()
    End Sub

    ''' <summary>
    ''' Matches discovered devices by display name. An already authenticated device is stored
    ''' directly; any other is stored only if PairRequest succeeds. A failed pairing shows no
    ''' message, and nothing happens if no scan has completed.
    ''' </summary>
    Private Sub ButtonPair_Click(sender As Object, e As EventArgs) Handles ButtonPair.Click
        msgform = New StatusDialog()
        msgform.setText("Setup Bluetooth Device", "Pairing devices")
        msgform.Show()
        Application.DoEvents()
        If discoveredDevices IsNot Nothing Then
            For Each device As BluetoothDeviceInfo In discoveredDevices
                If device.DeviceName = PairingComboBox.SelectedItem Then
                    BluetoothDevice = device
                    BTDeviceName = device.DeviceName
                    BTDeviceID = device.DeviceAddress.ToUInt64
                    Dim thisaddress As New BluetoothAddress(BTDeviceID)
                    If device.Authenticated = True Then
                        ' Concatenating with "" stores the address as decimal text.
                        btsettings.add(BTDeviceName, "" & BTDeviceID, True)
                        BluetoothComboBox.Items.Add(BTDeviceName)
                        BluetoothComboBox.SelectedIndex = BluetoothComboBox.Items.Count - 1
                    Else
                        If BluetoothSecurity.PairRequest(thisaddress, "5436363") = True Then
                            btsettings.add(BTDeviceName, "" & BTDeviceID, True)
                            BluetoothComboBox.Items.Add(BTDeviceName)
                            BluetoothComboBox.SelectedIndex = BluetoothComboBox.Items.Count - 1
                            MsgBox("Paired successfully")
                        End If
                    End If

                End If
            Next
        End If

        msgform.Dispose()
    End Sub

End Class
