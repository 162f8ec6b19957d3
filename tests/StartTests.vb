<Assembly: TestCollectionOrderer("StockMateFileTransfer.Tests.WrongArgumentsLast", "StockMateFileTransfer.Tests")>

''' <summary>
''' Checks what the main form shows right after a start with two saved devices.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsTheOutletAndItsSavedDevices()
        Using run As New ProgramRun()
            ' Only the second device is flagged current, so the combo box must select index 1.
            run.SaveDevices(Tuple.Create("Bar handheld", "00112233AA01", False), Tuple.Create("Cellar handheld", "00112233AA02", True))
            run.Start("L", "12", "Main Bar", run.Home, "3")
            ' The title joins the program name and version with the mode: "L" shows as Liquor.
            Assert.Equal("StockMate File Transfer  11.2b - Liquor", run.Read(Function() run.Form.Text))
            Assert.Equal("12", run.Read(Function() run.Form.outid.Text))
            Assert.Equal("Main Bar", run.Read(Function() run.Form.OutName.Text))
            Assert.Equal({"Bar handheld", "Cellar handheld"}, run.Read(Function() run.Form.BluetoothComboBox.Items.Cast(Of String)().ToArray()))
            Assert.Equal(1, run.Read(Function() run.Form.BluetoothComboBox.SelectedIndex))
            Assert.True(run.Read(Function() run.Form.ButtonConnect.Visible))
            Assert.Contains("Select your device", run.Status)
        End Using
    End Sub
End Class

''' <summary>
''' Tests the main form's View Log and Quit buttons.
''' </summary>
Public Class WindowTests
    <Fact>
    Public Sub ViewLogSaysWhenThereIsNoAuditTrail()
        Using run As New ProgramRun()
            run.Start("L", "12", "Main Bar", run.Home, "3")
            ' With no log file in the home folder the button shows a message and opens nothing.
            run.Click(run.Form.ViewLogButton)
            Assert.Equal({"Audit trail not found"}, run.Messages)
            File.WriteAllText(run.HomeFile("\stockmate_liquor.log"), "a line")
            ' The log goes to Process.Start, which under Mono 6.8 cannot open a document and says so.
            Dim failure As Exception = Record.Exception(Sub() run.Click(run.Form.ViewLogButton))
            Assert.Equal(1, run.Messages.Length)
            Assert.IsType(Of ComponentModel.Win32Exception)(failure.InnerException)
            Assert.Contains("Process.Start", failure.InnerException.StackTrace)
        End Using
    End Sub

    <Fact>
    Public Sub QuitClosesTheProgramAndDropsTheConnection()
        Using run As New ProgramRun()
            TransferTests.StartConnected(run, "L")
            run.Click(run.Form.QuitButton)
            Assert.True(run.WaitFor(Function() run.Closed))
            ' Quitting must drop the shared Bluetooth client as well as close the form.
            Assert.Null(btclient)
        End Using
    End Sub
End Class

''' <summary>
''' Runs last, on a thread of its own: after Mono's Application.Exit, Windows Forms in
''' this process may no longer end a run's loop.
''' </summary>
Public Class WrongArgumentsTests
    <Fact>
    Public Sub StartWithTooFewArgumentsSaysSo()
        Using run As New ProgramRun()
            ' Two arguments are too few, and the program must say so in a message.
            run.StartAlone("L", "12")
            Assert.True(run.WaitFor(Function() run.Messages.Length > 0))
            Assert.Equal("Incorrect number of arguments passed into link program." & vbCrLf, run.Messages(0))
        End Using
    End Sub
End Class

''' <summary>
''' Named by the assembly attribute above as xUnit's collection orderer.
''' </summary>
Public Class WrongArgumentsLast
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        ' OrderBy on a Boolean key puts False before True, and it is stable, so only the
        ' collection ending in ".WrongArgumentsTests" moves to the end while all others keep their
        ' order.
        Return collections.OrderBy(Function(collection) collection.DisplayName.EndsWith(".WrongArgumentsTests"))
    End Function
End Class
