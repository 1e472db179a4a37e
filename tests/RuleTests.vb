''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests

    Private Shared ReadOnly NL As String = Environment.NewLine

    ''' <summary>
    ''' NextJob runs before each call so that every password check is a separate job.
    ''' </summary>
    Private Shared Function checkPassword(ByVal h As Host, ByVal user As String, ByVal password As String) As ClsGlobal.ErResult
        h.NextJob()
        Return h.Sync.CheckPassword(h.Connection, user, password, Host.AppPath, "BrisaLin", h.Status, h.Progress)
    End Function

    Private Shared Function errorLog() As String
        ' Errors are appended to Errors.log under the application data path, and the tests read
        ' that file to see what the server refused.
        Return File.ReadAllText(ClsGlobal.GetAppDataPath() & "Errors.log")
    End Function

    <Fact>
    Public Sub CheckPasswordTellsAWrongNameFromAWrongPassword()
        Host.Run(
            Sub(h)
                Assert.Equal(ClsGlobal.ErResult.WRONG_NAME, checkPassword(h, "nobody", "demo"))
                Assert.Equal(ClsGlobal.ErResult.WRONG_PASSWORD, checkPassword(h, "other", "demo"))
                Assert.Equal(ClsGlobal.ErResult.PASSWORDOK, checkPassword(h, "other", "other"))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheServerRefusesAWrongLoginAndNothingIsSynchronised()
        Host.Run(
            Sub(h)
                ' A random user name guarantees that the server refuses the login.
                Dim stranger As String = "u" & Guid.NewGuid().ToString("N").Substring(0, 8)
                h.Glob.Settings.UserID = stranger
                h.RunSync(staticOnly:=True)
                Assert.Contains("Login failed for user '" & stranger & "'", errorLog())
                h.Glob.Settings.UserID = "demo"
                h.Glob.Settings.Password = stranger
                h.NextJob()
                ' With a wrong password, CompareTimeSettings returns an empty string instead of
                ' the time comparison.
                Assert.Equal("", h.Sync.CompareTimeSettings(h.Connection, Host.AppPath, "BrisaLin", h.Status, h.Progress))
                ' Neither static rows nor the server time reached the local database.
                Assert.Equal("", h.Local("SELECT * FROM GroupType") & h.Local("SELECT * FROM [DateTime]"))
            End Sub)
    End Sub

    <Fact>
    Public Sub AFarmOwnerSynchronisingElsewhereHasTheirFarmsUnpicked()
        Host.Run(
            Sub(h)
                h.Retrieve()
                h.NextJob()
                ' Holding user 1 on another instance makes the farms' owner appear to be
                ' synchronising elsewhere.
                h.Server("INSERT INTO HoldingUser_ VALUES (1, 'elsewhere')")
                h.Answer("Select Farm(s)", "Select All", "Ok")
                h.Answer("Select Years", "Ok")
                h.RunSync()
                Assert.True(h.Saw("Farmer/Client 'Demo Farmer'"))
                ' Both farms are unticked for purchase, and the run is then cancelled.
                Assert.Equal("False" & NL & "False", h.Local("SELECT Purchase FROM Farm"))
                Assert.True(h.Saw("Synchronise was cancelled."))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheFarmDialogStopsSyncForAFarmOutsideAnAccountGroupOrOnCancel()
        Host.Run(
            Sub(h)
                h.Retrieve()
                ' Farm 2 is marked as not joined to an account group.
                h.Local("UPDATE FarmGroup SET GroupOK = 0 WHERE FarmID = 2")
                h.NextJob()
                h.Answer("Select Farm(s)", "Select All", "Ok")
                h.RunSync()
                Assert.True(h.Saw("NOT joined to a BrisaLin Account Group"))
                Assert.True(h.Saw("South Farm"))
                ' Only the farm outside a group is unticked, and the years dialog never opens.
                Assert.Equal("1|True" & NL & "2|False", h.Local("SELECT ID, Purchase FROM Farm ORDER BY ID"))
                Assert.False(h.Saw("Select Years"))

                h.NextJob()
                h.Answer("Select Farm(s)", Sub(f)
                                               ' A column width is changed before Cancel so that
                                               ' the test can check that the grid layout is still
                                               ' saved when the dialog is cancelled.
                                               CType(f, PelreNor.FrmFarmsSynchronise).VSFlexGrid1.Columns(3).Width = 123
                                               CType(f, PelreNor.FrmFarmsSynchronise).Cmdcancel.PerformClick()
                                           End Sub)
                h.RunSync()
                Assert.False(h.Saw("Select Years"))
                Assert.Contains("Width=""123""", File.ReadAllText(ClsGlobal.GetAppDataPath() & "Grids/Grid_FarmsSyncronise.xml"))
            End Sub)
    End Sub

    <Fact>
    Public Sub NoFarmsOrNoFarmChosenStopsSyncWithItsMessage()
        Host.Run(
            Sub(h)
                ' The local database has no farms yet, so the run stops at the first check.
                h.RunSync()
                Assert.True(h.Saw("You have no Farms to Synchronise"))
                h.NextJob()
                h.Retrieve()
                h.NextJob()
                ' Clicking Ok without selecting anything chooses no farm.
                h.Answer("Select Farm(s)", "Ok")
                h.RunSync()
                Assert.True(h.Saw("You have not selected to Synchronise any Farms"))
                Assert.False(h.Saw("Select Years"))
            End Sub)
    End Sub

    <Fact>
    Public Sub AnErrorMessageFromTheServerCancelsWhereInformationDoesNot()
        Host.Run(
            Sub(h)
                ' The first message is only shown; the run goes on after Ok and writes the two
                ' GroupType rows.
                h.Server("INSERT INTO Message VALUES ('Note the new release.', 2, 'none')")
                h.Answer("BrisaLin Messages", "Ok")
                h.RunSync(staticOnly:=True)
                Assert.Equal("2", h.Local("SELECT COUNT(*) FROM GroupType"))

                ' GroupType is emptied so that the second run's effect can be counted from zero.
                h.Local("DELETE FROM GroupType")
                h.Server("INSERT INTO Message VALUES ('This version can no longer synchronise.', 1, 'none')")
                h.NextJob()
                h.RunSync(staticOnly:=True)
                ' The second message stops the run before any static table is written.
                Assert.Equal("0", h.Local("SELECT COUNT(*) FROM GroupType"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelOnTheProgressWindowCancelsSync()
        Host.Run(
            Sub(h)
                h.Server("INSERT INTO Message VALUES ('Note the new release.', 2, 'none')")
                h.Answer("BrisaLin Messages", Sub(f)
                                                    ' The progress window hides behind the messages; its Cancel is clicked all the same.
                                                    Dim progress = Application.OpenForms.OfType(Of PelreNor.FrmSynchronise)().Single()
                                                    ' OnClick is invoked directly because PerformClick
                                                    ' does nothing on a button that cannot be selected,
                                                    ' such as one in a hidden window.
                                                    GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(progress.CmdCancel, {EventArgs.Empty})
                                                    CType(f, PelreNor.FrmMessages).CmdOk.PerformClick()
                                                End Sub)
                h.RunSync(staticOnly:=True)
                Assert.True(h.Saw("Synchronise was cancelled."))
                Assert.Equal("0", h.Local("SELECT COUNT(*) FROM GroupType"))
            End Sub)
    End Sub

    <Fact>
    Public Sub LockDownCountsARunThatFailedPartWayAndOneThatFailedBeforeAnyTable()
        Host.Run(
            Sub(h)
                ' Without the Group_Mods view the retrieve fails after the farm tables were
                ' written, so LockDown becomes 1 and the farm rows stay.
                h.Local("DROP VIEW Group_Mods")
                Assert.Equal(ClsGlobal.ESynchronise.FAILED, h.Retrieve())
                Assert.Equal(1, h.Glob.Settings.LockDown)
                Assert.Equal("North Farm" & NL & "South Farm", h.Local("SELECT Name FROM Farm"))

                ' Without User_Mods the next retrieve fails before any table, and LockDown counts
                ' up to 2.
                h.Local("DROP VIEW User_Mods")
                h.NextJob()
                Assert.Equal(ClsGlobal.ESynchronise.FAILED, h.Retrieve())
                Assert.Equal(2, New ClsSettings().LockDown)
            End Sub)
    End Sub

    <Fact>
    Public Sub SyncKeepsTheLaterChangeOfARowOnBothSides()
        Host.Run(
            Sub(h)
                h.Retrieve()
                ' The server changes a Year row and this client changes a Farm row, each with its
                ' own Modified time.
                h.Server("UPDATE [Year] SET Name = '2025-revised', Modified = '2026-12-15 09:00:00' WHERE ID = 1")
                h.Local("UPDATE Farm SET Name = 'North Farm renamed', Modified = '2026-12-15 10:00:00' WHERE ID = 1")
                h.NextJob()
                h.Glob.Settings.LockDown = 1
                h.Answer("incomplete Synch", "OK")
                h.RunSync()
                Dim rows As String = "SELECT Name FROM [Year] WHERE ID = 1 UNION ALL SELECT Name FROM Farm WHERE ID = 1"
                Assert.Equal("2025-revised" & NL & "North Farm renamed", h.Server(rows))
                ' After the run both sides hold both changes.
                Assert.Equal(h.Server(rows), h.Local(rows))
            End Sub)
    End Sub

    <Fact>
    Public Sub MoreStaticTablesOnTheServerReplaceTheLocalList()
        Host.Run(
            Sub(h)
                ' Removing one local entry gives the server the longer list, so the local list is
                ' replaced.
                h.Local("DELETE FROM zsysSynchModifications WHERE TableName = 'LicenseSettings'")
                h.RunSync(staticOnly:=True)
                ' The replaced list has 13 tables, and LicenseSettings has been filled with its 3
                ' locale rows.
                Assert.Equal("13", h.Local("SELECT COUNT(*) FROM zsysSynchModifications"))
                Assert.Equal("3", h.Local("SELECT COUNT(*) FROM LicenseSettings"))
            End Sub)
    End Sub

    <Fact>
    Public Sub LicencesNeededGrowByOneForEveryThreeFreeAreasOverTheAllowance()
        Dim lookUp As Reflection.MethodInfo = GetType(PelreNor.ClsSynchronise).GetMethod("lookUpLicenses", BindingFlags.NonPublic Or BindingFlags.Static)
        ' Differences 0 to 3 need one licence, 4 to 6 need two, and 7 needs three, so each further
        ' block of three adds one.
        Assert.Equal({1, 1, 2, 2, 3}, {0, 3, 4, 6, 7}.Select(Function(difference) CInt(lookUp.Invoke(Nothing, {difference}))))
        Dim calculate As Reflection.MethodInfo = GetType(PelreNor.ClsSynchronise).GetMethod("calculateNoOfLicenses", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim over As Object() = {10, 2, 1}
        Dim under As Object() = {1, 3, 1}
        ' Invoke copies ByRef results back into the argument arrays, so over(2) and under(2) read
        ' the counts afterwards.
        Assert.True(calculate.Invoke(Nothing, over))
        Assert.True(calculate.Invoke(Nothing, under))
        Assert.Equal({3, 1}, {over(2), under(2)})
    End Sub

    <Fact>
    Public Sub AccountLicensingUnticksAFarmBillingLeavesUnpaidAndExtendsOnePaidFor()
        Host.Run(
            Sub(h)
                h.Retrieve()
                ' Farm 1 is set up for purchase with one full licence that expired in 2020, and
                ' all of its years are ticked to calculate.
                h.Local("UPDATE Farm SET Purchase = -1, License_Full = 1, NoOfLicensesReqd = 1, LicenseExpiry = '2020-01-01 00:00:00' WHERE ID = 1;" &
                        "UPDATE [Year] SET Calculate = -1 WHERE FarmID = 1")
                Assert.Equal(ClsGlobal.ErResult.PASSWORDOK, checkPassword(h, "demo", "demo"))
                h.Answer("1 Full License(s)", "OK")
                h.Answer("not enough Credit", "OK")
                ' With too little credit, the farm is unticked, its expiry stays at 2020, its
                ' allowance is 3 and its years are unticked.
                Assert.True(accountLicensing(h))
                Assert.Equal("False|3|2020-01-01", h.Local("SELECT Purchase, FreeAreaAllowance, substr(LicenseExpiry, 1, 10) FROM Farm WHERE ID = 1"))
                Assert.Equal("0|0", h.Local("SELECT group_concat(Calculate, '|') FROM [Year] WHERE FarmID = 1"))

                h.Local("UPDATE Farm SET Purchase = -1 WHERE ID = 1")
                ' Once transactions complete, the purchase stands: the allowance becomes 6, expiry
                ' moves 12 months from today, and one AccountTransaction is written for North
                ' Farm.
                RocketBusObj.CBO.TransactionsComplete = True
                Assert.True(accountLicensing(h))
                Assert.Equal("True|6|" & Date.Today.AddMonths(12).ToString("yyyy-MM-dd"), h.Local("SELECT Purchase, FreeAreaAllowance, substr(LicenseExpiry, 1, 10) FROM Farm WHERE ID = 1"))
                Assert.Equal("1|1|North Farm|1", h.Server("SELECT GroupServerID, FarmServerID, FarmName, Quantity FROM AccountTransaction"))
                Assert.Equal("", h.Local("SELECT Value FROM DynamicFieldYear WHERE YearID = 1 AND DynamicFieldID = 11352"))
            End Sub)
    End Sub

    ''' <summary>doAccountLicensing, which the licence server's refusal keeps every Sync from reaching.</summary>
    Private Shared Function accountLicensing(ByVal h As Host) As Boolean
        ' FarmsSelectedToPurchase is opened as a keyset recordset with batch-optimistic locking,
        ' which is the form the private doAccountLicensing receives when called through
        ' reflection.
        Dim farms As ADOR.Recordset = New ADOR.Recordset
        farms.Open("Select * From FarmsSelectedToPurchase", h.Glob.ADOGlobalConn, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockBatchOptimistic, 1)
        Return GetType(PelreNor.ClsSynchronise).GetMethod("doAccountLicensing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(h.Sync, {h.Glob.ADOGlobalConn, farms})
    End Function

End Class
