Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program in the test process the way its own start does (My.Application with the
''' main window's default instance) on one thread kept for all runs (Mono's Windows Forms posts
''' a BackgroundWorker's completion to the first thread that had one), with a command line, a working folder
''' that holds the C:\Stocks8 files, a home folder and a Bluetooth air folder of its own. A timer
''' on that thread answers the message and input boxes the program shows and records their texts.
''' </summary>
Friend NotInheritable Class ProgramRun
    Implements IDisposable

    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv As String()) As Integer
    End Function

    Public ReadOnly Folder As String
    Public ReadOnly Home As String
    Public Form As Main
    Private ReadOnly dialogs As New List(Of String)
    Private ReadOnly answers As New Queue(Of Object)
    Private ReadOnly handhelds As New List(Of Process)
    Private ReadOnly shown As New ManualResetEventSlim()
    Private ReadOnly finished As New ManualResetEventSlim(True)
    Private Shared ReadOnly work As New Concurrent.BlockingCollection(Of Action)()
    Private Shared ReadOnly ui As Thread = StartThread()
    Private alone As Boolean

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "stockmate-test-" & Guid.NewGuid().ToString("N"))
        Home = Folder & "/home/"
        Directory.CreateDirectory(Home)
        Directory.CreateDirectory(Folder & "/air")
        Environment.CurrentDirectory = Folder
        Environment.SetEnvironmentVariable("STOCKMATE_BLUETOOTH", Folder & "/air")
    End Sub

    Private Shared Function StartThread() As Thread
        Dim thread As New Thread(Sub()
                                     ' Mono's Windows Forms posts every BackgroundWorker's completion to this thread.
                                     SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                     For Each job As Action In work.GetConsumingEnumerable()
                                         job()
                                     Next
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.IsBackground = True
        thread.Start()
        Return thread
    End Function

    ''' <summary>Starts the program on a thread of its own, for a start that calls Application.Exit, after which Mono may no longer end a run's loop.</summary>
    Public Sub StartAlone(ParamArray args As String())
        alone = True
        Start(args)
    End Sub

    ''' <summary>Starts the program with these arguments and waits until its start is done.</summary>
    Public Sub Start(ParamArray args As String())
        Dim argv As String() = {"StockMateFileTransfer.exe"}.Concat(args).ToArray()
        mono_runtime_set_main_args(argv.Length, argv)
        shown.Reset()
        finished.Reset()
        Dim job As Action = Sub()
                     Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                     AddHandler timer.Tick, AddressOf AnswerDialogs
                     timer.Start()
                     Global.StockMateFileTransfer.My.MyProject.Forms.FTPSetup = Nothing
                     Form = Global.StockMateFileTransfer.My.MyProject.Forms.Main
                     AddHandler Form.Shown, Sub() shown.Set()
                     AddHandler Form.FormClosed, Sub() shown.Set()
                     Try
                         Global.StockMateFileTransfer.My.MyApplication.Main(args)
                     Finally
                         timer.Dispose()
                         finished.Set()
                     End Try
                 End Sub
        If alone Then
            Dim thread As New Thread(Sub() job()) With {.IsBackground = True}
            thread.SetApartmentState(ApartmentState.STA)
            thread.Start()
        Else
            work.Add(job)
        End If
        If Not shown.Wait(60000) Then Throw New TimeoutException("The main window was not shown")
    End Sub

    ''' <summary>Answers for the boxes still to come, in order: a DialogResult for a message box, a string or Nothing (Cancel) for an input box. With none left a message box gets Yes or OK.</summary>
    Public Sub Answer(ParamArray values As Object())
        SyncLock answers
            For Each value As Object In values
                answers.Enqueue(value)
            Next
        End SyncLock
    End Sub

    ''' <summary>The texts of the boxes shown so far.</summary>
    Public ReadOnly Property Messages As String()
        Get
            SyncLock dialogs
                Return dialogs.ToArray()
            End SyncLock
        End Get
    End Property

    Private Function NextAnswer(ByVal otherwise As Object) As Object
        SyncLock answers
            If answers.Count = 0 Then Return otherwise
            Return answers.Dequeue()
        End SyncLock
    End Function

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If dialog.InvokeRequired OrElse Not dialog.Visible OrElse Not dialog.Modal OrElse dialog.DialogResult <> DialogResult.None Then Continue For
            Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                SyncLock dialogs
                    dialogs.Add(CStr(text.GetValue(dialog)))
                End SyncLock
                Dim buttons As String = dialog.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog).ToString()
                Dim answer As String = NextAnswer(If(buttons.StartsWith("YesNo"), DialogResult.Yes, DialogResult.OK)).ToString()
                dialog.Controls.OfType(Of Button)().First(Function(button) button.Text = answer).PerformClick()
            ElseIf dialog.GetType() Is GetType(Form) Then
                SyncLock dialogs
                    dialogs.Add(dialog.Controls.OfType(Of Label)().First().Text)
                End SyncLock
                Dim value As Object = NextAnswer(Nothing)
                If value Is Nothing Then
                    dialog.DialogResult = DialogResult.Cancel
                Else
                    dialog.Controls.OfType(Of TextBox)().First().Text = CStr(value)
                    dialog.DialogResult = DialogResult.OK
                End If
            End If
        Next
    End Sub

    ''' <summary>Runs an action on the program's thread and waits until it returns, while the boxes it shows are answered.</summary>
    Public Sub Run(ByVal action As Action, Optional ByVal seconds As Integer = 120)
        Dim done As IAsyncResult = Form.BeginInvoke(action)
        If Not done.AsyncWaitHandle.WaitOne(seconds * 1000) Then Throw New TimeoutException("Still running after " & seconds & " s: " & Form.StatusText.Text & String.Join("|", Messages))
        Form.EndInvoke(done)
    End Sub

    ''' <summary>Clicks a control as a user does (a button that is disabled or hidden does nothing) and waits until its handler returns.</summary>
    Public Sub Click(ByVal control As Control)
        Run(Sub() ClickNow(control))
    End Sub

    ''' <summary>Clicks a control and goes on at once, for a button that opens a window.</summary>
    Public Sub ClickLater(ByVal control As Control)
        Form.BeginInvoke(New Action(Sub() ClickNow(control)))
    End Sub

    Private Shared Sub ClickNow(ByVal control As Control)
        If TypeOf control Is Button Then
            DirectCast(control, Button).PerformClick()
        Else
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
        End If
    End Sub

    ''' <summary>The Setup dialog, the default instance the program shows.</summary>
    Public ReadOnly Property Setup As FTPSetup
        Get
            Return Read(Function() Global.StockMateFileTransfer.My.MyProject.Forms.FTPSetup)
        End Get
    End Property

    ''' <summary>What a window manager does for the main window shown again: Xvfb has none, so its Activated event is raised here.</summary>
    Public Sub Activated()
        Run(Sub() GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {EventArgs.Empty}))
    End Sub

    Public Function Read(Of T)(ByVal value As Func(Of T)) As T
        Return CType(Form.Invoke(value), T)
    End Function

    Public ReadOnly Property Status As String
        Get
            Return Read(Function() Form.StatusText.Text)
        End Get
    End Property

    ''' <summary>A file of the C:\Stocks8 folder, which is the working folder here.</summary>
    Public Function Settings(ByVal name As String) As String
        Return Path.Combine(Folder, "C:\Stocks8\" & name)
    End Function

    ''' <summary>A file of the home folder; the program names them with backslashes.</summary>
    Public Function HomeFile(ByVal name As String) As String
        Return Home & name
    End Function

    ''' <summary>Saved devices as the program writes them: name, address, current.</summary>
    Public Sub SaveDevices(ParamArray devices As Tuple(Of String, String, Boolean)())
        File.WriteAllLines(Settings("bluetooth_settings.txt"), devices.Select(Function(d) """" & d.Item1 & """,""" & Convert.ToInt64(d.Item2, 16) & """,""" & d.Item3 & """"))
    End Sub

    ''' <summary>Starts a handheld stand-in with its storage in this run's folder.</summary>
    Public Function StartHandheld(ByVal name As String, ByVal address As String, ByVal number As Integer) As Process
        Dim storageFolder As String = Storage(name)
        Directory.CreateDirectory(storageFolder)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Handheld.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & storageFolder & """ """ & name & """ " & address & " " & number) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        info.EnvironmentVariables("STOCKMATE_BLUETOOTH") = Folder & "/air"
        Dim handheld As Process = Process.Start(info)
        handhelds.Add(handheld)
        Dim registration As String = Path.Combine(Folder, "air", address)
        For wait As Integer = 1 To 200
            If File.Exists(registration) AndAlso File.ReadAllLines(registration).Length = 2 Then Return handheld
            Thread.Sleep(50)
        Next
        Throw New TimeoutException("The handheld stand-in did not start")
    End Function

    Public Sub StopHandheld(ByVal handheld As Process)
        handheld.StandardInput.WriteLine()
        handheld.WaitForExit(10000)
    End Sub

    Public Function Storage(ByVal name As String) As String
        Return Path.Combine(Folder, "handheld-" & name)
    End Function

    ''' <summary>The files folder of an app on a handheld: drabevo.stockmate (liquor) or drabevo.stockmatef (food).</summary>
    Public Function AppFiles(ByVal name As String, Optional ByVal app As String = "drabevo.stockmate") As String
        Return Path.Combine(Storage(name), "android", "data", app, "files")
    End Function

    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30) As Boolean
        For wait As Integer = 1 To seconds * 10
            If condition() Then Return True
            Thread.Sleep(100)
        Next
        Return condition()
    End Function

    Public ReadOnly Property Closed As Boolean
        Get
            Return finished.IsSet
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes the program's windows, the last opened first, until its run ends.
        For attempt As Integer = 1 To 40
            If Closed OrElse alone OrElse Form Is Nothing Then Exit For
            ' A close still queued when this run ends must not reach the next run's windows.
            Form.BeginInvoke(New Action(Sub() If Not finished.IsSet Then Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(window) Not window.InvokeRequired)?.Close()))
            finished.Wait(500)
        Next
        ' The Connector thread ends with the connection; one still running would clear the next run's connectorRunning.
        connector?.Join(10000)
        For Each handheld As Process In handhelds
            If Not handheld.HasExited Then StopHandheld(handheld)
        Next
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Folder, True)
    End Sub
End Class
