''' <summary>
''' Tests sending product files to a connected handheld, retrieving its counts, tidying its data,
''' and the same path in food mode. StartConnected prepares the outlet 12 transfer folder and the
''' not-sent marker, saves HH7 as the current device and starts the program, so every test begins
''' already connected. PutCounts lays count files and a flag file in the handheld's app folder for
''' Retrieve to pick up. Run.Answer queues the replies to the next dialogs in order, which steers
''' each test through the program's warnings. Results are read from the status text, the messages,
''' the audit log and the files on both sides.
''' </summary>
Public Class TransferTests
    ''' <summary>Starts the program for outlet 12 connected to handheld 7, with these product files prepared and the not-sent marker.</summary>
    Friend Shared Sub StartConnected(ByVal run As ProgramRun, ByVal mode As String, ParamArray products As String())
        For Each name As String In products
            File.WriteAllText(run.HomeFile("\hhcomms\out12\" & name), "contents of " & name)
        Next
        ' Food mode uses its own not-sent marker; the marker is what lets Send go ahead.
        File.WriteAllText(run.HomeFile("\hhcomms\out12\" & If(mode = "F", "food_not_sent.txt", "not_sent.txt")), "")
        run.StartHandheld("HH7", "00112233AA07", 7)
        ' Saving HH7 as current lets the start connect on its own.
        run.SaveDevices(Tuple.Create("HH7", "00112233AA07", True))
        run.Start(mode, "12", "Main Bar", run.Home, "3")
        Assert.Contains("Connected ( handheld number 7 )", run.Status)
    End Sub

    ''' <summary>
    ''' The liquor audit log is the default; food tests pass their own log name.
    ''' </summary>
    Private Shared Function Audit(ByVal run As ProgramRun, Optional ByVal log As String = "\stockmate_liquor.log") As String
        Return File.ReadAllText(run.HomeFile(log))
    End Function

    <Fact>
    Public Sub SendProductsPutsTheOutletsFilesOnTheHandheld()
        Using run As New ProgramRun()
            Dim products As String() = {"hh_config.txt", "hh_sections.txt", "hh_subsections.txt", "hh_master.txt", "hh_products0.txt", "hh_products1.txt", "hh_products3.txt", "hh_count_order1.txt"}
            StartConnected(run, "L", products)
            Directory.CreateDirectory(run.AppFiles("HH7") & "/out12")
            ' A file on the handheld that is not in the sent list must be gone afterwards, since
            ' only sent names may remain among the hh_ files.
            File.WriteAllText(run.AppFiles("HH7") & "/out12/hh_products2.txt", "old")
            run.Click(run.Form.SendButton)
            Assert.Contains("All files sent to StockMate", run.Status)
            Assert.Equal(products.OrderBy(Function(name) name), Directory.GetFiles(run.AppFiles("HH7") & "/out12").Select(AddressOf Path.GetFileName).Where(Function(name) name.StartsWith("hh_")).OrderBy(Function(name) name))
            Assert.Equal("contents of hh_products3.txt", File.ReadAllText(run.AppFiles("HH7") & "/out12/hh_products3.txt"))
            Assert.Contains("Send products successful", Audit(run))
            ' A successful send deletes the not-sent marker and disables Send.
            Assert.False(File.Exists(run.HomeFile("\hhcomms\out12\not_sent.txt")))
            Assert.False(run.Read(Function() run.Form.SendButton.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub SendWarnsOfCountsNotRetrievedAndOfOldFiles()
        Using run As New ProgramRun()
            StartConnected(run, "L", "hh_config.txt", "hh_products1.txt")
            run.Click(run.Form.SendButton)
            Assert.Contains("All files sent to StockMate", run.Status)

            ' A new Prepare Data; connecting again enables Send.
            File.WriteAllText(run.HomeFile("\hhcomms\out12\not_sent.txt"), "")
            run.Click(run.Form.Image1)
            ' Yes answers the first question and No the second, which cancels with the warning
            ' that counts were not retrieved.
            run.Answer(DialogResult.Yes, DialogResult.No)
            run.Click(run.Form.SendButton)
            Assert.StartsWith("The data for this outlet might not have been retrieved from StockMate", run.Messages.Last())
            Assert.Contains("Sending Cancelled", run.Status)

            ' Back-dating a product file by three days sets off the old-files warning; the third
            ' answer, No, cancels there.
            File.SetLastWriteTime(run.HomeFile("\hhcomms\out12\hh_products1.txt"), Date.Now.AddDays(-3))
            run.Answer(DialogResult.Yes, DialogResult.Yes, DialogResult.No)
            run.Click(run.Form.SendButton)
            Assert.StartsWith("Files in the transfer folder are old", run.Messages.Last())
            Assert.DoesNotContain("All files sent", run.Status)
        End Using
    End Sub

    ''' <summary>Puts count files on handheld 7 for outlet 12, with the flag file of products not yet retrieved.</summary>
    Private Shared Sub PutCounts(ByVal run As ProgramRun, ByVal app As String, ParamArray names As String())
        ' The app folder name picks the liquor or the food app on handheld HH7.
        Dim outlet As String = run.AppFiles("HH7", app) & "/out12/"
        Directory.CreateDirectory(outlet)
        ' The flag file marks counts the program has not yet retrieved.
        File.WriteAllText(outlet & "flagfile.txt", "not retrieved")
        For Each name As String In names
            File.WriteAllText(outlet & name, "counted " & name)
        Next
    End Sub

    <Fact>
    Public Sub RetrieveCountBringsTheCountsBack()
        Using run As New ProgramRun()
            StartConnected(run, "L")
            PutCounts(run, "drabevo.stockmate", "hh_audit.txt", "hh_change.txt", "hh_count1.txt", "hh_count3.txt")
            ' This earlier count was not on the handheld this time, so Retrieve must remove it.
            File.WriteAllText(run.HomeFile("\hhcomms\out12\hh7_count2.txt"), "an earlier count")
            run.Click(run.Form.RetrieveButton)
            Dim retrieved As String() = {"hh7_audit.txt", "hh7_change.txt", "hh7_count1.txt", "hh7_count3.txt"}
            For Each name As String In retrieved
                ' Retrieve renames each hh_ file to hh7_, using the handheld's number, and writes
                ' it to both outlet folders.
                Assert.Equal("counted " & name.Replace("hh7", "hh"), File.ReadAllText(run.HomeFile("\hhcomms\out12\" & name)))
                Assert.Equal("counted " & name.Replace("hh7", "hh"), File.ReadAllText(run.HomeFile("\out12\hhcomms\" & name)))
            Next
            Assert.False(File.Exists(run.HomeFile("\hhcomms\out12\hh7_count2.txt")), "in hhcomms")
            Assert.False(File.Exists(run.HomeFile("\out12\hhcomms\hh7_count2.txt")), "in out12")
            ' The flag file on the handheld is removed only after the files have come back, so the
            ' test polls for it.
            Assert.True(run.WaitFor(Function() Not File.Exists(run.AppFiles("HH7") & "/out12/flagfile.txt"), 5), "flag")
            Assert.Contains("Read Stocks in StockManager", run.Messages.Last())
            Assert.Contains("Files retrieved successfully", Audit(run))
        End Using
    End Sub

    <Fact>
    Public Sub RetrieveAsksBeforeOverwritingAndSaysWhenNothingCame()
        Using run As New ProgramRun()
            StartConnected(run, "L")
            PutCounts(run, "drabevo.stockmate", "hh_count1.txt")
            Directory.CreateDirectory(run.HomeFile("\out12\hhcomms\"))
            File.WriteAllText(run.HomeFile("\hhcomms\out12\hh7_count1.txt"), "an earlier count")
            File.WriteAllText(run.HomeFile("\out12\hhcomms\hh7_count1.txt"), "an earlier count")
            ' Cancel at the overwrite prompt must leave the earlier count untouched.
            run.Answer(DialogResult.Cancel)
            run.Click(run.Form.RetrieveButton)
            Assert.Contains("They will be overwritten", run.Messages.Last())
            ' The prompt lists the counts it would overwrite, here bar 1.
            Assert.Contains(" Bars  1", run.Messages.Last())
            Assert.Equal("an earlier count", File.ReadAllText(run.HomeFile("\out12\hhcomms\hh7_count1.txt")))

            ' With the only count gone, OK leads to the no-files status and the flag file stays
            ' for the next try.
            File.Delete(run.AppFiles("HH7") & "/out12/hh_count1.txt")
            run.Answer(DialogResult.OK)
            run.Click(run.Form.RetrieveButton)
            Assert.Contains("**** NO FILES RETRIEVED FROM STOCKMATE", run.Status)
            Assert.True(File.Exists(run.AppFiles("HH7") & "/out12/flagfile.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub TidyDeletesTheHandheldsOutletData()
        Using run As New ProgramRun()
            StartConnected(run, "L")
            PutCounts(run, "drabevo.stockmate", "hh_count1.txt")
            ' An outlet folder with no counts must be removed too.
            Directory.CreateDirectory(run.AppFiles("HH7") & "/out14")
            run.Click(run.Form.TidyButton)
            Assert.Contains("Tidy finished", run.Status)
            Assert.Empty(Directory.GetDirectories(run.AppFiles("HH7")))
            ' A second Tidy finds nothing left and says so.
            run.Click(run.Form.TidyButton)
            Assert.EndsWith("No data on handheld" & vbCrLf, run.Status)
        End Using
    End Sub

    <Fact>
    Public Sub FoodModeSendsAndRetrievesFoodFilesListingThemInDebug()
        Using run As New ProgramRun()
            ' Food mode uses hf_ names, the food app folder and the food log.
            StartConnected(run, "F", "hf_config.txt", "hf_sections.txt", "hf_products1.txt")
            ' Picture1 toggles debug output, which lists every file name sent or retrieved in the
            ' status.
            run.Click(run.Form.Picture1)
            Assert.Contains("DEBUG ON", run.Status)
            run.Click(run.Form.SendButton)
            Assert.Contains("All files sent to StockMate", run.Status)
            Assert.Contains(vbCrLf & "hf_products1.txt" & vbCrLf, run.Status)
            Assert.True(File.Exists(run.AppFiles("HH7", "drabevo.stockmatef") & "/out12/hf_products1.txt"))
            Assert.False(File.Exists(run.HomeFile("\hhcomms\out12\food_not_sent.txt")))

            PutCounts(run, "drabevo.stockmatef", "hf_count1.txt", "hf_audit.txt", "hf_change.txt")
            run.Click(run.Form.RetrieveButton)
            Assert.Contains(vbCrLf & "hf_count1.txt" & vbCrLf, run.Status)
            ' Food counts are renamed from hf_ to hf7_ as liquor counts are from hh_ to hh7_.
            Assert.Equal("counted hf_count1.txt", File.ReadAllText(run.HomeFile("\out12\hhcomms\hf7_count1.txt")))
            Assert.Contains("Files retrieved successfully", Audit(run, "\stockmate_food.log"))
            ' A second click turns debug off again.
            run.Click(run.Form.Picture1)
            Assert.Contains("DEBUG OFF", run.Status)
        End Using
    End Sub
End Class
