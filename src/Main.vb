' Moves stock-count data between a PC outlet folder and a handheld Android app over a Bluetooth
' stream, in a form started with command-line arguments. Main_Shown reads the mode, outlet and
' home folder, builds the PC and handheld folder names, loads the known devices and calls Login.
' Login connects and starts the Connector thread running startConnection. Each action sends text
' commands through BTSendMessage, then BTWait polls the shared bt_wait flag while the Connector
' thread parses replies into shared fields such as hh_num, tidydone, flagfileexists and
' fileTransferDone. File names come from arrays filled by set_product_files, so it must run with
' the current handheld number and food or liquor mode before any send or retrieve.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Runtime.InteropServices
Imports ICSharpCode.SharpZipLib.Checksum
Imports System.Net.Sockets
Imports InTheHand.Net.Bluetooth
Imports InTheHand.Net.Sockets
Imports InTheHand.Net
Imports System.Net.NetworkInformation

''' <summary>
''' Shared globals such as btclient, connectorRunning, bt_wait, targetfile and hh_num are read and
''' written both by the UI thread and by the Connector thread through plain assignments.
''' </summary>
Friend Class Main
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' FileIn and FileOut hold the last source and destination paths built by retrieve_file,
	''' copy_programs and copy_auths.
	''' </summary>
	Dim FileIn As String
	Dim FileOut As String
	''' <summary>
	''' inpath is the local source folder that send_file reads from. send_files, copy_programs,
	''' copy_auths and check_count_files each set it to a different folder before use, so a
	''' send_file call must come after send_files has set it.
	''' </summary>
	Dim inpath As String
	''' <summary>
	''' retrieve_files sets this to HomeDir\hhcomms\ and retrieve_file appends outletdir_PC to it.
	''' check_count_files and copy_files_to_outlet declare their own outpath, which hides this field
	''' inside them.
	''' </summary>
	Dim outpath As String
	''' <summary>
	''' Main_Shown sets both outlet folder names from OutletID. For outlet 12 the PC name is
	''' "out12\" with a trailing backslash, so file names can be appended directly, and the handheld
	''' name is "out12".
	''' </summary>
	Dim outletdir_PC As String
	Dim outletdir_AN As String
	''' <summary>
	''' The handheld app's files folder for the current mode, set in Main_Shown. send_file and
	''' retrieve_file put outletdir_AN beneath it.
	''' </summary>
	Dim home_path_AN As String
	''' <summary>
	''' Name tables indexed by slot. Slots 0 to Z_Max_Bars hold per-bar names, and slots 31 to 34
	''' hold config, sections or audit, change and money names. HH_ arrays are for liquor, HF_
	''' arrays are for food, and PC_Q_Files holds the PC-side names, which carry the handheld
	''' number.
	''' </summary>
	Dim HH_P_Files(38) As String
	Dim HH_CO_Files(38) As String
	Dim PC_Q_Files(35) As String
	Dim HH_Q_Files(35) As String
	Dim HH_Q_BU_Files(35) As String
	Dim HF_P_Files(38) As String
	Dim HF_CO_Files(38) As String
	Dim HF_Q_Files(35) As String
	Dim HF_Q_BU_Files(35) As String
	''' <summary>
	''' set_product_files fills slot 1 with the auth file, slot 2 with the "hhnum" marker for the
	''' handheld and slot 3 with the mode's APK. copy_auths uses slots 1 and 2, and copy_programs
	''' uses slot 3.
	''' </summary>
	Dim DownloadFiles(12) As String
	''' <summary>
	''' retrieve_file increments this when its output file exists after the fetch. retrieve_files
	''' treats zero as nothing retrieved.
	''' </summary>
	Dim filescopied As Short
	Dim tidying As Boolean
	Dim canceltidy As Boolean
    ''' <summary>
    ''' Held as a string. get_hh_num sets it to 0, then the Connector thread replaces it from an
    ''' "HHNUM n" reply. It is converted implicitly wherever a number is needed, which works because
    ''' Option Strict is Off.
    ''' </summary>
    Dim hh_num As String
    Dim ftp_string As String
	Dim link_failure As Boolean
	Dim incorrect_username As Boolean
	Dim incorrect_password As Boolean
	Dim debugging As Boolean
    Dim starting As Boolean
    ''' <summary>
    ''' The Connector thread writes this on a FLAGFILEEXISTS reply, and check_flag_file reads it
    ''' after its wait.
    ''' </summary>
    Dim flagfileexists As Boolean
    ''' <summary>
    ''' Prefix under which copy_programs and copy_auths build the app folder paths for the APK and
    ''' auth uploads.
    ''' </summary>
    Public AndroidRoot As String = "/android/data/"
    ''' <summary>
    ''' Read once in Main_Activated, which clears it and starts Timer1 to run Login.
    ''' </summary>
    Public autoLogin As Boolean = False

    ''' <summary>
    ''' BringProcessToFront acts on the main window handle of the given process through three User32
    ''' calls.
    ''' </summary>
    Public Class WindowHelper
        <DllImport("User32.dll")>
        Private Shared Function SetForegroundWindow(ByVal handle As IntPtr) As Boolean
        End Function

        <DllImport("User32.dll")>
        Private Shared Function ShowWindow(ByVal handle As IntPtr, ByVal nCmdShow As Integer) As Boolean
        End Function

        <DllImport("User32.dll")>
        Private Shared Function IsIconic(ByVal handle As IntPtr) As Boolean
        End Function

        ''' <summary>
        ''' The Win32 ShowWindow command that restores a minimized window to its previous size and
        ''' position.
        ''' </summary>
        Const SW_RESTORE As Integer = 9

        Public Shared Sub BringProcessToFront(ByVal process As Process)
            Dim handle As IntPtr = process.MainWindowHandle
            ' A minimized window is restored first, so SetForegroundWindow brings a visible window
            ' forward rather than only activating its taskbar entry.
            If IsIconic(handle) Then
                ShowWindow(handle, SW_RESTORE)
            End If
            SetForegroundWindow(handle)
        End Sub
    End Class

    ''' <summary>
    ''' KeyPreview on the form lets Escape reach this handler whichever control has focus.
    ''' </summary>
    Private Sub Main_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode

		If tidying Then
			If KeyCode = Keys.Escape Then
                canceltidy = True
            End If
        End If

	End Sub

	Private Sub Main_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    End Sub
    Private Sub Main_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    ''' <summary>
    ''' While logged in, Send is enabled when the outlet's not-sent marker file exists in the
    ''' staging folder, or when the device drop-down is visible, which means two or more devices.
    ''' send_files deletes the marker after a successful send, so with one device Send stays
    ''' disabled until the marker exists again. The warning is shown only while Login runs, because
    ''' only Login sets starting. The config_logged_in branch disables the same three buttons as the
    ''' logged-out branch.
    ''' </summary>
    Private Sub set_button_status()
        If logged_in Then
            If file_exists(HomeDir + "\hhcomms\" + outletdir_PC + notsent_filename) Then
                SendButton.Enabled = True
            Else
                If BluetoothComboBox.Visible = False Then
                    SendButton.Enabled = False
                    If starting Then
                        update_status("Warning - you've already sent product data or you haven't done a 'Prepare Data'")
                    End If
                Else
                    SendButton.Enabled = True
                End If
            End If


            RetrieveButton.Enabled = True
            TidyButton.Enabled = True
        ElseIf config_logged_in Then
            SendButton.Enabled = False
            RetrieveButton.Enabled = False
            TidyButton.Enabled = False


        Else
            SendButton.Enabled = False
            RetrieveButton.Enabled = False
            TidyButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the setup form closes, and Show then makes this form visible again.
    ''' </summary>
    Private Sub FTPSetupButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FTPSetupButton.Click
        FTPSetup.ShowDialog()
        Show()
    End Sub

    ''' <summary>
    ''' Clicking the image reconnects through the same path as the Login button, including its error
    ''' handling.
    ''' </summary>
    Private Sub Image1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Image1.Click
        LoginButton_Click(LoginButton, New EventArgs())
    End Sub

    ''' <summary>
    ''' Error 5 is treated as a failed connection. Resume exit_ clears the error and always
    ''' restores the cursor.
    ''' </summary>
    Private Sub LoginButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LoginButton.Click
        'Attempts to connect to app
        On Error GoTo err_
        wait_cursor(True)
        Login()
exit_:
        wait_cursor(False)
        Exit Sub
