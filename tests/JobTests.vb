''' <summary>One test for each job, called as the main program calls it.</summary>
Public Class JobTests

    Private Shared ReadOnly NL As String = Environment.NewLine

    <Fact>
    Public Sub SyncChoosesFarmsAndYearsThenTheLicenceServersRefusalCancelsIt()
        Host.Run(
            Sub(h)
                h.Retrieve()
                h.NextJob()
                h.Answer("Select Farm(s)", "Select All", "Ok")
                h.Answer("Select Years", "Select All", "Ok")
                h.RunSync()
                ' Answering both dialogs with Select All and Ok picks every farm, so both farms
                ' end with Purchase True.
                Assert.Equal("1|True" & NL & "2|True", h.Local("SELECT ID, Purchase FROM Farm ORDER BY ID"))
                ' All three Year rows end with Calculate -1, which shows that Select All in the
                ' years dialog ticked each year before the licence server's refusal.
                Assert.Equal("-1|-1|-1", h.Local("SELECT group_concat(Calculate, '|') FROM [Year]"))
                Assert.True(h.Saw("Synchronise was cancelled."))
                ' The refusal stops the run before any account transaction reaches the server.
                Assert.Equal("0", h.Server("SELECT COUNT(*) FROM AccountTransaction"))
                ' Licence counts stay at zero on every farm because the cancel comes before
                ' licensing writes them.
                Assert.Equal("0|0", h.Local("SELECT SUM(NoOfLicensesReqd), SUM(License_Full) FROM Farm"))
            End Sub)
    End Sub

    <Fact>
    Public Sub RefreshStaticDataWritesTheServersStaticRows()
        Host.Run(
            Sub(h)
                ' A static-only run writes the server's static rows and leaves farm data alone.
                h.RunSync(staticOnly:=True)
                Assert.Equal("1|BrisaLin Account" & NL & "2|Discussion Group", h.Local("SELECT * FROM GroupType ORDER BY ID"))
                ' The LicenseSettings row for this locale holds price 250, tax name VAT, rate 0.2
                ' and currency GBP; the licence form test below prices from it.
                Assert.Equal("United Kingdom|250|VAT|0.2|True|GBP", h.Local("SELECT * FROM LicenseSettings WHERE Locale = 'United Kingdom'"))
                ' The static-only run copies no farm rows.
                Assert.Equal("", h.Local("SELECT * FROM Farm"))

                ' A static table the server lists and this client's list lacks fails after the
                ' commit; the failure is reported where it happened and goes no further.
                h.Local("UPDATE zsysSynchModifications SET TableName = 'RetiredTable' WHERE TableName = 'LicenseSettings'")
                ' The rename leaves the local list naming a table the server's list lacks.
                h.NextJob()
                h.RunSync(staticOnly:=True)
                ' The failure is logged under SyncStaticTables and not under Syncronise, so it is
                ' not reported a second time by the caller.
                Assert.True(h.Saw("clsSynchronise.SyncStaticTables"))
                Assert.False(h.Saw("clsSynchronise.Syncronise"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SyncAfterAnIncompleteSynchroniseBringsTheFarmDataAndCompletes()
        Host.Run(
            Sub(h)
                ' A non-zero LockDown marks an earlier synchronise as incomplete, and the run then
                ' starts with the warning answered on the next line.
                h.Glob.Settings.LockDown = 1
                h.Answer("incomplete Synch", "OK")
                h.RunSync()
                Assert.True(h.Saw("There has been an incomplete Synch"))
                Assert.Equal("North Farm" & NL & "South Farm", h.Local("SELECT Name FROM Farm ORDER BY ID"))
                Assert.Equal("", h.Server("SELECT * FROM HoldingUser_"))
                ' A fresh ClsSettings reads the stored value, so this shows that LockDown was
                ' reset to 0 and saved after the run completed.
                Assert.Equal(0, New ClsSettings().LockDown)
            End Sub)
    End Sub

    <Fact>
    Public Sub SynchroniseRetrievesTheCheckedUsersData()
        Host.Run(
            Sub(h)
                ' Retrieve returns the ESynchronise result, so the first full retrieve must report
                ' COMPLETED.
                Assert.Equal(ClsGlobal.ESynchronise.COMPLETED, h.Retrieve())
                ' Without a status bar the host's own is used.
                h.NextJob()
                ' CheckPassword comes before Synchronise so that the checked user's data is the
                ' data retrieved.
                Assert.Equal(ClsGlobal.ErResult.PASSWORDOK, h.Sync.CheckPassword(h.Connection, "demo", "demo", Host.AppPath, "BrisaLin"))
                Assert.Equal(ClsGlobal.ESynchronise.COMPLETED, h.Sync.Synchronise(h.Connection, True, False, Host.AppPath, "BrisaLin"))
                Assert.Equal("1|demo|Demo Farmer", h.Local("SELECT ID, Username, Fullname FROM User_"))
                ' North Farm has used one free-area year and South Farm none.
                Assert.Equal("1|North Farm|1" & NL & "2|South Farm|0", h.Local("SELECT ID, Name, FreeAreaYearsUsed FROM Farm ORDER BY ID"))
                Assert.Equal("3", h.Local("SELECT COUNT(*) FROM [Year]"))
                Assert.Equal("1", h.Local("SELECT COUNT(*) FROM DynamicFieldYearMonth"))
                ' After completing, no user is left held on the server.
                Assert.Equal("", h.Server("SELECT * FROM HoldingUser_"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CheckPasswordHoldsTheUserForThisMachine()
        Host.Run(
            Sub(h)
                Assert.Equal(ClsGlobal.ErResult.PASSWORDOK, h.Sync.CheckPassword(h.Connection, "other", "other", Host.AppPath, "BrisaLin", h.Status, h.Progress))
                ' User 'other' has server ID 2 and is held for this machine's instance, 'test'.
                Assert.Equal("2|test", h.Server("SELECT ServerID, InstanceID FROM HoldingUser_"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UserExistsRegistersANewNameAndReportsATakenOne()
        Host.Run(
            Sub(h)
                ' The user's values are passed as one SQL value list; 0 means the name was free
                ' and has been added.
                Assert.Equal(0, h.Sync.UserExists(h.Connection, "'newcomer', 'secret', 'New Comer'", Host.AppPath, "BrisaLin", h.Status, h.Progress))
                Assert.Equal("secret|New Comer", h.Server("SELECT Password, Fullname FROM User_ WHERE Username = 'newcomer'"))
                h.NextJob()
                ' 1 means the name is already taken, and 'demo' exists already.
                Assert.Equal(1, h.Sync.UserExists(h.Connection, "'demo', 'x', 'y'", Host.AppPath, "BrisaLin", h.Status, h.Progress))
            End Sub)
    End Sub

    <Fact>
    Public Sub ClearMeReleasesThisMachinesHeldUsers()
        Host.Run(
            Sub(h)
                ' One held user belongs to this machine ('test') and one to another instance.
                h.Server("INSERT INTO HoldingUser_ VALUES (1, 'test'); INSERT INTO HoldingUser_ VALUES (2, 'elsewhere')")
                Assert.True(h.Sync.ClearMe(h.Connection, False, Host.AppPath, "BrisaLin", h.Status, h.Progress))
                ' Only the row for this machine is removed.
                Assert.Equal("2|elsewhere", h.Server("SELECT * FROM HoldingUser_"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CompareTimeSettingsKeepsTheServerTimeInTheDateTimeTable()
        Host.Run(
            Sub(h)
                Dim message As String = h.Sync.CompareTimeSettings(h.Connection, Host.AppPath, "BrisaLin", h.Status, h.Progress)
                Assert.StartsWith("PC time = ", message)
                ' Exactly one DateTime row is kept, and it has a client adjustment of 0.
                Assert.Equal("1|0", h.Local("SELECT COUNT(*), ClientAdjustment FROM [DateTime]"))
            End Sub)
    End Sub

    <Fact>
    Public Sub YearSqlListsTheFarmsYearsWithTheirLicenceType()
        Host.Run(
            Sub(h)
                h.Retrieve()
                ' YearSQL returns SQL text that is run on the global connection; the argument 1 is
                ' farm 1.
                Dim years As ADODB.Recordset = h.Glob.ADOGlobalConn.Execute(PelreNor.ClsSynchronise.YearSQL(1))
                Dim found As New List(Of String)
                Do While Not years.EOF
                    ' A null LicenseType is turned into an empty string so that the unlicensed
                    ' year compares as "2026=".
                    found.Add(years.Fields("Name").Value & "=" & If(IsDBNull(years.Fields("LicenseType").Value), "", years.Fields("LicenseType").Value))
                    years.MoveNext()
                Loop
                Assert.Equal({"2025=Full", "2026="}, found)
            End Sub)
    End Sub

    <Fact>
    Public Sub LicenseFormPricesTheCountForTheChosenLocale()
        Host.Run(
            Sub(h)
                h.RunSync(staticOnly:=True)
                Using form As New PelreNor.FrmLicense
                    form.TxtDetails(0).Text = "4"
                    form.Show()
                    form.CboLocale.SelectedItem = "United Kingdom"
                    ' A count of 4 at the United Kingdom price of 250 gives 4 × 250 = 1000, then
                    ' VAT at 0.2 gives 200, and the total is 1200; each is formatted with Standard
                    ' to match the text boxes.
                    Assert.Equal({Format(250, "Standard"), Format(1000, "Standard"), Format(200, "Standard"), Format(1200, "Standard")},
                                 form.TxtDetails.Skip(1).Select(Function(t) t.Text))
                    Assert.Equal("VAT", form.LblDetails(3).Text)
                    Assert.Equal("GBP", form.LblDetails(8).Text)
                End Using
            End Sub)
    End Sub

End Class
