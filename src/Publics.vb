' Holds the program's shared state as public module-level fields that any form or module reads and
' writes directly. These cover home folder paths, login flags, FTP details, outlet identity,
' Bluetooth device, client and endpoint objects, a connector thread and file-transfer progress.
' delay_old is its only routine.
Imports InTheHand.Net

Module Publics
    ''' <summary>
    ''' HomeDir stays unset until get_settings assigns it, either from the path in link.txt or from
    ''' defhomedir.
    ''' </summary>
    Public HomeDir As String
    Public defhomedir As String = "C:\Stocks8"
    Public Const productname As String = "StockMate File Transfer 11.2a"

    Public launch_appname As String = "StockManager"
    Public version As String = "11.2b"

    ''' <summary>
    ''' Starts with a backslash, so it only forms a valid path when appended to a folder with no
    ''' trailing separator.
    ''' </summary>
    Public audit_trail_file As String = "\stockmate_liquor.log"

    Public logged_in As Boolean
    Public config_logged_in As Boolean

    Public FTP_Address As String
    Public FTP_Port As String
    Public FTP_Username As String
    Public FTP_Password As String
    Public FTP_Connected As Boolean

    Public OutletName As String
    Public OutletID As Integer

    Public Const Z_Max_HH_Number As Short = 50

    Public ReadOnly STREAM_PREFIX As Integer = -2

    Public config_guid As Guid = New Guid("{39c7763f-edf7-4ec5-a6e8-0fd070f3c2ba}")
    Public liquor_guid As Guid = New Guid("{39c7763f-edf7-4ec5-a6e8-0fd070f3c2bb}")
    Public food_guid As Guid = New Guid("{39c7763f-edf7-4ec5-a6e8-0fd070f3c2bc}")

    Public bt_wait As Boolean = False

    Public targetfile As String = ""
    Public tidydone As Boolean = False
    Public numbertidied As Integer = 0

    Public productsSent As Boolean = False
    Public Const Z_Max_Bars As Short = 30

    Public Const retries As Integer = 3

    Public doing_food As Boolean
    Public hh_prefix, F_or_L_Folder, notsent_filename As String
    Public Const FTPMode As Boolean = False

    Public BluetoothDevice As InTheHand.Net.Sockets.BluetoothDeviceInfo
    Public btguid As Guid
    Public btclient As InTheHand.Net.Sockets.BluetoothClient
    Public btep As BluetoothEndPoint

    Public BTDeviceName As String
    Public BTDeviceID As UInt64
    Public BTInputBuffer() As Byte

    Public connector As Threading.Thread
    Public connectorRunning As Boolean
    Public app_name As String
    Public numberOfBars As Short
    Public fileTransferDone As Boolean
    Public fileTransferSize As ULong

    Public btsettings As BluetoothSettings

    ''' <summary>
    ''' Waits by calling DoEvents 10000*n times, so the UI keeps responding, but the real delay
    ''' depends on machine speed. For example, n=3 runs 30000 iterations, and n of 0 or less skips
    ''' the loop.
    ''' </summary>
    Public Sub delay_old(ByRef n As Integer)
        Dim i As Integer
        For i = 1 To (10000 * n)
            System.Windows.Forms.Application.DoEvents()
        Next i
    End Sub
End Module
