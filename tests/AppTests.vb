Public Class AppTests
    Private Shared Sub PutProgram(ByVal run As ProgramRun, ByVal name As String)
        ' Under Mono on Linux the backslashes are ordinary characters, so this makes one file in
        ' the home folder whose name matches the path the program builds; the content names the
        ' file, so each assertion can tell which source was copied.
        File.WriteAllText(run.HomeFile("\hhprogs\" & name), "program " & name)
    End Sub

    Private Shared Function OnHandheld(ByVal run As ProgramRun, ByVal app As String, ByVal name As String) As String
        Dim file As String = run.AppFiles("HH7", app) & "/" & name
        ' Nothing here means the file never arrived, which the authorise test uses to show that a
        ' cancelled or failed run copied nothing.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
    End Function

    <Fact>
    Public Sub SendAppPutsBothAppsOnTheHandheld()
        Using run As New ProgramRun()
            PutProgram(run, "stockmate.apk")
            PutProgram(run, "stockmatef.apk")
            TransferTests.StartConnected(run, "L")
            run.Click(run.Form.DownloadButton)
            Assert.Equal("program stockmate.apk", OnHandheld(run, "drabevo.stockmate", "stockmate.apk"))
            Assert.Equal("program stockmatef.apk", OnHandheld(run, "drabevo.stockmatef", "stockmatef.apk"))
            Assert.Contains("App successfully sent to device", run.Status)
            Assert.Equal(1, run.Messages.Length)

            ' With only the food app's source removed, the second Download names that path as
            ' missing and ends on the warning box.
            File.Delete(run.HomeFile("\hhprogs\stockmatef.apk"))
            run.Click(run.Form.DownloadButton)
            Assert.Contains("File not found - " & run.HomeFile("\hhprogs\stockmatef.apk"), run.Status)
            Assert.Equal("Not all files were sent to StockMate", run.Messages.Last())
        End Using
    End Sub

    <Fact>
    Public Sub AuthoriseTakesTheOnlyUnit()
        Using run As New ProgramRun()
            PutProgram(run, "hh_auth1.txt")
            PutProgram(run, "hf_auth1.txt")
            TransferTests.StartConnected(run, "L")
            run.Click(run.Form.AuthoriseButton)
            Assert.Empty(run.Messages)
            ' With one unit's files and no box: the liquor app gets hh_auth1.txt both as
            ' hh_auth.txt and as hhnum1, and the food app gets hf_auth1.txt plus that same hhnum1.
            Assert.Equal("program hh_auth1.txt", OnHandheld(run, "drabevo.stockmate", "hh_auth.txt"))
            Assert.Equal("program hh_auth1.txt", OnHandheld(run, "drabevo.stockmate", "hhnum1"))
            Assert.Equal("program hf_auth1.txt", OnHandheld(run, "drabevo.stockmatef", "hf_auth.txt"))
            Assert.Equal("program hh_auth1.txt", OnHandheld(run, "drabevo.stockmatef", "hhnum1"))
            ' Reconnecting through the logo checks that the handheld now reports unit 1.
            run.Click(run.Form.Image1)
            Assert.Contains("Connected ( handheld number 1 )", run.Status)
        End Using
    End Sub

    <Fact>
    Public Sub AuthoriseAsksForOneOfSeveralUnitsAndChecksIt()
        Using run As New ProgramRun()
            ' The extra hhauth5.txt sits beside hh_auth5.txt, and the first box names 5 as the
            ' unit with duplicate authorisation files.
            For Each name As String In {"hh_auth2.txt", "hh_auth5.txt", "hf_auth2.txt", "hf_auth5.txt", "hhauth5.txt"}
                PutProgram(run, name)
            Next
            TransferTests.StartConnected(run, "L")
            ' Answers are taken in order: OK for the duplicate warning, Nothing to cancel the
            ' input box listing units 2 and 5, then OK for the cancel notice, giving Messages 0 to
            ' 2.
            run.Answer(DialogResult.OK, Nothing, DialogResult.OK)
            run.Click(run.Form.AuthoriseButton)
            Assert.Contains("Duplicate authorisation files for Psion and WinCE" & vbCr & vbCr & " 5", run.Messages(0))
            Assert.EndsWith(vbCrLf & vbCrLf & "2, 5", run.Messages(1))
            Assert.Equal("Authorise cancelled", run.Messages(2))
            Assert.Null(OnHandheld(run, "drabevo.stockmate", "hh_auth.txt"))

            ' This click's boxes follow as Messages 3 to 7: the warning again, 51 rejected as out
            ' of range at 5, then 3, which is in range but has no file, reported at 7.
            run.Answer(DialogResult.OK, "51", DialogResult.OK, "3", DialogResult.OK)
            run.Click(run.Form.AuthoriseButton)
            Assert.Equal({"You must input a whole number between 1 and 50", "Authorisation file not found for StockMate 3"}, {run.Messages(5), run.Messages(7)})
            Assert.Null(OnHandheld(run, "drabevo.stockmate", "hh_auth.txt"))

            ' Only the warning and the input box get answers here; any later message box gets the
            ' default Yes or OK.
            run.Answer(DialogResult.OK, "5")
            run.Click(run.Form.AuthoriseButton)
            Assert.Equal("program hh_auth5.txt", OnHandheld(run, "drabevo.stockmate", "hhnum5"))
            Assert.Equal("program hf_auth5.txt", OnHandheld(run, "drabevo.stockmatef", "hf_auth.txt"))
            ' Reconnecting shows that the handheld now reports unit 5.
            run.Click(run.Form.Image1)
            Assert.Contains("Connected ( handheld number 5 )", run.Status)
        End Using
    End Sub
End Class