err_:
        If Err.Number = 5 Then
            update_status("Cannot connect to server. Check your network connection and server address.")
            FTP_Connected = False
        Else
            MsgBox(Err.Description)
        End If
        Resume exit_
        Resume Next
    End Sub

    ''' <summary>
    ''' The debugging flag makes send_file, retrieve_file, copy_programs and copy_auths log each
    ''' file name. retrieve_file also logs the elapsed milliseconds for each fetch.
    ''' </summary>
    Private Sub Picture1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture1.Click
        'Toggles debugging mode
        debugging = Not debugging
        If debugging Then
            update_status("DEBUG ON")
        Else
            update_status("DEBUG OFF")
        End If

    End Sub

    ''' <summary>
    ''' After confirmation, this sends TIDY and waits up to 500 seconds, which is 5000 polls of 100
    ''' ms on the UI thread. The Connector thread sets tidydone and numbertidied from a "TIDYDONE n"
    ''' reply. For example, "TIDYDONE 3" shows "Tidy finished" and "TIDYDONE 0" shows "No data on
    ''' handheld". With no reply, neither message appears.
    ''' </summary>
    Private Sub TidyButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TidyButton.Click
        On Error GoTo err_
        Dim msg As String

        msg = "This removes ALL client data from StockMate (Live and Backups)" + vbCr + vbCr +
              "Have you retrieved all counts from the tablet?" + vbCr + vbCr +
              "Do you want to continue?"
        If MessageBox.Show(msg, "Tidy StockMate Data", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            numbertidied = 0
            tidydone = False

            If connectorCheck() = False Then Exit Sub

            update_status("***************************")
            hh_num = get_hh_num()
            update_status("Deleting data from " & hh_num & " ...")
            ' bt_wait is raised before the command is sent, so a fast reply that clears it cannot
            ' be overwritten by setting it afterwards.
            bt_wait = True
            BTSendMessage("TIDY")
            BTWait(500)
            If tidydone Then
                If numbertidied = 0 Then
                    update_status("No data on handheld")
                Else
                    update_status("Tidy finished")
                End If
            End If
        End If
' Reached after a normal finish and, through Resume, after an error. It hides the progress
' controls, restores the cursor and clears tidying.
exit_:
        OutletLabel.Visible = False
        OutProgress.Visible = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        tidying = False
        OutProgress.Text = ""
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next

    End Sub

    ''' <summary>
    ''' Sends SENDAPP, then uploads the APK for the current mode, flips doing_food and uploads the
    ''' other mode's APK, then flips the flag back. set_product_files runs after each flip because
    ''' copy_programs reads the APK name from DownloadFiles(3), which depends on doing_food. The
    ''' last call restores the names for the starting mode.
    ''' </summary>
    Private Sub DownloadButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DownloadButton.Click
        On Error GoTo err_
        Dim msg As String
        'Copies program to handheld

        msg = "This copies the StockMate App to your Android device." + vbCr + vbCr + "Do you want to continue?"
        If MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Send App") = MsgBoxResult.Yes Then


            If connectorCheck() Then
                BTSendMessage("SENDAPP")

                Call add_to_audit_trail("Send App")
                Call update_status("***************************")
                Call update_status("Connected to StockMate")

                '** set flag so that the PC files point to the correct files if liquor or food
                Call set_product_files(1)
                '** Call the actual download process
                Call download_programs()

                '** Change the food/liquor flag
                doing_food = Not doing_food
                '** set flag so that the PC files point to the correct files if liquor or food
                Call set_product_files(1)
                '** Call the actual download process
                Call download_programs()
                '** Change the food/liquor flag
                doing_food = Not doing_food

                Call set_product_files(1)
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If
exit_:
        Exit Sub
err_:
        ' Error 53, file not found, resumes at the statement after the failing one. Any other
        ' error is shown, and the handler leaves through exit_.
        If Err.Number = 53 Then
            Resume Next
        End If
        MsgBox(Err.Description)
        Resume exit_

    End Sub

    ''' <summary>
    ''' Sending passes three gates in order. check_flag_file must not be declined, check_file_dates
    ''' must accept the staging files' age, and get_hh_num must return a nonzero handheld number.
    ''' Only then are the names built for that number and send_files called.
    ''' </summary>
    Private Sub SendButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SendButton.Click
        On Error GoTo err_
        Dim msg As String
        'Sends all product files to handheld
        msg = "This will overwrite the product files " + _
            "already on " & app_name & " for this outlet." + vbCr + vbCr + _
            "Do you want to continue?"
        If MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Send Products") = MsgBoxResult.Yes Then
            wait_cursor(True)
            filescopied = 0
            add_to_audit_trail("Send Products")
            If check_flag_file() <> 0 Then
                If check_file_dates() Then
                    If get_hh_num() <> 0 Then
                        ' CShort turns the reply string into the number used in the PC-side names.
                        ' For example, "7" gives PC_Q_Files entries such as "hh7_count1.txt".
                        set_product_files(CShort(hh_num))
                        send_files()
                        If Not check_files_sent() Then
                            update_status("***************************")
                            update_status("Re-sending files " + vbCrLf)
                            send_files()
                        End If
                    Else
                        add_to_audit_trail("Invalid StockMate, couldn't get handheld number")
                        update_status("Couldn't get handheld number from device. Please try again.")
                    End If
                End If
            End If
        End If
exit_:
        wait_cursor(False)
        Exit Sub
err_:
        If Err.Number = 53 Then
            Resume Next
        End If
        MsgBox(Err.Description)
        Resume exit_
    End Sub
    ''' <summary>
    ''' This handler asks for no confirmation. check_count_files, called from retrieve_files,
    ''' prompts before existing counts are overwritten.
    ''' </summary>
    Private Sub RetrieveButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RetrieveButton.Click
        On Error GoTo err_
        'Gets count files from handheld and puts them in "hhcomms" directory.
        'The Android program then copies them to the "transfer" folder

        wait_cursor(True)
        filescopied = 0
        add_to_audit_trail("Retrieve Count")
        If get_hh_num() <> 0 Then
            set_product_files(CShort(hh_num))
            retrieve_files()
        Else
            add_to_audit_trail("Invalid StockMate, couldn't get handheld number")
            update_status("Couldn't get handheld number from device. Please try again.")
        End If
exit_:
        Call wait_cursor(False)
        Exit Sub
err_:
        If Err.Number = 53 Then
            Resume Next
        End If
        MsgBox(Err.Description)
        Resume exit_
    End Sub
    ''' <summary>
    ''' A file that is missing from inpath counts as sent, and False comes back only when
    ''' ftp_sendfile reports failure. For outlet 12, "hh_config.txt" goes from
    ''' HomeDir\hhcomms\out12\hh_config.txt to home_path_AN + "/out12/hh_config.txt".
    ''' </summary>
    Private Function send_file(ByVal filename As String) As Boolean
        Dim yes As Boolean = True
        If file_exists(inpath + filename) Then
            If debugging Then update_status(filename)
            If Not ftp_sendfile(home_path_AN + "/" + outletdir_AN + "/" + filename, inpath + filename) Then
                update_status("Error sending " + filename + ". Please try again")
                yes = False
            End If
        End If
        Return yes
    End Function
    ''' <summary>
    ''' The order is: ask the handheld to clear the outlet folder, announce SENDPRODUCTS with the
    ''' outlet, upload the mode's files and finish with DONE. stat_ok becomes -1 as soon as any
    ''' upload fails.
    ''' </summary>
    Private Sub send_files()
        On Error GoTo err_
        Dim i, stat_ok As Short

        wait_cursor(True)
        stat_ok = 0
        i = -1
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(2000)


        'Remove old data on handheld
        tidydone = False
        ' OUTLETTIDY waits up to 60 seconds for a TIDYDONE reply. Without one, the method returns
        ' before any upload, so the not-sent marker stays and Send remains available.
        bt_wait = True
        update_status("Removing old data")
        'added 04022013
        BTSendMessage("OUTLETTIDY " & outletdir_AN)
        BTWait(60)
        If tidydone = False Then
            update_status("Failed to delete outlet. Please retry.")
            Exit Sub
        End If

        '** Send message back
        BTSendMessage("SENDPRODUCTS " & OutletID)

        update_status("Sending ... ")
        ' inpath is set here because send_file reads it. Every send_file call below depends on
        ' this assignment.
        inpath = HomeDir & "\hhcomms\" & outletdir_PC


        ' The food mode has a single products file. The count order, master and barcodes files are
        ' sent only when present in the staging folder.
        If doing_food Then
            If send_file("hf_products1.txt") = False Then
                stat_ok = -1
            End If

            If send_file("hf_config.txt") = False Then
                stat_ok = -1
            End If
            If send_file("hf_sections.txt") = False Then
                stat_ok = -1
            End If

            If file_exists(inpath & "hf_count_order1.txt") Then
                If send_file("hf_count_order1.txt") = False Then
                    stat_ok = -1
                End If
            End If

            If file_exists(inpath & "hf_master.txt") Then
                If send_file("hf_master.txt") = False Then
                    stat_ok = -1
                End If
            End If

            If file_exists(inpath & "hf_barcodes.txt") Then
                If send_file("hf_barcodes.txt") = False Then
                    stat_ok = -1
                End If
            End If
        Else
            If send_file("hh_config.txt") = False Then
                stat_ok = -1
            End If
            If send_file("hh_sections.txt") = False Then
                stat_ok = -1
            End If
            If send_file("hh_subsections.txt") = False Then
                stat_ok = -1
            End If
            If file_exists(inpath & "hh_master.txt") Then
                If send_file("hh_master.txt") = False Then
                    stat_ok = -1
                End If
            End If
            If file_exists(inpath & "hh_barcodes.txt") Then
                If send_file("hh_barcodes.txt") = False Then
                    stat_ok = -1
                End If
            End If
            ' For a single bar, slot 1 names are used. Otherwise the loop runs from 0 to
            ' numberOfBars, so numberOfBars = 3 sends hh_products0.txt to hh_products3.txt, four
            ' files, plus any count order files present. This matches set_product_files, which
            ' fills slot 0 only when there is more than one bar.
            If numberOfBars = 1 Then
                If send_file("hh_products1.txt") = False Then
                    stat_ok = -1
                End If
                If file_exists(inpath & "hh_count_order1.txt") Then
                    If send_file("hh_count_order1.txt") = False Then
                        stat_ok = -1
                    End If
                End If
            Else
                For i = 0 To numberOfBars
                    If send_file("hh_products" & i & ".txt") = False Then
                        stat_ok = -1
                    End If
                    If file_exists(inpath & "hh_count_order" & i & ".txt") Then
                        If send_file("hh_count_order" & i & ".txt") = False Then
                            stat_ok = -1
                        End If
                    End If
                Next
            End If

        End If

        ' stat_ok uses the 0 / -1 convention. Not 0 is -1, which is True, and Not -1 is 0, so this
        ' branch runs only when no upload failed.
        If (Not stat_ok) Then
            System.Threading.Thread.Sleep(2000)
            BTSendMessage("DONE")
            update_status(vbCrLf + "All files sent to StockMate ")
            add_to_audit_trail("Send products successful")
            productsSent = True

            ' Deleting the not-sent marker is what set_button_status checks. With a single device,
            ' Send then stays disabled.
            If file_exists(HomeDir + "\hhcomms\" + outletdir_PC + notsent_filename) Then
                Kill(HomeDir + "\hhcomms\" + outletdir_PC + notsent_filename)
            End If

            If BluetoothComboBox.Visible = False Then
                SendButton.Enabled = False

            End If
        Else
            MsgBox("Not all files were sent to StockMate ", MsgBoxStyle.Exclamation, "Send Products")
            add_to_audit_trail("Send products failed")
        End If

exit_:
        wait_cursor(False)
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next

    End Sub

    ''' <summary>
    ''' Each frame is a 4-byte message length, the UTF-8 message, STREAM_PREFIX, an 8-byte data
    ''' length of 1, one zero byte and the 8-byte Adler-32 of that byte. For "HHNUM", the header
    ''' length is 5. The checksum of a single zero byte is a = 1 and b = 1, so b * 65536 + a =
    ''' 65537. The declared type is Object: True after a write, False when BTDeviceID is 0, and
    ''' Nothing when the attempts run out. Callers here ignore the result.
    ''' </summary>
    Public Function BTSendMessage(ByVal msg As String)
        Dim attempt As Integer = 1
        Dim networkStream As NetworkStream
        Dim msgbytes As Byte()
        Dim checksum As Adler32

        ' A disconnected client is only reported here. connectorCheck decides whether to go on,
        ' and the Connect inside the loop reconnects when the Connector is still running.
        If btclient.Connected = False Then
            update_status("Not connected to Bluetooth device. Click on the Android robot to re-connect.")
        End If

        If connectorCheck() = False Then Exit Function

        ' At most two attempts. A connection-aborted socket error stops retrying, and any
        ' other socket error counts as one attempt. An exception with no inner SocketException
        ' reconnects through Login, which replaces btclient and btep, and counts as one attempt.
        While attempt < 3
            Try
                If BTDeviceID = 0 Then
                    Return False
                Else
                    ' The endpoint and client from Login are reused. They are created here only
                    ' when Nothing, for example after a device change in the drop-down has cleared
                    ' btclient.
                    Dim addr = New BluetoothAddress(BTDeviceID)
                    checksum = New Adler32()
                    If IsNothing(btep) Then
                        btep = New BluetoothEndPoint(addr, btguid, 0)
                    End If
                    If IsNothing(btclient) Then
                        btclient = New BluetoothClient()
                    End If
                    If btclient.Connected = False Then
                        btclient.Connect(btep)
                    End If
                    networkStream = btclient.GetStream()
                    Dim writer As New BinaryWriter(networkStream)

                    ' Write message
                    msgbytes = System.Text.Encoding.UTF8.GetBytes(msg)
                    ' BitConverter gives the Int32 in machine byte order, which is little-endian
                    ' on Windows PCs. That is the same layout BinaryReader.ReadInt32 reads on the
                    ' receiving side of this protocol.
                    writer.Write(BitConverter.GetBytes(msgbytes.Length))
                    writer.Write(msgbytes)

                    ' Write stream prefix
                    writer.Write(STREAM_PREFIX)

                    ' Write 1 byte data
                    Dim length As Long = 1
                    ' data(1) has two elements, both zero. With length 1, only the first is
                    ' written and checksummed.
                    Dim data(1) As Byte
                    data.Initialize()
                    writer.Write(length)
                    ' The payload goes straight to networkStream. Order is kept because
                    ' BinaryWriter passes each of its writes to the same stream immediately.
                    networkStream.Write(
                        data,
                        0,
                        length)
                    checksum.Update(New ArraySegment(Of Byte)(data, 0, length))
                    ' Adler32.Value is a Long, so the checksum takes 8 bytes. The reader reads it
                    ' back with ReadInt64.
                    writer.Write(checksum.Value)
                    writer.Flush()

                    Return True
                End If
            Catch ex As Exception
                If ex.InnerException IsNot Nothing AndAlso ex.InnerException.GetType = GetType(SocketException) Then
                    Dim soex As SocketException = CType(ex.InnerException, SocketException)
                    If soex.ErrorCode = SocketError.ConnectionAborted Then
                        attempt = 3
                        update_status("Connection lost")
                    Else
                        attempt += 1
                    End If
                Else
                    update_status("Send failed - retrying")
                    attempt += 1
                    Login()
                End If
            End Try
        End While
    End Function

    ''' <summary>
    ''' Frames the file like BTSendMessage, with the server file name as the header and the file
    ''' bytes as the data block. It then waits up to 10 seconds for a FILERECEIVED reply. Success
    ''' requires fileTransferDone and a reported size equal to the local length. A 20,000-byte file
    ''' goes out in chunks of 8192, 8192 and 3616 bytes. After two failed checks, the loop ends and
    ''' the function returns the Boolean default, False.
    ''' </summary>
    Public Function BTSendFile(ByVal server_filename As String, ByVal local_filename As String) As Boolean
        Dim attempt As Integer = 1
        Dim networkStream As NetworkStream
        Dim msgbytes As Byte()
        Dim checksum As Adler32

        If Not connectorCheck() Then Return False

        ' Cleared before sending, so a FILERECEIVED from an earlier transfer cannot be counted for
        ' this one.
        fileTransferDone = False

        While attempt < 3
            Try
                If BTDeviceID = 0 Then
                    Return False
                Else
                    Dim addr = New BluetoothAddress(BTDeviceID)
                    checksum = New Adler32()
                    If IsNothing(btep) Then
                        btep = New BluetoothEndPoint(addr, btguid, 0)
                    End If
                    If IsNothing(btclient) Then
                        btclient = New BluetoothClient()
                    End If
                    If btclient.Connected = False Then
                        btclient.Connect(btep)
                    End If
                    networkStream = btclient.GetStream()
                    Dim writer As New BinaryWriter(networkStream)

                    ' Write message
                    msgbytes = System.Text.Encoding.UTF8.GetBytes(server_filename)
                    writer.Write(BitConverter.GetBytes(msgbytes.Length))
                    writer.Write(msgbytes)

                    ' Write stream prefix
                    writer.Write(STREAM_PREFIX)

                    ' Write file data
                    Dim length As Long = New FileInfo(local_filename).Length
                    writer.Write(length)
                    Using reader As New FileStream(local_filename, FileMode.Open)
                        Dim sent As Long = 0
                        Dim buffer(8191) As Byte
                        While sent < length
                            Dim read As Integer = reader.Read(buffer, 0, Math.Min(CInt(length - sent), buffer.Length))
                            networkStream.Write(
                                buffer,
                                0,
                                read)
                            checksum.Update(New ArraySegment(Of Byte)(buffer, 0, read))
                            sent += read
                        End While
                        writer.Write(checksum.Value)
                    End Using
                    writer.Flush()

                    ' Wait for successful send    
                    bt_wait = True
                    BTWait(10)
                    If fileTransferDone = False Then
                        attempt += 1
                    ElseIf fileTransferSize <> length Then
                        attempt += 1
                    Else
                        Return True
                    End If
                End If
            Catch ex As Exception
                ' An exception reconnects through Login and returns False at once. Only a timeout
                ' or a size mismatch leads to the second attempt.
                update_status("Send failed - retrying")
                attempt += 1
                Login()
                Return False
            End Try
        End While

    End Function
    ''' <summary>
    ''' Keeps only the last two path segments, so a name ending "/out12/hh_count1.txt" becomes
    ''' "out12/hh_count1.txt". That is sent as "GETFILE#out12/hh_count1.txt#" plus the local path.
    ''' targetfile tells the Connector thread to write the next data block to that path, and a
    ''' NOFILE reply clears it so the block is discarded. The result is whether the local file
    ''' exists after the wait of up to 20 seconds.
    ''' </summary>
    Public Function BTGetFile(ByVal server_filename As String, ByVal local_filename As String) As Boolean

        Dim splitfile = Split(server_filename, "/")

        If Not connectorCheck() Then Return False

        ' The name must contain at least one "/". This indexing runs before the Try, so an error
        ' here reaches the caller.
        server_filename = splitfile(splitfile.Length - 2) + "/" + splitfile(splitfile.Length - 1)

        Try
            bt_wait = True
            targetfile = local_filename
            BTSendMessage("GETFILE#" + server_filename + "#" + local_filename)
            BTWait(20)
            Return file_exists(local_filename)
        Catch ex As Exception
            MsgBox("Error : " + ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds the handheld and PC paths and fetches through ftp_getfile. filescopied is counted
    ''' when the output file then exists. The function returns True whenever it returns, so the
    ''' caller's checks take their success branches and the real outcome shows in filescopied. For
    ''' outlet 12 and handheld 5, "hh_audit.txt" lands in HomeDir\hhcomms\out12\hh5_audit.txt.
    ''' </summary>
    Private Function retrieve_file(ByVal infile As String, ByVal outfile As String, ByVal dir_list As String()) As Boolean
        'Gets a count file. The file name is based on the count dir and the count number
        Dim yes As Boolean
        Dim tm As Date
        tm = Now

        yes = True
        FileIn = home_path_AN + "/" + outletdir_AN + "/" + infile
        FileOut = outpath + outletdir_PC + outfile
        If debugging Then update_status(infile)

        ftp_getfile(FileIn, FileOut)

        If file_exists(FileOut) Then
            filescopied = filescopied + 1
        End If
        If debugging Then update_status("Retrieving " & FileIn & " " & CInt((Now - tm).TotalMilliseconds) & "ms")

        Return yes
    End Function
    ''' <summary>
    ''' The order is: prompt about overwriting, make sure the staging folder exists, delete the old
    ''' staging count files, send RETRIEVECOUNT, fetch, send DONE, then clear the handheld flag and
    ''' copy to the outlet folder. The deletion comes before the fetch, so a file that exists
    ''' afterwards was produced by this run.
    ''' </summary>
    Private Sub retrieve_files()
        On Error GoTo err_
        Dim count_check As Short
        Dim data_check As Short
        Dim q_window As Short
        Dim file_list() As String
        Dim countpath As String

        wait_cursor(True)
        count_check = 0
        filescopied = 0

        outpath = HomeDir & "\hhcomms\"
        ' This is the outlet's own hhcomms folder, which copy_files_to_outlet fills.
        ' check_count_files compares it with the staging folder.
        countpath = HomeDir & "\out" & OutletID & "\hhcomms\"

        If Not check_count_files(countpath) Then Exit Sub

        ' outletdir_PC ("out12\") and outletdir_AN ("out12") name the same folder, so the check
        ' and MkDir refer to one path.
        If Not files.path_exists(outpath & outletdir_PC) Then MkDir(outpath & outletdir_AN)

        'AN: Remove all PC count files
        'Clear all PC count files
        Call delete_pc_quantities()


        'AN: Send message to Android to do the ftp of the count file to FTP Server

        If connectorCheck() Then
            'AN: Issue send File back to PC
            BTSendMessage("RETRIEVECOUNT " & OutletID)
        Else
            Exit Sub
        End If


        update_status("Retrieving ... ")

        If doing_food Then
            If retrieve_file("hf_count1.txt", "hf" & hh_num & "_count1.txt", file_list) Then
                count_check = 1
                If retrieve_file("hf_audit.txt", "hf" & hh_num & "_audit.txt", file_list) Then
                    If retrieve_file("hf_change.txt", "hf" & hh_num & "_change.txt", file_list) Then
                    Else
                        data_check = -1
                    End If
                Else
                    data_check = -1
                End If
            Else
                data_check = -1
            End If
        Else
            ' In liquor mode, the audit and change files are fetched before the counts. With
            ' numberOfBars = 3 and handheld 5, hh_count0.txt to hh_count3.txt are requested and
            ' saved as hh5_count0.txt to hh5_count3.txt.
            If retrieve_file("hh_audit.txt", "hh" & hh_num & "_audit.txt", file_list) Then
                retrieve_file("hh_change.txt", "hh" & hh_num & "_change.txt", file_list)

                If numberOfBars = 1 Then
                    If retrieve_file("hh_count1.txt", "hh" & hh_num & "_count1.txt", file_list) Then
                        count_check = 1
                    Else
                        data_check = -1
                    End If
                Else
                    For q_window = 0 To numberOfBars
                        If retrieve_file("hh_count" & q_window & ".txt", "hh" & hh_num & "_count" & q_window & ".txt", file_list) Then
                            count_check = count_check + 1
                        End If
                    Next
                End If
            Else
                data_check = -1
            End If
        End If

        Beep()
        BTSendMessage("DONE")
        ' data_check is never assigned unless a branch sets it, so it starts at 0, and Not 0 is
        ' -1. The test therefore depends on filescopied > 0 unless a branch set -1.
        If (filescopied > 0) And (Not data_check) Then
            ' DELETEFLAGFILE pairs with the FLAGFILEEXISTS query in check_flag_file, which runs
            ' before the next send.
            Call delete_flag_file()
            update_status("" & vbCrLf & "All files retrieved from StockMate")
            If count_check = 0 Then
                update_status("**** NO COUNT FILES RETRIEVED FROM STOCKMATE")
                add_to_audit_trail("No Count files retrieved")
            End If

            ' copy_files_to_outlet returns -1 when its loop completes, so any nonzero value counts
            ' as copied.
            If copy_files_to_outlet() <> 0 Then
                update_status("All files copied to " + launch_appname)
                MsgBox("You should now use " & vbCr & vbCr & "Read Stocks in " + launch_appname, MsgBoxStyle.Information, "Retrieve Count")
                add_to_audit_trail("Files retrieved successfully")
            Else
                update_status("Files not copied")
                add_to_audit_trail("Files not copied ")
            End If
        Else
            update_status("**** NO FILES RETRIEVED FROM STOCKMATE")
            add_to_audit_trail("No files retrieved")
        End If
exit_:
        wait_cursor(False)
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub
    ''' <summary>
    ''' Copies every named PC_Q_Files slot from 0 to 34, from HomeDir\hhcomms\out12\ to
    ''' HomeDir\out12\hhcomms\, for example hh5_count2.txt. Error 53 skips a missing file and
    ''' continues the loop. The function returns True (-1 as Short) when the loop ends and 0 after
    ''' any other error. The config name in slot 31 is copied too when present.
    ''' </summary>
    Private Function copy_files_to_outlet() As Short
        On Error GoTo err_
        Dim i As Short

        copy_files_to_outlet = 0
        Dim outpath As String = HomeDir & "\out" & OutletID & "\hhcomms"
        If Not files.path_exists(outpath) Then
            MkDir(HomeDir & "\out" & OutletID & "\hhcomms")
        End If
        'AN: get count file for this PC only
        For i = 0 To 34
            If PC_Q_Files(i) <> "" Then

                FileCopy(HomeDir & "\hhcomms\out" & OutletID & "\" & PC_Q_Files(i), HomeDir & "\out" & OutletID & "\hhcomms\" & PC_Q_Files(i))
            End If
        Next
        copy_files_to_outlet = True
exit_:
        Exit Function
err_:
        If Err.Number = 53 Then
            Resume Next
        End If
        MsgBox(Err.Description)
        Resume exit_
    End Function

    Private Sub download_programs()
        'copies programs to handheld
        On Error GoTo err_

        wait_cursor(True)


        copy_programs()
exit_:
        wait_cursor(False)
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub

    ''' <summary>
    ''' Like the app download, this runs copy_auths for both modes by flipping doing_food twice and
    ''' rebuilding the names each time. The Integer argument is passed to set_product_files' ByRef
    ''' Short parameter through a converted temporary, so hh_num itself is not changed.
    ''' </summary>
    Private Sub download_auths(ByVal hh_num As Integer)
        'copies authorisation files to handheld
        On Error GoTo err_

        wait_cursor(True)


        copy_auths()
        doing_food = Not doing_food
        set_product_files(hh_num)
        copy_auths()
        doing_food = Not doing_food
        set_product_files(hh_num)
exit_:
        wait_cursor(False)
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub

    Private Sub delete_HH_auths()

        On Error GoTo err_

exit_:
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub
    ''' <summary>
    ''' Uploads the mode's APK from HomeDir\hhprogs\. It also uploads the temporary settings copy
    ''' when create_ftp_settings_temp has made one. Dir returns an empty string when no file
    ''' matches, and okay follows the 0 / -1 convention.
    ''' </summary>
    Private Sub copy_programs()
        'sends new APK to handheld
        On Error GoTo err_
        Dim i, okay As Short
        okay = 0
        inpath = HomeDir + "\hhprogs\"
        Dim androiddir As String '' has to have stockmate in it.
        If doing_food Then
            androiddir = AndroidRoot + "/drabevo.stockmatef/files"
        Else
            androiddir = AndroidRoot + "/drabevo.stockmate/files"
        End If

        If doing_food Then
            update_status("Sending food ... ")
        Else
            update_status("Sending liquor ... ")
        End If

        i = 3
        If (Not Dir(inpath & DownloadFiles(i)) = "") Then
            FileIn = inpath & DownloadFiles(i)
            If debugging Then update_status(DownloadFiles(i))
            If Not ftp_sendfile(androiddir & "/" & DownloadFiles(i), FileIn) Then okay = -1
        Else
            update_status("File not found - " & inpath & DownloadFiles(i))
            okay = -1
        End If

        If file_exists(defhomedir + "\ftpsettings_tmp.txt") Then
            If Not ftp_sendfile(androiddir + "/ftpsettings.txt", defhomedir + "\ftpsettings_tmp.txt") Then
                okay = -1
            End If
        End If

        If (Not okay) Then
            Beep()
            update_status("App successfully sent to device")
            Beep()
            add_to_audit_trail("Send App successful")
        Else
            MsgBox("Not all files were sent to StockMate", MsgBoxStyle.Exclamation, "Send App")
            add_to_audit_trail("Send App failed")
        End If
exit_:
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub

    ''' <summary>
    ''' Uploads slots 1 and 2 of DownloadFiles, the mode's auth file and the "hhnum" marker for the
    ''' handheld, to the app folder.
    ''' </summary>
    Private Sub copy_auths()
        On Error GoTo err_
        Dim i, okay As Short
        okay = 0
        inpath = HomeDir + "\hhprogs\"
        Dim androiddir As String
        If doing_food Then
            androiddir = AndroidRoot + "/drabevo.stockmatef/files"
        Else
            androiddir = AndroidRoot + "/drabevo.stockmate/files"
        End If

        If doing_food Then
            update_status("Authorising food ... ")
        Else
            update_status("Authorising liquor ... ")
        End If

        For i = 1 To 2
            If (Not Dir(inpath & DownloadFiles(i)) = "") Then
                FileIn = inpath & DownloadFiles(i)
                If debugging Then update_status(DownloadFiles(i))

                If Not ftp_sendfile(androiddir & "/" & DownloadFiles(i), FileIn) Then okay = -1
            Else
                update_status("File not found - " & inpath & DownloadFiles(i))
                okay = -1
            End If
        Next
        If (Not okay) Then
            Beep()
            update_status("Authorisation sent.")
            Beep()
            add_to_audit_trail("Authorisation successful")
        Else
            MsgBox("Not all files were sent to StockMate", MsgBoxStyle.Exclamation, "Authorisation")
            add_to_audit_trail("Authorisation failed")
        End If
exit_:
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub

    ''' <summary>
    ''' Walks slots 0 to 34 and looks for names present both in the staging folder and in the outlet
    ''' folder given as outpath. Matching bars are listed as numbers in liquor mode and as "Count"
    ''' in food mode, then Audit Trail, Changes and Money. Found bars 1 and 2 plus audit give " Bars
    ''' 1 2 Audit Trail". The function returns -1 to proceed and 0 on Cancel or error.
    ''' </summary>
    Private Function check_count_files(ByRef outpath As String) As Short
        'this routine prompts if an existing count file is going to be overwritten

        On Error GoTo err_
        Dim f1, f2, f3 As Short
        Dim i As Short
        Dim msg As String
        Dim ok As Short


        check_count_files = 0
        ' FileClose with no arguments closes every file opened through FileOpen.
        FileClose()
        'AN: get files message
        If doing_food Then
            msg = "The following files have already been retrieved from this device " + vbCr + vbCr + "They will be overwritten" + vbCr + vbCr + " "
        Else
            msg = "The following files have already been retrieved from this device " + vbCr + vbCr + "They will be overwritten" + vbCr + vbCr + " Bars "
        End If
        inpath = HomeDir + "\hhcomms\"
        For i = 0 To 34
            FileIn = inpath & outletdir_PC & PC_Q_Files(i)
            If PC_Q_Files(i) <> "" AndAlso file_exists(FileIn) Then
                ' The config slot, 31, is left out of f1 and f2, so a config file alone never
                ' triggers the prompt.
                If i <> 31 Then f1 = -1
                FileOut = outpath & PC_Q_Files(i)
                If file_exists(FileOut) Then
                    If i <> 31 Then f2 = -1
                    If i <= Z_Max_Bars Then
                        ' f3 records that at least one bar was listed. When the config slot is
                        ' reached, " - None" is appended if none was.
                        f3 = -1
                        If doing_food Then
                            msg = msg + "Count" + vbCr
                        Else
                            msg = msg + " " + i.ToString()
                        End If
                    End If
                    If i = 31 Then

                        If (Not f3) Then msg = msg + " - None" + vbCr
                    ElseIf i = 32 Then
                        msg = msg + " Audit Trail " + vbCr
                    ElseIf i = 33 Then
                        msg = msg + " Changes " + vbCr
                    ElseIf i = 34 Then
                        msg = msg + " and Money " + vbCr
                    End If
                End If
            End If
        Next
        msg = msg + vbCr + vbCr
        ok = MsgBoxResult.Ok
        ' f2 is set only inside the staging-file test that also sets f1. The prompt therefore
        ' appears when any non-config file exists in both folders.
        If (f1 And f2) Then ok = MsgBox(msg + "Do you want to continue?", MsgBoxStyle.OkCancel, "Retrieve Count" & " - StockMate " + hh_num)
        If ok = MsgBoxResult.Ok Then
            'AN: Proceed to overwrite the file
            check_count_files = -1
        End If


exit_:
        FileClose()
        Exit Function
err_:
        If Err.Number = 53 Then

        End If
        Resume exit_
    End Function
    ''' <summary>
    ''' Returns the handheld number, or 0 when no HHNUM reply arrives within the 5-second wait. For
    ''' example, a reply of "HHNUM 7" makes it return 7.
    ''' </summary>
    Private Function get_hh_num() As Short
        'get the handheld number
        On Error GoTo err_

        get_hh_num = 0
        hh_num = 0


        'get the HHNum from Android, store in global variable which we read back here

        If connectorCheck() Then
            ' Reset just before asking, so a number left from an earlier reply is not taken as
            ' this one's answer.
            hh_num = 0
            bt_wait = True
            BTSendMessage("HHNUM")
            BTWait(5)
        End If

        get_hh_num = hh_num
        Exit Function
exit_:
        Exit Function
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Function

    ''' <summary>
    ''' time is in seconds and is polled in 100 ms steps, so BTWait(5) allows 50 polls, about 5
    ''' seconds. It returns early once bt_wait is False. It sleeps on the calling thread without
    ''' DoEvents.
    ''' </summary>
    Private Sub BTWait(ByVal time As Integer)
        time = time * 10
        Dim polls = 0
        Do While (bt_wait And (polls < time))
            System.Threading.Thread.Sleep(100)
            polls += 1
        Loop
    End Sub

    ''' <summary>
    ''' Error 53 resumes at the next Kill, so missing files are skipped one at a time. The audit,
    ''' change and money names are the mode's own, from set_product_files.
    ''' </summary>
    Private Sub delete_pc_quantities()
        On Error GoTo err_
        Dim i As Short
        update_status("Removing old files ...")
        ' Bar slots and slots 32 to 34 are deleted. Slot 31, the config name, is kept.
        For i = 0 To Z_Max_Bars
            Call Kill(HomeDir + "\hhcomms\" + outletdir_PC + PC_Q_Files(i))
        Next i
        Call Kill(HomeDir + "\hhcomms\" + outletdir_PC + PC_Q_Files(32))
        Call Kill(HomeDir + "\hhcomms\" + outletdir_PC + PC_Q_Files(33))
        Call Kill(HomeDir + "\hhcomms\" + outletdir_PC + PC_Q_Files(34))
exit_:
        Exit Sub
err_:
        If Err.Number = 53 Then
            Resume Next
        End If
        MsgBox(Err.Description)
        Resume exit_
    End Sub

    ''' <summary>
    ''' Returns -1 to continue the send. It returns 0 when the user declines after the handheld
    ''' reports the flag, or when the connection check fails.
    ''' </summary>
    Private Function check_flag_file() As Short
        'this function checks if files have been retrieved 
        On Error GoTo err_
        Dim msg As String

        If connectorCheck() Then
            bt_wait = True
            BTSendMessage("FLAGFILEEXISTS " & OutletID)
            BTWait(5)
            If flagfileexists Then
                msg = "The data for this outlet might not have been retrieved from StockMate" +
                      vbCr + vbCr + "Are you sure you want to continue?"
                If MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Send Products") = MsgBoxResult.Yes Then
                    check_flag_file = -1
                Else
                    update_status("Sending Cancelled")
                End If
            Else
                check_flag_file = -1
            End If
        Else
            GoTo exit_
        End If


exit_:
        Exit Function
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Function

    Private Function check_files_sent() As Boolean
        On Error GoTo err_


        Return True
exit_:
        Exit Function
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True (-1 as Short) when BTSendMessage raises no error. No reply is awaited.
    ''' </summary>
    Private Function delete_flag_file() As Short
        'delete the flag file on the handheld
        On Error GoTo err_

        BTSendMessage("DELETEFLAGFILE " & OutletID)

        delete_flag_file = True
exit_:
        Exit Function
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Function

    ''' <summary>
    ''' Warns when the mode's products1 file is more than two days old and returns False only if the
    ''' user answers No. A missing file passes. DateDiff by day counts midnights crossed, so a file
    ''' saved Monday 23:00 and checked Thursday 00:30 gives 3 and prompts.
    ''' </summary>
    Private Function check_file_dates() As Boolean
        Dim testfile As String
        If doing_food Then
            testfile = HomeDir + "\hhcomms\" + outletdir_PC + "hf_products1.txt"
        Else
            testfile = HomeDir + "\hhcomms\" + outletdir_PC + "hh_products1.txt"
        End If

        On Error GoTo err_
        check_file_dates = True
        Dim d As Date
        If file_exists(testfile) Then
            d = FileDateTime(testfile)
            If (DateDiff(DateInterval.Day, d, Now) > 2) Then
                If MsgBox("Files in the transfer folder are old" + vbCr + vbCr +
                    "Did you do a 'Prepare Data'?" + vbCr + vbCr +
                    "Continue?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Send Products") = MsgBoxResult.No Then
                    check_file_dates = False
                End If
            End If
        End If
exit_:
        Exit Function
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Function

    ''' <summary>
    ''' Fills the name tables for the current mode. For liquor with numberOfBars = 3 and hh_num = 5,
    ''' slots 0 to 3 get names such as hh_products2.txt and hh5_count2.txt, and the later bar slots
    ''' are blanked. With numberOfBars = 1, slot 0 is blanked and only slot 1 is named. The food
    ''' branch sets slot 1 and the fixed slots only.
    ''' </summary>
    Private Sub set_product_files(ByRef hh_num As Short)
        'sets the names of the product files
        On Error GoTo err_
        Dim i As Short
        If doing_food Then
            HF_P_Files(1) = "hf_products1.txt"
            HF_CO_Files(1) = "hf_count_order1.txt"
            PC_Q_Files(1) = "hf" & hh_num & "_count1.txt"
            HF_Q_Files(1) = "hf_count1.txt"
            HF_Q_BU_Files(1) = "hf_count1b.txt"
            HF_P_Files(2) = "hf_config.txt"
            HF_P_Files(3) = "hf_sections.txt"
            HF_Q_Files(2) = "hf_config.txt"
            HF_Q_Files(3) = "hf_audit.txt"
            HF_Q_Files(4) = "hf_change.txt"
            PC_Q_Files(31) = "hf_config.txt"
            PC_Q_Files(32) = "hf" & hh_num & "_audit.txt"
            PC_Q_Files(33) = "hf" & hh_num & "_change.txt"
            PC_Q_Files(34) = "hf" & hh_num & "_money.txt"
            DownloadFiles(1) = "hf_auth.txt"
            DownloadFiles(2) = "hhnum" & hh_num
            DownloadFiles(3) = "stockmatef.apk"
        Else
            For i = 0 To Z_Max_Bars
                ' Blank names are skipped by check_count_files and copy_files_to_outlet through
                ' their empty-name tests.
                If i > numberOfBars Or (numberOfBars = 1 And i = 0) Then
                    HH_P_Files(i) = ""
                    HH_CO_Files(i) = ""
                    PC_Q_Files(i) = ""
                    HH_Q_Files(i) = ""
                    HH_Q_BU_Files(i) = ""
                Else
                    HH_P_Files(i) = "hh_products" & i & ".txt"
                    HH_CO_Files(i) = "hh_count_order" & i & ".txt"
                    PC_Q_Files(i) = "hh" & hh_num & "_count" & i & ".txt"
                    HH_Q_Files(i) = "hh_count" & i & ".txt"
                    HH_Q_BU_Files(i) = "hh_count" & i & "b.txt"
                End If
            Next i

            HH_P_Files(31) = "hh_config.txt"
            HH_P_Files(32) = "hh_sections.txt"
            HH_P_Files(33) = "hh_subsections.txt"
            HH_Q_Files(31) = "hh_config.txt"
            HH_Q_Files(32) = "hh_audit.txt"
            HH_Q_Files(33) = "hh_change.txt"
            HH_Q_Files(34) = "hh_money.txt"
            PC_Q_Files(31) = "hh_config.txt"
            PC_Q_Files(32) = "hh" & hh_num & "_audit.txt"
            PC_Q_Files(33) = "hh" & hh_num & "_change.txt"
            PC_Q_Files(34) = "hh" & hh_num & "_money1.txt"
            DownloadFiles(1) = "hh_auth.txt"
            DownloadFiles(2) = "hhnum" & hh_num
            DownloadFiles(3) = "stockmate.apk"
        End If
exit_:
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only when ftp_dir lists more than two entries and one equals file_name exactly.
    ''' A Nothing listing, or one with two or fewer entries, returns False.
    ''' </summary>
    Private Function Android_Outlet_File_Exists(ByRef path_name As String, ByRef file_name As String) As Boolean
        Dim outlets() As String
        outlets = ftp_dir(path_name, True)

        If outlets Is Nothing Then
            Return False
        End If

        If outlets.Length > 2 Then
            For Each item As String In outlets
                If item = file_name Then
                    Return True
                End If
            Next
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Any listing that is not Nothing counts as an existing folder, even an empty one.
    ''' </summary>
    Private Function Android_Outlet_Folder_Exists(ByRef folder_name As String) As Boolean
        Dim outlets() As String
        outlets = ftp_dir(folder_name, True)

        If outlets Is Nothing Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends one line, with a line break, to the status box.
    ''' </summary>
    Public Sub update_status(ByRef newstring As String)
        Call StatusText.AppendText(newstring + vbCrLf)
    End Sub

    Private Sub QuitButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles QuitButton.Click
        Close()
    End Sub

    Public Sub wait_cursor(ByVal _on As Boolean)
        If _on Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Disposes any previous client, creates a new one, picks the service GUID and app name for the
    ''' mode, pairs with the chosen device and connects. It then starts the Connector thread, reads
    ''' the handheld number and records the result in the audit trail. Any exception marks the user
    ''' logged out. set_button_status runs either way, and starting is then cleared.
    ''' </summary>
    Public Sub Login()
        'connects to the handheld over Bluetooth

        starting = True
        Call StatusText.Clear()
        Call System.Windows.Forms.Application.DoEvents()

        Dim status As String

        Try
            If Not IsNothing(btclient) Then
                btclient.Close()
                btclient.Dispose()
            End If
            Threading.Thread.Sleep(200)
            btclient = New BluetoothClient()
            If doing_food Then
                btguid = food_guid
                app_name = "StockMate Food"
            Else
                btguid = liquor_guid
                app_name = "StockMate Liquor"
            End If

            Dim stat As String

            status = "Connecting to Bluetooth device " & BTDeviceName & "..."
            update_status(status)

            Dim radio As BluetoothRadio
            radio = FTPSetup.getActiveRadio()
            ' With no active Bluetooth radio, the sub returns before connecting. logged_in and the
            ' button states are left as they were.
            If IsNothing(radio) Then
                status = "Please enable Bluetooth on your PC"
                update_status(status)
                Exit Sub
            End If

            Dim addr = New BluetoothAddress(BTDeviceID)
            ' Asks the Bluetooth stack to pair with the device using the code's PIN string before
            ' the endpoint is built and connected.
            BluetoothSecurity.PairRequest(addr, "PAIRING_PIN")
            btep = New BluetoothEndPoint(addr, btguid, 0)
            If Not btclient.Connected Then
                btclient.Connect(btep)

                ' A background thread does not keep the process alive after the form closes.
                connector = New Threading.Thread(AddressOf startConnection)
                connector.Name = "Connector"
                connector.IsBackground = True
                connector.Start()
                ' These three pauses of 500 ms, each followed by DoEvents, give the Connector
                ' thread time to set connectorRunning. get_hh_num's connectorCheck needs that
                ' flag, or it reports a lost connection.
                System.Threading.Thread.Sleep(500)
                Application.DoEvents()
                System.Threading.Thread.Sleep(500)
                Application.DoEvents()
                System.Threading.Thread.Sleep(500)
                Application.DoEvents()
                logged_in = True
            Else
                logged_in = True
            End If

            get_hh_num()

            stat = "BT connection to " & BTDeviceName & " hhnum " & hh_num
            add_to_audit_trail(stat)
            If connectorCheck() Then
                status = "Connected ( handheld number " & hh_num & " )"
                update_status(status)
            End If
        Catch ex As Exception
            status = "Could not connect." + vbCrLf + "Please open the Bluetooth screen in " + app_name + " on your device then retry."
            update_status(status)
            logged_in = False
            status = "Failed BT connection to " & BTDeviceName
            add_to_audit_trail(status)

        End Try

        set_button_status()
        starting = False
    End Sub

    ''' <summary>
    ''' A header of 20,000 is read in chunks of at most 8192, 8192 and 3616 bytes. A read of 0 means
    ''' the stream ended, and the shorter array collected so far is returned.
    ''' </summary>
    Private Function ReadMessageBytes(ByVal reader As BinaryReader, ByVal count As Integer) As Byte()
        ' Reads up to count bytes, growing the buffer only as data arrives
        Using received As New MemoryStream()
            Dim chunk(8191) As Byte
            Dim remaining As Integer = count
            While remaining > 0
                Dim number_read As Integer = reader.Read(chunk, 0, Math.Min(chunk.Length, remaining))
                If number_read = 0 Then Exit While
                received.Write(chunk, 0, number_read)
                remaining -= number_read
            End While
            Return received.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Runs on the Connector thread for as long as the connection lasts. Each frame starts with an
    ''' Int32. A positive value is the byte length of a UTF-8 text reply, and a value equal to
    ''' STREAM_PREFIX starts a data block. The positive test comes first, so STREAM_PREFIX must not
    ''' be positive, or data blocks would be read as text. Any other value, a malformed reply, a
    ''' block cut short or a checksum mismatch ends the loop through the Catch and clears
    ''' connectorRunning. After that, connectorCheck fails for every action until Login runs again.
    ''' </summary>
    Private Sub startConnection()

        Try
            Dim networkStream As NetworkStream
            networkStream = btclient.GetStream()
            Dim reader As New BinaryReader(networkStream)
            Dim message As String = ""
            Dim msgbytes As Byte()
            connectorRunning = True

            Do While connectorRunning
                ' ReadInt32 blocks until 4 bytes arrive and reads them little-endian. BinaryReader
                ' reads only the bytes each numeric call needs, so the raw stream reads below
                ' continue at the right place.
                Dim headerLength As Integer = reader.ReadInt32()
                If headerLength > 0 Then
                    msgbytes = ReadMessageBytes(reader, headerLength)
                    message = System.Text.Encoding.UTF8.GetString(msgbytes)

                    If message.StartsWith("HHNUM") Then
                        ' A reply of "HHNUM 7" stores "7" in hh_num. get_hh_num reads it after its
                        ' wait.
                        hh_num = Integer.Parse(message.Split(" ")(1))
                    End If

                    If message.StartsWith("FLAGFILEEXISTS") Then
                        ' "FLAGFILEEXISTS 0" clears the flag, and any other number sets it.
                        If Integer.Parse(message.Split(" ")(1)) = 0 Then
                            flagfileexists = False
                        Else
                            flagfileexists = True
                        End If
                    End If

                    If message.StartsWith("TIDYDONE") Then
                        ' "TIDYDONE 4" sets tidydone and records 4 files tidied. Both TidyButton
                        ' and send_files read tidydone after their waits.
                        tidydone = True
                        Dim splitmsg() = message.Split(" ")
                        numbertidied = Integer.Parse(splitmsg(1))
                    End If

                    If message.StartsWith("NOFILE") Then
                        ' Clearing targetfile makes the next data block be read and checked but
                        ' not saved.
                        targetfile = ""
                    End If

                    If message.StartsWith("FILERECEIVED") Then
                        fileTransferSize = 0
                        fileTransferDone = True
                        ' Split with no arguments splits on whitespace, so "FILERECEIVED 20000"
                        ' sets the size to 20000. Any other token count leaves it 0, which
                        ' BTSendFile treats as a size mismatch.
                        Dim splitmsg() = message.Split
                        If splitmsg.Length = 2 Then
                            fileTransferSize = splitmsg(1)
                        End If
                    End If
                ElseIf headerLength = STREAM_PREFIX Then
                    ' A data block is an Int64 length, the raw bytes and an Int64 Adler-32 of
                    ' those bytes.
                    Dim dataLength = reader.ReadInt64()

                    Dim checksum As New Adler32

                    If targetfile <> "" Then
                        ' Write data to file
                        Using writer As New FileStream(targetfile, FileMode.Create)
                            ' Read and write data as a stream
                            Dim data(8191) As Byte
                            Dim received As Long = 0
                            While received < dataLength
                                Dim read_size As Long = dataLength - received
                                Dim number_read As Integer = networkStream.Read(data, 0, Math.Min(data.Length, CInt(read_size)))
                                ' A read of 0 means the connection closed mid-block. The thrown
                                ' exception ends the loop through the Catch.
                                If number_read = 0 Then Throw New EndOfStreamException()
                                writer.Write(data, 0, number_read)
                                checksum.Update(New ArraySegment(Of Byte)(data, 0, number_read))
                                received += number_read
                            End While
                        End Using
                    Else
                        ' Read data but don't save to file
                        Dim data(8191) As Byte
                        Dim received As Long = 0
                        While received < dataLength
                            Dim read_size As Long = dataLength - received
                            Dim number_read As Integer = networkStream.Read(data, 0, Math.Min(data.Length, CInt(read_size)))
                            If number_read = 0 Then Throw New EndOfStreamException()
                            checksum.Update(New ArraySegment(Of Byte)(data, 0, number_read))
                            received += number_read
                        End While
                    End If

                    ' Read final checksum
                    Dim finalsum = reader.ReadInt64()
                    ' A mismatch throws and stops the Connector loop. The file may already have
                    ' been written at this point.
                    If finalsum <> checksum.Value Then
                        Throw New Exception("Checksum does not match.")
                    End If

                    ' Cleared only after a complete, verified block. This releases BTWait, and
                    ' clearing targetfile keeps the next block from reusing the same path.
                    bt_wait = False
                    targetfile = ""
                Else
                    Throw New Exception("Unexpected value: " + headerLength.ToString())
                End If
            Loop
        Catch ex As Exception
            connectorRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the temporary copy with a fresh copy of the settings file. If the source is
    ''' missing, the copy is deleted and not recreated, so copy_programs skips the settings upload.
    ''' </summary>
    Public Sub create_ftp_settings_temp()
        'creates a temporary copy
        Dim from As String
        Dim [to] As String

        from = defhomedir + "\ftp_server_settings.txt"
        [to] = defhomedir + "\ftpsettings_tmp.txt"
        If IO.File.Exists([to]) Then
            IO.File.Delete([to])
        End If
        If IO.File.Exists(from) Then
            IO.File.Copy(from, [to])
        End If
    End Sub

    ''' <summary>
    ''' Reads the settings file through the Jet text driver. The folder is the data source and the
    ''' file name is the table. HDR=No makes the first row data, and FMT=Delimited splits on commas.
    ''' A missing or zero-length file first gets a default seven-field row appended. Error 5 shows
    ''' "No servers have been set up", and the table is returned with whatever was filled.
    ''' </summary>
    Public Function get_server_details() As System.Data.DataTable
        'this gets the FTP server details
        Dim constr, tablename As String
        Dim servers As System.Data.DataTable
        servers = New System.Data.DataTable
        tablename = "ftp_server_settings.txt"

        constr = "Provider=Microsoft.Jet.OLEDB.4.0;" + "Data Source=" + defhomedir + ";" + "Extended Properties=""text;HDR=No;FMT=Delimited"";"

        On Error GoTo err_

        If Not file_exists(defhomedir + "\" + tablename) OrElse My.Computer.FileSystem.GetFileInfo(defhomedir + "\" & tablename).Length = 0 Then
            Dim d As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(defhomedir + "\" & tablename, True, System.Text.Encoding.ASCII)
            d.WriteLine("""localhost"",""127.0.0.1"",21,""FTP1"",""FTP1"",""/handheld"",1")
            d.Close()
        End If


        Using da As New System.Data.OleDb.OleDbDataAdapter("select * from [" & tablename & "]", constr)
            da.Fill(servers)
        End Using

exit_:
        Return servers
err_:
        If Err.Number = 5 Then
            MsgBox("No servers have been set up")
            Resume exit_
        End If
        MsgBox(Err.Description)
        Resume exit_


    End Function

    ''' <summary>
    ''' Kills other processes with the given name in the same Windows session. The current process
    ''' is skipped by Id, and copies in other sessions are left alone.
    ''' </summary>
    Private Sub CheckIfRunning()
        Dim processname = "AD_Link"

        Dim plist() = Process.GetProcessesByName(processname)

        If plist.Length > 0 Then
            For Each proc As Process In plist
                If (proc.Id <> Process.GetCurrentProcess().Id) And _
                    proc.SessionId = Process.GetCurrentProcess().SessionId Then
                    proc.Kill()
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' cmdlist(0) is the program path. Then come the mode letter, outlet id, outlet name and home
    ''' folder, and in the liquor modes the bar count at index 5. For example, L 12 "Main Bar"
    ''' &lt;home&gt; 3 sets liquor mode, OutletID 12, outletdir_PC "out12\" and three bars. One
    ''' known device logs in at once, none stops here, and several wait for the user to choose.
    ''' </summary>
    Private Sub Main_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        On Error GoTo err_

		Application.DoEvents()
		System.Threading.Thread.Sleep(100)
        BringToFront()
        CheckIfRunning()
        debugging = False
        starting = True

        Dim cmd As String
        Dim cmdlist() As String
        cmdlist = System.Environment.GetCommandLineArgs()

        If cmdlist.Length < 5 Then
            MsgBox("Incorrect number of arguments passed into link program." + vbCrLf)
            Application.Exit()
            Exit Sub
        End If

        '*** check for F/L C/F  i.e. test frig so that both liquor and food folders exist on the same PC
        Call ToolTip1.SetToolTip(Me.Picture1, version)
        cmd = cmdlist(1)
        ' F selects food and L selects liquor. C also selects liquor, and additionally sets
        ' defhomedir and launch_appname. Any other letter exits the application.
        If cmd = "F" Then

            doing_food = True
            hh_prefix = "hf"
            audit_trail_file = "\stockmate_food.log"
            F_or_L_Folder = "/food"
            notsent_filename = "food_not_sent.txt"
            Text = "StockMate File Transfer " + version + " - Food"
            app_name = "StockMate Food"
        ElseIf cmd = "L" Then
            doing_food = False
            hh_prefix = "hh"
            audit_trail_file = "\stockmate_liquor.log"
            F_or_L_Folder = "/liquor"
            notsent_filename = "not_sent.txt"
            Text = "StockMate File Transfer  " + version + " - Liquor"
            app_name = "StockMate Liquor"
        ElseIf cmd = "C" Then
            doing_food = False
            defhomedir = "C:\Cellar"
            hh_prefix = "hh"
            audit_trail_file = "\stockmate_liquor.log"
            F_or_L_Folder = "/liquor"
            notsent_filename = "not_sent.txt"
            Text = "StockMate File Transfer - Liquor"
            app_name = "StockMate Liquor"
            launch_appname = "Cellar Manager"
        Else
            MsgBox("Link program called with incorrect paramaters.")
            Application.Exit()
            Exit Sub
        End If

        '** extract the outlet id
        outid.Text = Val(Trim(cmdlist(2)))
        '*** can get from app
        OutName.Text = cmdlist(3)
        OutletName = OutName.Text
        OutletID = Val(outid.Text)

        '*** create folder strings
        outletdir_PC = "out" & OutletID & "\" 'AN  
        outletdir_AN = "out" & OutletID

        '*** use this to define android folder for each outlet
        If doing_food Then
            home_path_AN = "/android/data/drabevo.stockmatef/files"
        Else
            home_path_AN = "/android/data/drabevo.stockmate/files"
        End If

        HomeDir = cmdlist(4)

        'Check if directory exists
        If Not files.path_exists(HomeDir) Then
            '** can't connect to app, so bail out
            MsgBox("Cannot find home folder " & HomeDir)
            Application.Exit()
            Exit Sub
        End If

        If doing_food Then
            numberOfBars = 1
        Else
            ' The string argument is converted to the bar count implicitly. Food mode always uses
            ' one.
            numberOfBars = cmdlist(5)
        End If

        get_ftp_settings()
        btsettings = New BluetoothSettings()
        loadBluetoothDevices()

        If BluetoothComboBox.Items.Count = 1 Then
            Login()
        ElseIf BluetoothComboBox.Items.Count = 0 Then
            Exit Sub
        Else
            update_status("Select your device from the drop-down menu and click ""Connect""")
        End If


exit_:
        Exit Sub
err_:
        MsgBox(Err.Description)
        Resume exit_
        Resume Next
    End Sub

    ''' <summary>
    ''' Fills the drop-down from btsettings and selects the entry marked current. If several are
    ''' marked, the last one wins. Setting SelectedIndex raises SelectedIndexChanged when the index
    ''' changes, which disposes any client and marks that device current again.
    ''' </summary>
    Public Sub loadBluetoothDevices()
        Dim selected As Long
        Dim found = False

        BluetoothComboBox.Items.Clear()

        For index As Long = 0 To btsettings.names.Count - 1
            BluetoothComboBox.Items.Add(btsettings.names(index))
            If btsettings.current(index) Then
                selected = index
                found = True
            End If
        Next
        If found Then
            BluetoothComboBox.SelectedIndex = selected
            BTDeviceID = btsettings.addresses(selected)
            BTDeviceName = btsettings.names(selected)
        End If

        ' The drop-down is hidden with fewer than two devices. set_button_status uses that
        ' visibility to decide whether Send stays enabled.
        If BluetoothComboBox.Items.Count < 2 Then
            BluetoothComboBox.Visible = False
            ButtonConnect.Visible = False
        Else
            BluetoothComboBox.Visible = True
            ButtonConnect.Visible = True
        End If
        If BluetoothComboBox.Items.Count = 0 Then
            update_status("No device informantion available. Use ""Setup"" to find and add devices.")
        End If


    End Sub

    ''' <summary>
    ''' Sends AUTHORISE with the handheld number after Auth.copy_hhauth_file succeeds. It then
    ''' uploads the auth files for both modes through download_auths. hh_num is the string from the
    ''' last HHNUM reply and is converted to Short for set_product_files.
    ''' </summary>
    Private Sub AuthoriseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuthoriseButton.Click

        Dim success As Boolean
        success = Auth.copy_hhauth_file(hh_num)
        If Not success Then
            Exit Sub
        End If
        If connectorCheck() Then
            BTSendMessage("AUTHORISE " + hh_num)
        Else
            Exit Sub
        End If
        Call delete_HH_auths()
        'sets the HH file names
        Dim i As Short
        i = hh_num
        Call set_product_files(i)
        Call download_auths(hh_num)
    End Sub

    ''' <summary>
    ''' connectorRunning is set by startConnection when it starts and cleared when its loop fails.
    ''' Every action checks it before talking to the handheld.
    ''' </summary>
    Public Function connectorCheck() As Boolean
        If connectorRunning Then
            Return True
        End If
        update_status("Connection to StockMate lost. Open the Bluetooth screen in StockMate.")
        Return False
    End Function

    Private Sub Main_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Me.Scroll
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub ButtonConnect_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonConnect.Click
        If BluetoothComboBox.Items.Count > 0 Then
            Login()
        End If
    End Sub

    ''' <summary>
    ''' Switches the target device and marks it current. The client is disposed and set to Nothing
    ''' so the next connect builds a new one.
    ''' </summary>
    Private Sub BluetoothComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BluetoothComboBox.SelectedIndexChanged
        BTDeviceID = btsettings.addresses(BluetoothComboBox.SelectedIndex)
        BTDeviceName = btsettings.names(BluetoothComboBox.SelectedIndex)
        btsettings.setCurrent(BluetoothComboBox.SelectedIndex)
        If Not IsNothing(btclient) Then
            btclient.Close()
            btclient.Dispose()
            btclient = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Process.Start on the log path opens it with the program Windows associates with that file
    ''' type.
    ''' </summary>
    Private Sub ViewLogButton_Click(sender As Object, e As EventArgs) Handles ViewLogButton.Click
        If File.Exists(HomeDir + audit_trail_file) Then
            Process.Start(HomeDir + audit_trail_file)
        Else
            MsgBox("Audit trail not found")
        End If
    End Sub

    Private Sub Main_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        set_button_status()
    End Sub

    ''' <summary>
    ''' Timer1 defers Login until activation has finished. Clearing autoLogin first makes this
    ''' happen once.
    ''' </summary>
    Private Sub Main_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If autoLogin Then
            autoLogin = False
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled before Login, so the timer fires only once per activation request.
        Timer1.Enabled = False
        Login()
    End Sub

    ''' <summary>
    ''' Closing the client ends the connection the Connector thread reads from. Its blocking read
    ''' then fails, and connectorRunning is cleared.
    ''' </summary>
    Private Sub Main_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not IsNothing(btclient) Then
            btclient.Close()
            btclient.Dispose()
            btclient = Nothing
        End If
    End Sub

End Class
