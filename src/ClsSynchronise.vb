Imports RDS
Imports ADODB
Imports BrisaLinCommon

<System.Runtime.InteropServices.ProgId("ClsSynchronise_NET.ClsSynchronise")> Partial Public Class ClsSynchronise
    Implements IDisposable

    ''' <summary>
    ''' Runs a full synchronise. It reopens the local connection if needed and lets the user pick
    ''' farms and years, unless staticOnly is set or an earlier sync is unfinished. It then connects
    ''' to the server, authenticates both ways, encrypts the remote connection string, records the
    ''' clock difference, shows server messages, ensures a machine instance ID and hands over to
    ''' Synchronise. Every exit, including errors, goes through ErrExit.
    ''' </summary>
    Public Sub Sync(ByVal connection As String, Optional ByVal staticOnly As Boolean = False, Optional ByVal appPath As String = "", Optional ByVal appTitle As String = "", Optional ByVal statusBar As StatusStrip = Nothing, Optional ByVal progressBar As ProgressBar = Nothing)
        ' Cursor in effect on entry; ErrExit puts it back.
        Dim oCursor As Cursor
        Dim iResult As Integer
        Dim strMsg As String
        Dim strPassword As String, strPort As String, strUserName As String
        Dim cnPrivate As ADODB.Connection

        On Error GoTo ErrFailed
        'Attempt connection
        oCursor = Cursor.Current
        ' The cancel flag lives on the shared global object and survives earlier runs, so it is
        ' cleared first; otherwise a cancel left from a previous sync would stop this one at the
        ' first check.
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = False
        ' An already open connection is kept as is; mbHadToReOpen records that this call had to
        ' open it, and callers can read that through HadToReopen.
        If BrisaLinCommonclsGlobal_definst.ADOGlobalConn.State = ADODB.ObjectStateEnum.adStateClosed Then ' we force a reconnetc here just in case the Synch service timed the connction out.
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.ConnectionString = connection
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Open()
            mbHadToReOpen = True
        End If

        BrisaLinCommonclsGlobal_definst.AppPath = appPath
        BrisaLinCommonclsGlobal_definst.AppTitle = appTitle
        ' Synchronise later writes to Items(0) of this status bar, so when no bar is passed the
        ' one the global object already holds is kept rather than storing Nothing.
        If statusBar Is Nothing Then statusBar = BrisaLinCommonclsGlobal_definst.StatusBar
        BrisaLinCommonclsGlobal_definst.StatusBar = statusBar
        BrisaLinCommonclsGlobal_definst.ProgressBar = progressBar
        'Reset (in event of previous failed sync)
        'Check that the user/owner is not currently sync'ing from another machine

        If Not staticOnly Then
            ' A LockDown count above zero means an earlier run stopped part way (see the LockDown
            ' update at the end of Synchronise). The farm and year dialogs are then skipped, and
            ' the earlier selection is synchronised again.
            If BrisaLinCommonclsGlobal_definst.Settings.LockDown > 0 Then
                MessageBox.Show("There has been an incomplete Synch - BrisaLin will now attempt to complete it.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                cnPrivate = BrisaLinCommonclsGlobal_definst.ADOGlobalConn
                cnPrivate.Execute("Farms_ResetPurchase")
                'Farm(s) to purchase
                If Not cnPrivate.Execute("FarmsAvailableForSynch").EOF Then
                    Me.fFS = New FrmFarmsSynchronise
                    fFS.ShowDialog()
                Else
                    MessageBox.Show("You have no Farms to Synchronise ! " & vbCr & vbCr & _
                                    "Synchronise cannot continue." _
                                    , Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    GoTo ErrExit
                End If

                ' The cancel flag is checked right after each dialog closes; when it is set, the
                ' run ends at ErrExit without contacting the server.
                If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then GoTo ErrExit
                'Year(s) to purchase
                If cnPrivate.Execute("FarmsSelectedToPurchase").EOF Then
                    MessageBox.Show("You have not selected to Synchronise any Farms ! " & vbCr & vbCr & _
                                    "Synchronise cannot continue." _
                                    , Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    GoTo ErrExit
                End If
                ' Runs before the year dialog, in the same order as the farm reset and farm dialog
                ' above.
                cnPrivate.Execute("Years_ResetCalculate")

                ' When no years are available the year dialog is skipped entirely, and the sync
                ' still goes on.
                If Not cnPrivate.Execute("YearsAvailableForSynch").EOF Then
                    Me.fYS = New FrmYearsSynchronise
                    With Me.fYS
                        .MblnNormalMode = True
                        .ShowDialog()
                    End With

                End If

                If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then GoTo ErrExit

                ' Having no years selected is not fatal: the user is told and the run continues.
                ' The dynamic-field append procedure runs only when years are selected.
                If cnPrivate.Execute("YearsSelectedToPurchase").EOF Then
                    MessageBox.Show("No Years will be Synchronised for the Farms(s) selected ....." & vbCr & vbCr & _
                                    "Please note: Synchronise will however return any Years associated with new Farms.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Else
                    '[FarmID] [YearID] [MinID] [DFLDID] Compare min from query against ID of DFLDYear, use as update field 
                    '################################################################################################################################################################################
                    ' 1) Append [DFLDID] field onto [DynamicFieldYear] with value = 0
                    ' 2) Use yDFLD SQL to update [DynamicFieldYear] table
                    '################################################################################################################################################################################
                    cnPrivate.Execute("qryAppendLicenseDynamicFieldYear", , ADODB.CommandTypeEnum.adCmdStoredProc)
                End If
                ' Drops only this local reference; the object is the shared global connection,
                ' which stays open for the rest of the sync.
                cnPrivate = Nothing
            End If
            ' checkInstanceID loads InstanceId from the settings store here. An empty value makes
            ' the user confirm that a new ID may be fetched; the fetch itself happens after
            ' authentication, at the InstanceId check further down.
            If Not checkInstanceID() Then
                'New install - or problem with the register
                strMsg = "It appears that this is your first attempt at Synchronising." & vbCr & vbCr & _
                         "BrisaLin must first retrieve a unique ID for this machine." & vbCr & vbCr & _
                         "Continue ?"
                If MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.No Then
                    GoTo ErrExit
                End If
            End If


        End If

        strUserName = BrisaLinCommonclsGlobal_definst.Settings.UserID
        strPassword = BrisaLinCommonclsGlobal_definst.Settings.Password
        strPort = BrisaLinCommonclsGlobal_definst.Settings.Port
        If strPort <> "" Then
            strPort = ":" & strPort
        End If
        msServerID = "http://" & BrisaLinCommonclsGlobal_definst.Settings.Server & strPort

        ' Starts as plain uid/pwd text and is replaced by its encrypted form once both
        ' authentication steps have produced msEncryptedServerKey.
        msRemoteConnection = "uid=" & strUserName & ";pwd=" & strPassword
        ' The challenge combines the current time in the long time pattern, the application title
        ' and the machine name, so it changes between calls. serverAuthentic encrypts it and
        ' expects the server to hand the same text back.
        msTestServerAuthentic = Date.Now().ToString("T") & BrisaLinCommonclsGlobal_definst.AppTitle & computerName()
        ' The key ends with the abbreviated month and two-digit year from the 'MMM-yy' format;
        ' after a failed check, serverAuthentic replaces it with a suffix taken from a date 10
        ' days away.
        msClientKey = "Client Challenge from BrisaLin" & Date.Now().ToString("MMM-yy")
        msGeneralKey = "BrisaLin"

        ' Order matters here. connect creates moBusObj, and serverAuthentic sets
        ' msEncryptedServerKey. clientAuthentic and every later server call pass that key, so no
        ' step can move ahead of the one before it.
        If Not connect(ClsGlobal.EcmConnectMode.Synchronise) Then
            GoTo ErrExit
        End If
        If Not serverAuthentic() Then
            GoTo ErrExit
        End If
        If Not clientAuthentic() Then
            GoTo ErrExit
        End If
        ' The encryption key is msEncryptedServerKey decrypted with msClientKey. The resulting
        ' encrypted connection string is what every later execsp, SynchServer and SynchComplete
        ' call sends.
        msRemoteConnection = moEncryptobj.EncryptData(Me.msRemoteConnection, moEncryptobj.DecryptData(Me.msEncryptedServerKey, msClientKey))
        ' Called with no connection string, CompareTimeSettings skips its own setup and reuses
        ' moBusObj and the keys set above. An empty return means the server time could not be
        ' read, and the sync ends.
        If CompareTimeSettings() = "" Then
            GoTo ErrExit
        End If
        ' messaging returns False when the message query fails or the user cancels the server
        ' message dialog.
        If Not messaging() Then
            GoTo ErrExit
        End If

        If Not staticOnly Then
            fSy.UpdateStatusBarText("Checking unique machine id...")

            ' InstanceId is still empty here only when the settings store held none. A new ID is
            ' fetched and saved before the data phase, which sends the ID to the server with each
            ' table.
            If InstanceId = "" Then
                If Not handleInstanceID() Then
                    GoTo ErrExit
                End If
            End If

        End If

        ' retrieveUser is False on this path, so Synchronise runs the instance conflict and
        ' licensing checks before the non-static tables.
        iResult = Synchronise(connection, False, staticOnly, appPath, appTitle, statusBar, progressBar)
        ' COMPLETED only updates the status text. FAILED and CANCEL set frmSyncClose before
        ' showing their message, which ends the background form loop.
        Select Case iResult
            Case ClsGlobal.ESynchronise.FAILED
                frmSyncClose = True
                MessageBox.Show("Synchronise failed." & _
                                vbCr & vbCr & " - Synchronise cannot continue." & _
                                vbCr & vbCr & "Please try again, and if this problem persists then exit BrisaLin and re-start the program, then go to Help Menu and select 'I'm Locked up – Please Clear Me!'. " & _
                                vbCrLf & "If there are still issues after retrying Synchronise, please contact support." _
                                , Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Case ClsGlobal.ESynchronise.CANCEL
                frmSyncClose = True
                MessageBox.Show("Synchronise was cancelled.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Case ClsGlobal.ESynchronise.COMPLETED
                If staticOnly Then
                    fSy.UpdateStatusBarText("Refresh Static Data succeeded.")
                Else
                    fSy.UpdateStatusBarText("Synchronise succeeded.")
                End If

        End Select


' Reached on every exit, including errors. It saves settings (Synchronise may have changed
' LockDown), ends the background form loop, clears a pending cancel and restores the cursor.
ErrExit:
        BrisaLinCommonclsGlobal_definst.Settings.Save()
        frmSyncClose = True
        If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
            ' From here to Exit Sub, errors are ignored rather than sent back to ErrFailed, which
            ' itself jumps to ErrExit.
            On Error Resume Next
            BrisaLinCommonclsGlobal_definst.SynchroniseCancel = False
        End If
        Cursor.Current = oCursor
        Exit Sub
' Logs the error and marks the run cancelled, then goes through ErrExit, whose cancel branch
' clears the flag again.
ErrFailed:
        Cursor.Current = Windows.Forms.Cursors.Default
        frmSyncClose = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.Sync", MsgBoxStyle.Critical)
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        GoTo ErrExit
        Resume Next

    End Sub

    ''' <summary>
    ''' Checks that the server can read the client's challenge. The challenge is encrypted with
    ''' msClientKey and sent through AuthenticityReply; the reply, decrypted with msGeneralKey, must
    ''' equal the original text. The encrypted challenge stays in msEncryptedServerKey for
    ''' clientAuthentic and every later call.
    ''' </summary>
    Private Function serverAuthentic() As Boolean

        Dim retVal As Boolean = False
        Dim strError As String
        Dim strServerKey As String
        ' A Static local keeps its count across calls on the same instance. Calls one to three
        ' contact the server; the fourth call is refused without contacting it.
        Static intChallenge As Integer

        On Error GoTo ErrFailed
        strError = ""
        serverAuthentic = False
        ' Server tries to decrypt client key string, failing that after 3 attempts or if it just times out, probably got wrong ID/PW !
        If intChallenge > 2 Then
            frmSyncClose = True
            ClsGlobal.RecordError("Server authenticity test failed. You cannot Synchronise.", MsgBoxStyle.Critical)


        Else
            intChallenge = intChallenge + 1
            With moEncryptobj
                Me.msEncryptedServerKey = .EncryptData(Me.msTestServerAuthentic, Me.msClientKey)
                strServerKey = moBusObj.AuthenticityReply(Me.msEncryptedServerKey, strError)
                ' A non-empty error text from the business object is handled like a run-time error
                ' and reported through ErrFailed together with that text.
                If strError > "" Then
                    GoTo ErrFailed
                End If
                strServerKey = .DecryptData(strServerKey, Me.msGeneralKey)
                If strServerKey = Me.msTestServerAuthentic Then
                    serverAuthentic = True
                Else
                    ' After a failure the next key takes its suffix from a date shifted by 10
                    ' days: backward after the first failure, forward after later ones. The suffix
                    ' only changes when today is within 10 days of a month boundary; for example,
                    ' on the 3rd of a month the first retry key names the previous month.
                    If intChallenge = 1 Then
                        Me.msClientKey = "Client Challenge from BrisaLin" & _
                                              Date.Now.AddDays(-10).ToString("MMM-yy")

                    Else
                        Me.msClientKey = "Client Challenge from BrisaLin" & _
                                             Date.Now.AddDays(10).ToString("MMM-yy")
                    End If
                    serverAuthentic = retVal
                End If
            End With
        End If
ErrExit:
        retVal = serverAuthentic
        Exit Function
ErrFailed:
        serverAuthentic = False
        Cursor.Current = Windows.Forms.Cursors.Default
        frmSyncClose = True
        ' mbStartupMode is True only while CompareTimeSettings runs with a connection string.
        ClsGlobal.RecordError(strError & vbCrLf & Err.Description & vbCrLf & "Source: clsSynchronise.ServerAuthentic", MsgBoxStyle.Critical, mbStartupMode = False) ' But don't show the msg if we are in the startup checks
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        GoTo ErrExit
        Resume Next

    End Function
    ''' <summary>
    ''' Proves the client can read what the server sends. The string from ClientAuthenticGet is
    ''' decrypted with msEncryptedServerKey as the key, re-encrypted with msClientKey and passed to
    ''' ClientAuthenticAnswer, which decides the result. serverAuthentic must have set
    ''' msEncryptedServerKey first; a False answer shows a message and leaves the result at its
    ''' default False.
    ''' </summary>
    Private Function clientAuthentic() As Boolean
        Dim strClientBack As String
        Dim strServerKey As String

        On Error GoTo ErrFailed
        'Server tries to decrypt its own string in its own passame
        With moEncryptobj
            strServerKey = moBusObj.ClientAuthenticGet(msEncryptedServerKey)
            strServerKey = .DecryptData(strServerKey, msEncryptedServerKey)
            strClientBack = .EncryptData(strServerKey, msClientKey)
            'Server checks if is same as own test string
            If moBusObj.ClientAuthenticAnswer(strClientBack) Then
                clientAuthentic = True
            Else
                'Got the Username or PW wrong...
                frmSyncClose = True
                MessageBox.Show("Client authenticity test failed. You cannot Synchronise.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End With
ErrExit:
        Exit Function

' Errors mark the run cancelled; the result stays at its default False.
ErrFailed:
        Cursor.Current = Windows.Forms.Cursors.Default
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        frmSyncClose = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.ClientAuthentic", MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Runs the data transfer itself. Static tables go first. Unless staticOnly is set, the
    ''' conflict and licensing checks and the non-static tables follow, then the server completion
    ''' call and the free-area update for each farm. Every path ends at Completion, which writes the
    ''' elapsed time and adjusts the saved LockDown count that Sync uses to detect an unfinished
    ''' run.
    ''' </summary>
    Public Function Synchronise(ByVal connection As String, ByVal retrieveUser As Boolean, Optional ByVal staticOnly As Boolean = False, Optional ByVal appPath As String = "", Optional ByVal appTitle As String = "", Optional ByVal statusBar As StatusStrip = Nothing, Optional ByVal progressBar As ProgressBar = Nothing) As ClsGlobal.ESynchronise
        Dim lngRecordAffected As Integer
        Dim blnOK As Boolean
        Dim intQueryVal As Integer
        Dim oCursor As Cursor
        Dim i As Integer

        On Error GoTo ErrFailed
        Dim rsInstanceCheck As ADODB.Recordset
        Dim objRsFarm As ADODB.Recordset
        Dim strError As String = ""
        Dim strSql As String = ""

        ' The -1 set just below means no non-static table has completed yet; synchNonStaticTables
        ' counts tables up from 1, and the LockDown update at Completion reads the result.
        oCursor = Cursor.Current
        'Connects and syncs farms

        mlngTablesComplete = -1
        ' The same reopen as in Sync, so Synchronise also works when it is called directly.
        If BrisaLinCommonclsGlobal_definst.ADOGlobalConn.State = ADODB.ObjectStateEnum.adStateClosed Then ' we force a reconnetc here just in case the Synch service timed the connction out.
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.ConnectionString = connection
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Open()
            mbHadToReOpen = True
        End If

        BrisaLinCommonclsGlobal_definst.AppPath = appPath
        BrisaLinCommonclsGlobal_definst.AppTitle = appTitle
        If statusBar Is Nothing Then statusBar = BrisaLinCommonclsGlobal_definst.StatusBar
        BrisaLinCommonclsGlobal_definst.StatusBar = statusBar
        BrisaLinCommonclsGlobal_definst.ProgressBar = progressBar

        With Me.fSy
            .UpdateStatusBarText("Transferring static data ...")
            .UpdateCancelEnabled(True)
        End With

        ' Times are seconds since midnight stored as Integer, so elapsed values are whole seconds.
        ' The same start time is also used for the session total at Completion.
        mlTimerStart = Date.Now().TimeOfDay.TotalSeconds
        Synchronise = Me.synchStaticTables()
        mlElapsedTime = Date.Now().TimeOfDay.TotalSeconds - Me.mlTimerStart
        ' Writes into Items(0), which is why a status bar must be available (see the fallback
        ' above).
        statusBar.Items(0).Text = "Static Synchronise took " & mlElapsedTime & " secs."
        statusBar.Refresh()

        ' A cancelled or failed static phase skips everything else and leaves mlngTablesComplete
        ' at -1.
        Select Case Synchronise
            Case ClsGlobal.ESynchronise.CANCEL
                GoTo Completion
            Case ClsGlobal.ESynchronise.FAILED
                GoTo Completion
        End Select

        If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
            Synchronise = ClsGlobal.ESynchronise.CANCEL
        Else
            ' UpdateCancelEnabled(False) is called once the static phase has passed; the cancel
            ' flag is still checked later on.
            Me.fSy.UpdateCancelEnabled(False)

            If Not staticOnly Then

                If Not retrieveUser Then

                    ' With LockDown above zero, the conflict and licensing checks are skipped, as
                    ' in Sync, and the run goes straight to the non-static tables with the earlier
                    ' selection.
                    If BrisaLinCommonclsGlobal_definst.Settings.LockDown = 0 Then

                        'Retrieve the InstanceIDs from the dummy users (results from users of the farms)
                        'Checks whether this user (machine/user) has lost access. If so re-fetch of this
                        'machine's ID and start of new user table.
                        strSql = "SELECT DISTINCT UserServerID AS ServerID, UserID, Username, Fullname FROM FarmsSelectedToPurchase"
                        rsInstanceCheck = New ADODB.Recordset
                        ' A keyset cursor, so the Requery below re-runs the query after farms have
                        ' been unticked.
                        rsInstanceCheck.Open(strSql, BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdText)

                        If Not rsInstanceCheck.EOF Then
                            Do While Not rsInstanceCheck.EOF
                                If Not Convert.IsDBNull(rsInstanceCheck.Fields("ServerID").Value) Then
                                    ' DoingAnotherSync returns -1 when the server cannot be
                                    ' queried, which fails the run, 0 when no other instance holds
                                    ' this user, and 1 when another instance does. On 1, that
                                    ' user's farms get Purchase=False, so the rest of the run
                                    ' leaves them out.
                                    intQueryVal = DoingAnotherSync(rsInstanceCheck.Fields("ServerID").Value)
                                    Select Case intQueryVal
                                        Case -1
                                            Synchronise = ClsGlobal.ESynchronise.FAILED
                                            GoTo Completion
                                        Case 0
                                            'Next record.
                                        Case 1
                                            frmSyncClose = True

                                            MessageBox.Show("Another BrisaLin user is currently Synchronising data for the owner of one of the Farms selected (Farmer/Client '" & rsInstanceCheck.Fields("Fullname").Value & "')." & vbCr & vbCr & _
                                                            "- Only one user may Synchronise a particular Farmer/Client's data at one time." & vbCr & vbCr & _
                                                            "You will need to re-run the Synchronise process for this data when the other BrisaLin user has finished.", "Synchronise conflict.", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Execute("Update Farm SET Purchase=False WHERE UserID = " & rsInstanceCheck.Fields("UserID").Value) 'Remove Farms from being bought
                                        Case Else
                                    End Select
                                End If
                                rsInstanceCheck.MoveNext()
                            Loop
                        End If

                        ' Requery re-runs the distinct-user query after the Purchase changes. No
                        ' rows left means every selected farm was removed, and the run ends as
                        ' CANCEL.
                        rsInstanceCheck.Requery() 'Points at the 'free' Farm/Year for retrieval.
                        If rsInstanceCheck.EOF Then
                            rsInstanceCheck.Close()
                            Synchronise = ClsGlobal.ESynchronise.CANCEL
                            GoTo Completion
                        End If
                        rsInstanceCheck.Close()

                        ' handleLicensing reads FarmsSelectedToPurchase, so it sees only the farms
                        ' left after the conflict step.
                        If Not handleLicensing() Then
                            Synchronise = ClsGlobal.ESynchronise.CANCEL 'This should revert to the last locked state.
                            GoTo Completion
                        End If

                    End If

                End If

                ' Lets pending window messages run before the labels are rewritten.
                System.Windows.Forms.Application.DoEvents()

                With Me.fSy

                    ' Sets the label texts for this phase; synchNonStaticTables later sets the
                    ' state of the label whose index equals each table's Order value.
                    .UpdateLabel(0, "Synchronise Farmers/Clients")
                    .UpdateLabel(1, "Synchronise Farms")
                    .UpdateLabel(2, "Synchronise Groups")
                    .UpdateLabel(3, "Synchronise Farm Groups")

                    .UpdateLabel(4, "Fetch Benchmark Years")
                    .UpdateLabel(5, "Synchronise Years - General")
                    .UpdateLabel(6, "Synchronise Years - Detail")


                    .UpdateLabel(7, "Synchronise Year Categories")
                    .UpdateLabel(8, "Synchronise Year Subcategories")
                    .UpdateLabel(9, "Synchronise Year Cashflow Values")


                    .UpdateLabel(10, "")
                    .UpdateLabel(11, "")
                    .UpdateLabel(12, "")

                    For i = 0 To 9
                        .UpdateBoldLabel(i, FrmSynchronise.LabelState.ToDo)
                    Next

                    .UpdateBoldLabel(10, FrmSynchronise.LabelState.NoPicture)
                    .UpdateBoldLabel(11, FrmSynchronise.LabelState.NoPicture)
                    .UpdateBoldLabel(12, FrmSynchronise.LabelState.NoPicture)

                End With

                If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
                    Synchronise = ClsGlobal.ESynchronise.CANCEL
                Else

                    'Begin the update of dynamic tabes
                    Synchronise = Me.synchNonStaticTables(retrieveUser)

                    '#########################################################################################################
                    If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
                        ' A cancel during the table loop is logged without a message box (third
                        ' argument False) and overrides the loop's result.
                        ClsGlobal.RecordError("User cancelled Synch !" & vbCrLf & "Source: clsSynchronise.Synchronise", MsgBoxStyle.Critical, False)
                        Synchronise = ClsGlobal.ESynchronise.CANCEL
                        '#########################################################################################################

                        'Compete the operation, i.e. tell the Server that it was acknowldged successfully
                    ElseIf mlngTablesComplete >= 9 Then
                        ' Runs only when at least 9 non-static tables were counted. It tells the
                        ' server the run finished, sending the table count and the instance ID.
                        ' Its error text is reported on failure.
                        blnOK = moBusObj.SynchComplete(msRemoteConnection, Me.msEncryptedServerKey, mlngTablesComplete, mstrInstanceID, strError)

                        If Not blnOK Then

                            frmSyncClose = True
                            ClsGlobal.RecordError(strError & vbCrLf & "Source: clsSynchronise.Synchronise", MsgBoxStyle.Critical)
                            Synchronise = ClsGlobal.ESynchronise.FAILED
                        Else

                            ''########################################################################################################################################################################################################################
                            '' This section ensures that any ID which has been 'Freed Up' in the synch is updated with the relevant member which is to use that 'FreeArea' on that farm.
                            ''########################################################################################################################################################################################################################

                            strSql = "SELECT * FROM FARM"

                            objRsFarm = New ADODB.Recordset()
                            objRsFarm.Open(strSql, BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdText)

                            ' For each local farm, YearsFreeAreaYears returns a count in its first
                            ' field, and FarmFreeAreaUsed_Update is then given the farm ID and
                            ' that count.
                            While Not objRsFarm.EOF

                                Dim objCmd As New ADODB.Command()

                                objCmd.ActiveConnection = BrisaLinCommonclsGlobal_definst.ADOGlobalConn

                                objCmd.CommandText = "YearsFreeAreaYears"
                                objCmd.CommandType = ADODB.CommandTypeEnum.adCmdStoredProc

                                ' Executing with an array passes the farm ID field as the
                                ' procedure's parameter value.
                                Dim rsFreeAreaYears As ADODB.Recordset = objCmd.Execute(, New Object() {objRsFarm.Fields("ID")})

                                ' Reset for each farm, so a farm whose procedure returns no rows
                                ' gets 0 rather than the previous farm's count.
                                lngRecordAffected = 0
                                If Not rsFreeAreaYears.EOF Then
                                    ' We've at least one record that match the parameters.
                                    lngRecordAffected = rsFreeAreaYears.Fields(0).Value
                                End If

                                rsFreeAreaYears.Close()
                                rsFreeAreaYears = Nothing
                                objCmd = Nothing


                                Dim objCmdFreeAreaUsed As New ADODB.Command()
                                objCmdFreeAreaUsed.ActiveConnection = BrisaLinCommonclsGlobal_definst.ADOGlobalConn

                                objCmdFreeAreaUsed.CommandText = "EXECUTE FarmFreeAreaUsed_Update"
                                objCmdFreeAreaUsed.CommandType = ADODB.CommandTypeEnum.adCmdText

                                objCmdFreeAreaUsed.Execute(, New Object() {objRsFarm.Fields("ID"), lngRecordAffected}) ' Empty and excess parms do not crash ADO.

                                objCmdFreeAreaUsed = Nothing

                                objRsFarm.MoveNext()


                            End While

                            objRsFarm.UpdateBatch()
                            objRsFarm.Close()

                            ''''#######################################################################################################################################################################################################################
                            ''' End of Operations aimed at freeing up FreeArea's lost in the purchase process !
                            ''''#######################################################################################################################################################################################################################

                        End If
                    End If
                End If
            End If
        End If

' Reached from every path, errors included; rsInstanceCheck can still be open when an early exit
' happened inside the conflict loop.
Completion:
        If rsInstanceCheck IsNot Nothing AndAlso rsInstanceCheck.State = ADODB.ObjectStateEnum.adStateOpen Then rsInstanceCheck.Close()
        'Get time for story and display in status bar next to the progress status
        '#####################################################################
        mlElapsedTime = Date.Now().TimeOfDay.TotalSeconds - Me.mlTimerStart
        If staticOnly Then
            statusBar.Items(0).Text = "Total Synchronise Session took " & mlElapsedTime & " secs."
        Else
            statusBar.Items(0).Text = "Total Synchronise Session including Farms and Years took " & mlElapsedTime & " secs."
        End If
        statusBar.Refresh()

        'update the lockdown count.
        If BrisaLinCommonclsGlobal_definst.Settings.LockDown <> 0 And mlngTablesComplete = -1 Then
            ' A run that failed before any non-static table (count -1) raises a LockDown that is
            ' already non-zero, and 9 or more tables reset it to 0.
            BrisaLinCommonclsGlobal_definst.Settings.LockDown += 1
        ElseIf mlngTablesComplete >= 9 Then
            BrisaLinCommonclsGlobal_definst.Settings.LockDown = 0
        Else
            ' CInt(True) is -1 in VB, and Math.Abs turns it into 1. So 1 to 8 counted tables add
            ' 1, for example LockDown 0 with 5 tables becomes 1. A count of -1 with LockDown 0
            ' adds CInt(False) = 0 and leaves it unchanged.
            BrisaLinCommonclsGlobal_definst.Settings.LockDown += Math.Abs(CInt(mlngTablesComplete < 9 And (mlngTablesComplete <> -1)))
        End If

        ' Saved here as well as in Sync, so a direct caller of Synchronise keeps the new LockDown
        ' value.
        BrisaLinCommonclsGlobal_definst.Settings.Save()
        Cursor.Current = oCursor

        Exit Function

' Errors return FAILED and still go through Completion, so the elapsed time and the LockDown
' bookkeeping always run.
ErrFailed:
        Cursor.Current = Windows.Forms.Cursors.Default
        frmSyncClose = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.Syncronise", MsgBoxStyle.Critical)
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        Synchronise = ClsGlobal.ESynchronise.FAILED
        GoTo Completion
        Resume Next
    End Function


End Class
