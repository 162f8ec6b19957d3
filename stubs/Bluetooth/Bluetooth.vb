' Stand-in for the PC's Bluetooth radio: the members of the InTheHand.Net.Bluetooth package
' that src/ calls. A folder stands for the air around the PC (STOCKMATE_BLUETOOTH, else
' stockmate-bluetooth in the temp folder). Each running handheld stand-in keeps a file there,
' named by its address, holding its name and its loopback TCP port; a pairing leaves a
' <address>.paired file holding the name.
Imports System.Net.Sockets

Namespace InTheHand.Net
    Public Class BluetoothAddress
        Private ReadOnly value As ULong

        Public Sub New(ByVal address As ULong)
            value = address
        End Sub

        Public Function ToUInt64() As ULong
            Return value
        End Function

        Public Function ToInt64() As Long
            Return CLng(value)
        End Function

        Public Overrides Function ToString() As String
            Return value.ToString("X12")
        End Function
    End Class

    Public Class BluetoothEndPoint
        Public ReadOnly Address As BluetoothAddress
        Public ReadOnly Service As Guid

        ''' <summary>
        ''' This stub ignores the port argument, while the library's end point keeps it as the
        ''' RFCOMM channel to connect to.
        ''' </summary>
        Public Sub New(ByVal address As BluetoothAddress, ByVal service As Guid, ByVal port As Integer)
            Me.Address = address
            Me.Service = service
        End Sub
    End Class

    Friend Module Air
        Public Function Folder() As String
            Dim name As String = Environment.GetEnvironmentVariable("STOCKMATE_BLUETOOTH")
            If String.IsNullOrEmpty(name) Then name = Path.Combine(Path.GetTempPath(), "stockmate-bluetooth")
            Directory.CreateDirectory(name)
            Return name
        End Function

        ''' <summary>The registration's lines (name, port), or Nothing when the device is not there.</summary>
        Public Function Registration(ByVal address As BluetoothAddress) As String()
            Dim file As String = Path.Combine(Folder(), address.ToString())
            If Not IO.File.Exists(file) Then Return Nothing
            Return IO.File.ReadAllLines(file)
        End Function
    End Module
End Namespace

Namespace InTheHand.Net.Sockets
    Public Class BluetoothDeviceInfo
        Public ReadOnly Property DeviceName As String
        Public ReadOnly Property DeviceAddress As InTheHand.Net.BluetoothAddress

        Friend Sub New(ByVal name As String, ByVal address As InTheHand.Net.BluetoothAddress)
            DeviceName = name
            DeviceAddress = address
        End Sub

        Public ReadOnly Property Authenticated As Boolean
            Get
                Return File.Exists(Path.Combine(InTheHand.Net.Air.Folder(), DeviceAddress.ToString() & ".paired"))
            End Get
        End Property
    End Class

    Public Class BluetoothClient
        Implements IDisposable

        Private tcp As New TcpClient()

        Public Sub Connect(ByVal remoteEP As InTheHand.Net.BluetoothEndPoint)
            Dim device As String() = InTheHand.Net.Air.Registration(remoteEP.Address)
            If device Is Nothing Then Throw New SocketException(10060)
            tcp.Connect(Global.System.Net.IPAddress.Loopback, Integer.Parse(device(1)))
            tcp.GetStream().Write(remoteEP.Service.ToByteArray(), 0, 16)
        End Sub

        Public ReadOnly Property Connected As Boolean
            Get
                Return tcp.Connected
            End Get
        End Property

        Public Function GetStream() As NetworkStream
            Return tcp.GetStream()
        End Function

        Public Sub Close()
            tcp.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            tcp.Close()
        End Sub

        Public Function DiscoverDevices() As IReadOnlyCollection(Of BluetoothDeviceInfo)
            Return (From file In Directory.GetFiles(InTheHand.Net.Air.Folder())
                    Where Path.GetExtension(file) = ""
                    Select New BluetoothDeviceInfo(IO.File.ReadAllLines(file)(0), New InTheHand.Net.BluetoothAddress(Convert.ToUInt64(Path.GetFileName(file), 16)))).ToList()
        End Function

        Public ReadOnly Property PairedDevices As IEnumerable(Of BluetoothDeviceInfo)
            Get
                Return From file In Directory.GetFiles(InTheHand.Net.Air.Folder(), "*.paired")
                       Select New BluetoothDeviceInfo(IO.File.ReadAllText(file), New InTheHand.Net.BluetoothAddress(Convert.ToUInt64(Path.GetFileNameWithoutExtension(file), 16)))
            End Get
        End Property
    End Class
End Namespace

Namespace InTheHand.Net.Bluetooth
    Public Class BluetoothRadio
        ''' <summary>
        ''' This stub always gives a radio, while the library's Default is Nothing on a machine with
        ''' no Bluetooth radio.
        ''' </summary>
        Public Shared ReadOnly Property [Default] As BluetoothRadio = New BluetoothRadio()
    End Class

    Public NotInheritable Class BluetoothSecurity
        ''' <summary>Pairs with a device that is there; the pin is not checked.</summary>
        Public Shared Function PairRequest(ByVal device As InTheHand.Net.BluetoothAddress, ByVal pin As String) As Boolean
            Dim registration As String() = InTheHand.Net.Air.Registration(device)
            If registration Is Nothing Then Return False
            File.WriteAllText(Path.Combine(InTheHand.Net.Air.Folder(), device.ToString() & ".paired"), registration(0))
            Return True
        End Function
    End Class
End Namespace
