Imports System.ComponentModel
Imports System.Text

Imports RDS
Imports ADODB
Imports ADOR
Imports BrisaLinCommon
Partial Public Class ClsSynchronise
    ''' <summary>
    ''' Set by messaging when the server returns messages for this client version. localInsertStatic
    ''' then skips static tables that do not exist locally and does not report insert errors.
    ''' </summary>
    Private mbDifferentVersionFromServer As Boolean
    ''' <summary>
    ''' True only while CompareTimeSettings runs with a connection string; serverAuthentic passes
    ''' mbStartupMode = False to RecordError.
    ''' </summary>
    Private mbStartupMode As Boolean
    Private moParent As Form
    ''' <summary>
    ''' Late-bound business object, created locally or through RDS by createBusObj. Every server
    ''' call made on it (execsp, SynchServer, ConnectedRS and the rest) is resolved at run time, so
    ''' a misspelt method only fails when it is reached.
    ''' </summary>
    Private moBusObj As Object
    Private ds As DataSpace
    ''' <summary>
    ''' Plain 'uid=…;pwd=…' text until authentication finishes, then the encrypted form sent with
    ''' each server call.
    ''' </summary>
    Private msRemoteConnection As String = ""
    Private msServerID As String = ""
    ''' <summary>
    ''' Challenge text rebuilt by each entry point from the time, the title and the machine name;
    ''' compared with the server's decrypted reply.
    ''' </summary>
    Private msTestServerAuthentic As String = ""
    ''' <summary>
    ''' Key text ending in a month-year suffix; serverAuthentic may replace it with a suffix from a
    ''' date 10 days away.
    ''' </summary>
    Private msClientKey As String = ""
    ''' <summary>
    ''' The challenge encrypted with msClientKey; after serverAuthentic it goes with every server
    ''' call as the session key.
    ''' </summary>
    Private msEncryptedServerKey As String = ""
    ''' <summary>
    ''' Fixed key used to decrypt the server's authenticity reply.
    ''' </summary>
    Private msGeneralKey As String = ""
    Private moEncryptobj As BrisaLinCommon.ClsEncrypt
    Private mbHadToReOpen As Boolean
    ''' <summary>
    ''' -1 means no non-static table has finished. Otherwise it holds the number counted by
    ''' synchNonStaticTables, with AvailableYear excluded. Synchronise reads it for SynchComplete
    ''' and for the LockDown update.
    ''' </summary>
    Private mlngTablesComplete As Integer
    ''' <summary>
    ''' Backing field of InstanceId. It is loaded from and saved to the settings store and sent to
    ''' the server to identify this machine.
    ''' </summary>
    Private mstrInstanceID As String = ""
    ''' <summary>
    ''' Seconds since midnight at the start of the static phase, stored as an Integer.
    ''' </summary>
    Private mlTimerStart As Integer
    Private mlElapsedTime As Integer
    ' Licensing level
    Private Enum eLICENSING_LEVEL
        eUSER = 1
        eACCOUNT = 2
    End Enum

    ''' <summary>
    ''' Dynamic field ID whose value YearSQL returns as LicenseType and which resetALLLicensesToFull
    ''' clears.
    ''' </summary>
    Private Const DFLDID_LicenseType As Integer = 11352
    Private Const cstrSUPPORT_MSG As String = " - Synchronise cannot continue." & _
                                    vbCr & vbCr & "Please try again, and if this problem persists then exit BrisaLin and re-start the program, then go to Help Menu and select 'I'm Locked up – Please Clear Me!'. " & _
                                    vbCrLf & "If there are still issues after retrying Synchronise, please contact support."
    Private fFS As FrmFarmsSynchronise
    Private fYS As FrmYearsSynchronise
    Private fSy As FrmSynchronise
    Private fM As FrmMessages = New FrmMessages
    ''' <summary>
    ''' Runs the sync form loop in BackgroundWorker1_DoWork; WithEvents attaches the DoWork and
    ''' ProgressChanged handlers below.
    ''' </summary>
    Private WithEvents BackgroundWorker1 As BackgroundWorker
    ''' <summary>
    ''' Setting it True ends the DoWork loop, which then closes the form. It is set before most
    ''' error message boxes and on every exit path.
    ''' </summary>
    Private frmSyncClose As Boolean = False
    ''' <summary>
    ''' Set True by ProgressChanged once the form is shown; connect waits on it.
    ''' </summary>
    Private frmSyncLoaded As Boolean = False

    ''' <summary>
    ''' Collects error text from tolerated table failures across the non-static loop; a non-empty
    ''' value at the end triggers the summary message.
    ''' </summary>
    Private strFullErr As String = ""
    ''' <summary>
    ''' Makes the cleanup in Dispose run only once.
    ''' </summary>
    Private disposedValue As Boolean

#Region "Years Info"


    ''' <summary>
    ''' Builds SQL for every Year row of one farm plus a LicenseType column taken from the
    ''' DynamicFieldYear row with the license field ID. The LEFT JOIN keeps years that have no such
    ''' row, with LicenseType Null. Str() puts a leading space before a non-negative number, giving
    ''' ' 11352', which the SQL ignores.
    ''' </summary>
    Public Shared ReadOnly Property YearSQL(ByVal lfarmid As Integer) As String

        'SQl to return info for relevant farmid, we use nvl (Oracle) if msSQL use ISNULL <- prob case sensitive
        Get
            Return "Select [Year].*, " & _
                   " d.Value as [LicenseType] From [Year] " & _
                   "LEFT JOIN DynamicFieldYear d on ([Year].Id = d.YearID and d.DynamicFieldID=" & _
                   Str(DFLDID_LicenseType) & " ) WHERE [Year].FarmID =" & lfarmid
        End Get

    End Property

#End Region
#Region "Name Vaules"
    Public Sub ParentForm(ByVal value As Form)
        moParent = value
    End Sub
    ''' <summary>
    ''' True once any entry point had to open the closed global connection; no code in this class
    ''' sets it back to False.
    ''' </summary>
    Public ReadOnly Property HadToReopen() As Boolean
        Get
            Return mbHadToReOpen
        End Get
    End Property
#End Region

#Region "Generic functions"
    ''' <summary>
    ''' For one farm, sets Calculated to -1 (True in VB) on all its years and empties two dynamic
    ''' license fields on those years. The updates in the loop filter by FarmID rather than by the
    ''' current year row, and they only touch values that are not already empty.
    ''' </summary>
    Private Shared Sub resetALLLicensesToFull(ByVal cnn As ADODB.Connection, ByVal iFarmId As Integer)
        'sets all free area allowance to 0 and removes all Dynamic field values used by the license builder
        On Error GoTo ErrFailed
        With cnn

            Dim objRs As ADODB.Recordset = .Execute("Select ID From [Year] Where FarmID = " & iFarmId)
            ' The year flag is only updated when the farm has at least one year row.
            If Not objRs.EOF Then .Execute("UPDATE [YEAR] SET [Calculated] = -1 WHERE FarmID = " & iFarmId)

            While Not objRs.EOF


                cnn.Execute("UPDATE DYNAMICFIELDYEAR as D INNER join [year] as Y ON D.YEARID = Y.ID" & _
                            " SET D.[VALUE] = ''  WHERE D.DYNAMICFIELDID= " & DFLDID_LicenseType & _
                            " AND Y.FarmID = " & iFarmId & " AND D.[VALUE] > ''")

                cnn.Execute("UPDATE DYNAMICFIELDYEAR as D INNER join [year] as Y ON D.YEARID = Y.ID" & _
                       " SET D.[VALUE] = ''  WHERE D.DYNAMICFIELDID= 11353" & _
                       " AND Y.FarmID = " & iFarmId & " AND D.[VALUE] > ''")

                objRs.MoveNext()

            End While

            objRs = Nothing
        End With
        Exit Sub
ErrFailed:
        ClsGlobal.RecordError(Err.Description & vbCr & vbCr & _
                "Source: " & Err.Source & "ResetALLLicensesToFull" & vbCr & _
                "Line Number: " & Erl(), MsgBoxStyle.Critical)
        Exit Sub
        Resume Next
    End Sub

#End Region
#Region "Constructors / Destructors"
    ''' <summary>
    ''' Private, so the class cannot be created without the global object.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Stores the passed global object in the shared field that every method here reads the
    ''' connection, settings and status bar from, including the Shared helpers. Then it prepares the
    ''' background worker and the encryption object.
    ''' </summary>
    Public Sub New(ByRef glob As BrisaLinCommon.ClsGlobal)

        Dim oCursor As Cursor
        BrisaLinCommonclsGlobal_definst = glob
        On Error GoTo ErrFailed
        oCursor = Cursor.Current

        BackgroundWorker1 = New BackgroundWorker
        ' WorkerReportsProgress allows the ReportProgress(1) handshake in DoWork;
        ' WorkerSupportsCancellation lets DoWork read CancellationPending.
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True

        moEncryptobj = New BrisaLinCommon.ClsEncrypt
ErrExit:
        Cursor.Current = oCursor
        Exit Sub
ErrFailed:
        Cursor.Current = Windows.Forms.Cursors.Default
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.Initialize", MsgBoxStyle.Critical)
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        GoTo ErrExit
        Resume Next
    End Sub

#End Region
#Region "Utility functions"
    ''' <summary>
    ''' Prepares the server link. Unless the Advanced setting is on, it asks the user to confirm the
    ''' internet connection. In Synchronise and CheckPassword modes it starts the sync form. It then
    ''' creates moBusObj, either locally or through RDS, and returns True only when the business
    ''' object exists.
    ''' </summary>
    Private Function connect(Optional ByVal connectMode As ClsGlobal.EcmConnectMode = ClsGlobal.EcmConnectMode.Synchronise) As Boolean
        Dim blnOK As Boolean
        Dim blnConnected As Boolean
        Dim oCursor As Cursor

        On Error GoTo ErrFailed
        Dim strMsg As String = ""
        oCursor = Cursor.Current
        blnConnected = False

        ' The Advanced setting skips the confirmation prompt altogether.
        If BrisaLinCommonclsGlobal_definst.Settings.Advanced Then
            blnOK = True
        Else
            Select Case connectMode
                Case ClsGlobal.EcmConnectMode.CheckTime
                    strMsg = "Checking BrisaLin Server ..." & vbCr & vbCr
                Case ClsGlobal.EcmConnectMode.CheckPassword
                    strMsg = "Checking Login Name & Password are correct..." & vbCr & vbCr
                Case ClsGlobal.EcmConnectMode.ClearMe
                    strMsg = "Checking another BrisaLin user isn't already synchronising this Farmer/Client's data..." & vbCr & vbCr
            End Select
            strMsg &= "Click 'OK' when connected to the Internet."
            ' Cancel leaves blnOK False, so the function returns False without creating anything.
            If MessageBox.Show(strMsg, "Connect to internet ...", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK Then
                blnOK = True
            End If
        End If

        If blnOK Then
            If connectMode = ClsGlobal.EcmConnectMode.Synchronise Or connectMode = ClsGlobal.EcmConnectMode.CheckPassword Then
                ' RunWorkerAsync starts DoWork on a worker thread. The ProgressChanged event that
                ' sets frmSyncLoaded is posted to this thread's message queue, so the DoEvents
                ' loop is what lets it arrive and end the wait.
                BackgroundWorker1.RunWorkerAsync()
                Do While Not frmSyncLoaded
                    System.Windows.Forms.Application.DoEvents()
                Loop
                With fSy
                    .UpdateStatusBarText("Checking connection between local and remote database...")
                End With
            End If

            If ServerID.Replace("http://", "").ToUpper().Substring(0, Math.Min(ServerID.Replace("http://", "").ToUpper().Length, Len(computerName()))) = computerName().ToUpper() Or ServerID.ToUpper().IndexOf("SOLTARIA1") >= 0 Then
                moBusObj = createBusObj(True)
            Else
                moBusObj = createBusObj()
            End If

            ' Nothing means createBusObj failed and has already logged why; connect then returns
            ' False.
            If moBusObj Is Nothing Then
                frmSyncClose = True
                MessageBox.Show("Failed to create Business object", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If

            BrisaLinCommonclsGlobal_definst.StatusBar.Items(0).Text = "Remote handshake...."
            BrisaLinCommonclsGlobal_definst.StatusBar.Refresh()
            blnConnected = True
        End If

ErrExit:
        connect = blnConnected
        Cursor.Current = oCursor
        Exit Function
ErrFailed:
        Cursor.Current = Windows.Forms.Cursors.Default
        frmSyncClose = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.Connect", MsgBoxStyle.Critical)
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Overload that always asks for the remote object.
    ''' </summary>
    Private Function createBusObj() As Object
        Return createBusObj(False)
    End Function
    ''' <summary>
    ''' Creates the business object either in process or remotely at ServerID through an RDS
    ''' DataSpace over HTTP. The timeout is set on the DataSpace before the object is created. On an
    ''' error the result stays Nothing.
    ''' </summary>
    Private Function createBusObj(ByVal bLocalMode As Boolean) As Object
        Dim oCursor As Cursor
        createBusObj = Nothing

        On Error GoTo ErrFailed
        oCursor = Cursor.Current

        If bLocalMode Then
            createBusObj = New RocketBusObj.CBO
        Else
            ' Kept in a field so it lives as long as moBusObj; Dispose releases both.
            ds = New RDS.DataSpace
            ds.InternetTimeout = 2400000
            createBusObj = ds.CreateObject("RocketBusObj.CBO", ServerID)
        End If

ErrExit:
        Cursor.Current = oCursor
        Exit Function
ErrFailed:
        Cursor.Current = Windows.Forms.Cursors.Default
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.CreateBusObj", MsgBoxStyle.Critical)
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Returns msServerID as built by the public entry points; connect reads it to choose local or
    ''' remote mode, and createBusObj hands it to RDS.
    ''' </summary>
    Private ReadOnly Property ServerID() As String
        Get
            Dim oCursor As Cursor
            ServerID = String.Empty
            On Error GoTo ErrFailed
            oCursor = Cursor.Current
            ServerID = msServerID
ErrExit:
            Cursor.Current = oCursor
            Exit Property
ErrFailed:
            Cursor.Current = Windows.Forms.Cursors.Default
            BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
            ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.ServerID-Get", MsgBoxStyle.Critical)
            GoTo ErrExit
            Resume Next
        End Get
    End Property
    ''' <summary>
    ''' Public, so callers can read or preset the machine ID; checkInstanceID and getNewInstanceID
    ''' overwrite it.
    ''' </summary>
    Public Property InstanceId() As String
        Get
            Return mstrInstanceID
        End Get

        Set(ByVal Value As String)
            mstrInstanceID = Value

        End Set

    End Property
    ''' <summary>
    ''' Returns Environment.MachineName; used in the server challenge and in connect's local-server
    ''' test.
    ''' </summary>
    Private Shared Function computerName() As String
        Dim oCursor As Cursor

        computerName = String.Empty
        On Error GoTo ErrFailed
        oCursor = Cursor.Current
        computerName = System.Environment.MachineName
ErrExit:
        Cursor.Current = oCursor
        Exit Function
ErrFailed:
        Cursor.Current = Windows.Forms.Cursors.Default
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.ComputerName", MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function

#End Region
#Region "Retrieval functions"
    ''' <summary>
    ''' Releases the business object and the forms, and ends the DoWork loop through frmSyncClose.
    ''' It also clears a timing message, one containing ' secs' as written by Synchronise, from the
    ''' first status bar item.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            moBusObj = Nothing
            ds = Nothing
            frmSyncClose = True
            If fFS IsNot Nothing Then
                fFS.Dispose()
            End If
            If fYS IsNot Nothing Then
                fYS.Dispose()
            End If

            If fM IsNot Nothing Then
                fM.Dispose()
            End If

            If BrisaLinCommonclsGlobal_definst.StatusBar.Items.Count > 0 AndAlso BrisaLinCommonclsGlobal_definst.StatusBar.Items(0).Text.IndexOf(" secs") >= 0 Then
                BrisaLinCommonclsGlobal_definst.StatusBar.Items(0).Text = ""


            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Replaces one local static table with the server's copy and returns the server's
    ''' last-modified time through dtLastModified. Returns True only when the data was fetched,
    ''' inserted and the timestamp read; server error text is logged and leaves the result False.
    ''' </summary>
    Private Function updateLocalStatic(ByVal sTableName As String, ByRef dtLastModified As Date) As Boolean
        Dim intRecordCount As Integer

        On Error GoTo ErrFailed
        Dim rsServerData As ADOR.Recordset
        Dim rsServerModified As ADOR.Recordset
        Dim strError As String = ""

        ' The table name is embedded in the procedure call as a quoted literal.
        rsServerData = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_SEL_STATIC_DATA ('" & sTableName & "')", strError, False)

        If strError > "" Then
            ClsGlobal.RecordError(strError & vbCrLf & "Source: clsSynchronise.SynchStaticTables", MsgBoxStyle.Critical)
        Else
            strError = ""
            If rsServerData.EOF Then
                intRecordCount = 0
            Else
                ' The row count is read from the last column of the first row, and an empty result
                ' gives 0; the count sizes the progress bar in localInsertStatic.
                intRecordCount = rsServerData.Fields(rsServerData.Fields.Count - 1).Value
            End If

            If localInsertStatic(rsServerData, sTableName, intRecordCount) Then
                rsServerModified = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_SEL_STATIC_UPDATE ('" & sTableName & "')", strError, False)

                If strError > "" Then
                    ClsGlobal.RecordError(strError & vbCrLf & "Source: clsSynchronise.SynchStaticTables", MsgBoxStyle.Critical)
                Else
                    ' Passed back ByRef; synchStaticTables writes it into zsysSynchModifications.
                    dtLastModified = rsServerModified.Fields("LASTMODIFIED").Value
                    updateLocalStatic = True
                End If
            End If
        End If

ErrExit:
        Exit Function

ErrFailed:
        ClsGlobal.RecordError(Err.Description & vbCr & vbCr & _
                "Source: " & Err.Source & ".frmAccount.Form_Load (Sub)" & vbCr & _
                "Line Number: " & Erl(), MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Compares each server row of the static modifications list with the local
    ''' zsysSynchModifications row of the same TableName, and reloads the table when their
    ''' LastModified values differ to the second. Each server row gets its own transaction on the
    ''' global connection, so a failure or cancel rolls back only that table's delete and inserts.
    ''' Returns COMPLETED, CANCEL or FAILED.
    ''' </summary>
    Private Function synchStaticTables() As BrisaLinCommon.ClsGlobal.ESynchronise

        Dim strError As String
        Dim intLastID As Integer = -1
        Dim dtLastModified As Date
        Dim rsLocalModifiedTable As ADODB.Recordset
        Dim rsServerModifiedTable As ADOR.Recordset

        On Error GoTo ErrFailed
        strError = ""

        'Check up on which tables need updated and update them if the remote is newer, process carried out via busobj
        'Get list of tables from remote system
        rsLocalModifiedTable = New ADODB.Recordset

        With rsLocalModifiedTable
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' A client-side keyset cursor, so MoveFirst and Requery work in the loops below.
            .Open("SELECT * FROM zsysSynchModifications WHERE IsStatic = True ", BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdText)

        End With

        With Me
            'The "blank" instruction below directs the BO to only send back the [static] modified table.
            rsServerModifiedTable = moBusObj.execsp(.msRemoteConnection, .msEncryptedServerKey, "PROC_SEL_STATIC_UPDATE('')", strError, False)

            If strError > "" Then
                ClsGlobal.RecordError(strError & vbCrLf & "Source: clsSynchronise.SynchStaticTables", MsgBoxStyle.Critical)
                synchStaticTables = ClsGlobal.ESynchronise.FAILED
                GoTo ErrExit
            End If

        End With
        ' Fewer local rows than server rows means new static tables exist. zsysSynchModifications
        ' itself is then reloaded first, so that each server table name has a local row to match.
        strError = ""
        'Get all from dirty table and start the update process
        If rsLocalModifiedTable.RecordCount < rsServerModifiedTable.RecordCount Then
            'Retrieve and append any new tables to the Modified table
            If Not updateLocalStatic("zsysSynchModifications", dtLastModified) Then
                synchStaticTables = ClsGlobal.ESynchronise.FAILED
                GoTo ErrExit
            Else
                'Update the modified table so that the recent full table update doesn't get us in a knot later on !
                BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Execute("Update zsysSynchModifications Set LastModified = DateAdd('d', 1, now())")
                ' Requery makes the recordset see the reloaded rows and the new timestamps.
                rsLocalModifiedTable.Requery()
            End If

        End If

        Do While Not rsServerModifiedTable.EOF
            ' The transaction starts before the search, so RollbackTrans is valid on every exit
            ' inside it.
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.BeginTrans()
            ' The local rows are searched linearly from the first row for each server row.
            rsLocalModifiedTable.MoveFirst()
            Do While Not rsLocalModifiedTable.EOF
                If rsLocalModifiedTable.Fields("TableName").Value = rsServerModifiedTable.Fields("TableName").Value Then
                    ' The label for an Order is set to Doing only when the Order differs from the
                    ' previous server row, so several tables sharing one Order share one label.
                    If intLastID <> rsServerModifiedTable.Fields("Order").Value Then
                        fSy.UpdateBoldLabel(CInt(rsServerModifiedTable.Fields("Order").Value), FrmSynchronise.LabelState.Doing)
                    End If
                    If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
                        synchStaticTables = ClsGlobal.ESynchronise.CANCEL
                        BrisaLinCommonclsGlobal_definst.ADOGlobalConn.RollbackTrans()
                        GoTo Completion
                    End If

                    'Update the existing table
                    If rsLocalModifiedTable.Fields("LastModified").Value.GetType().Equals(GetType(System.Double)) And rsServerModifiedTable.Fields("LastModified").Value.GetType().Equals(GetType(System.Double)) Then
                        'different values are returned from different db wrappers
                        If DateTime.FromOADate(rsLocalModifiedTable.Fields("LastModified").Value).ToString("yyyy/dd/MM HH:mm:ss") <> DateTime.FromOADate(rsServerModifiedTable.Fields("LastModified").Value).ToString("yyyy/dd/MM HH:mm:ss") Then
                            ' Both sides are formatted the same way and only tested for equality,
                            ' so the unusual year/day/month order does not matter; any difference
                            ' of a second or more triggers the reload. Double values are OLE
                            ' Automation dates, converted with FromOADate.
                            If updateLocalStatic(rsServerModifiedTable.Fields("TableName").Value, dtLastModified) Then
                                ' Skipped for zsysSynchModifications itself, because its reload
                                ' already replaced its own rows with the server's.
                                If rsServerModifiedTable.Fields("TableName").Value <> "zsysSynchModifications" Then
                                    ' dtLastModified.ToString uses the current culture's date
                                    ' format inside the quoted SQL literal.
                                    BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Execute("UPDATE zsysSynchModifications SET LastModified = '" & dtLastModified.ToString & "' where Tablename = '" & rsLocalModifiedTable.Fields("TableName").Value & "'")
                                End If
                            Else
                                synchStaticTables = ClsGlobal.ESynchronise.FAILED
                                BrisaLinCommonclsGlobal_definst.ADOGlobalConn.RollbackTrans()
                                GoTo Completion
                            End If

                        End If
                        ' Exit Do stops the scan at the matching name, leaving the local recordset
                        ' on that row for the Order read below.
                        Exit Do
                    ElseIf rsLocalModifiedTable.Fields("LastModified").Value.GetType().Equals(GetType(System.DateTime)) And rsServerModifiedTable.Fields("LastModified").Value.GetType().Equals(GetType(System.DateTime)) Then
                        If CDate(rsLocalModifiedTable.Fields("LastModified").Value).ToString("yyyy/dd/MM HH:mm:ss") <> CDate(rsServerModifiedTable.Fields("LastModified").Value).ToString("yyyy/dd/MM HH:mm:ss") Then
                            If updateLocalStatic(rsServerModifiedTable.Fields("TableName").Value, dtLastModified) Then
                                If rsServerModifiedTable.Fields("TableName").Value <> "zsysSynchModifications" Then
                                    BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Execute("UPDATE zsysSynchModifications SET LastModified = '" & dtLastModified.ToString & "' where Tablename = '" & rsLocalModifiedTable.Fields("TableName").Value & "'")
                                End If
                            Else
                                synchStaticTables = ClsGlobal.ESynchronise.FAILED
                                BrisaLinCommonclsGlobal_definst.ADOGlobalConn.RollbackTrans()
                                GoTo Completion
                            End If
                        End If
                        Exit Do
                    Else
                        ' Mismatched types, such as one Double and one DateTime, roll back this
                        ' table and end the static phase as CANCEL.
                        System.Windows.Forms.MessageBox.Show("Type Miss-match in synchStaticTables()", "Error", Windows.Forms.MessageBoxButtons.OK)
                        synchStaticTables = ClsGlobal.ESynchronise.CANCEL
                        BrisaLinCommonclsGlobal_definst.ADOGlobalConn.RollbackTrans()
                        GoTo Completion
                    End If

                End If
                rsLocalModifiedTable.MoveNext()
            Loop
            ' Commits after each server row, including rows that needed no reload.
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.CommitTrans()

            If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
                synchStaticTables = ClsGlobal.ESynchronise.CANCEL
                GoTo Completion
            End If

            ' Order is read from the local row where the search stopped. The Done label is set
            ' when the next server row has a different Order or the list ends.
            intLastID = CInt(rsLocalModifiedTable.Fields("Order").Value)
            rsServerModifiedTable.MoveNext()

            If rsServerModifiedTable.EOF Then
                fSy.UpdateBoldLabel(intLastID, FrmSynchronise.LabelState.Done)

            Else

                If intLastID <> rsServerModifiedTable.Fields("Order").Value Then fSy.UpdateBoldLabel(intLastID, FrmSynchronise.LabelState.Done)
            End If

            ' Progress is reset before the next table.
            Me.fSy.UpdateProgressBarValue(0)

        Loop

        synchStaticTables = ClsGlobal.ESynchronise.COMPLETED

Completion:
ErrExit:
        Exit Function

ErrFailed:

        synchStaticTables = ClsGlobal.ESynchronise.FAILED
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.SyncStaticTables", MsgBoxStyle.Critical)
        Cursor.Current = Windows.Forms.Cursors.Default

        ' No transaction is open when the error came before BeginTrans or after CommitTrans.
        On Error GoTo -1
        ' On Error GoTo -1 above clears the active error so this new handler takes effect; with
        ' Resume Next, a RollbackTrans with no open transaction is ignored.
        On Error Resume Next
        BrisaLinCommonclsGlobal_definst.ADOGlobalConn.RollbackTrans()
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Empties the local table and copies every server row into it by column position, so local and
    ''' server column order must match. Rows are sent in batches of 50 through UpdateBatch, each
    ''' time with a progress update and DoEvents. The caller's transaction covers the delete and the
    ''' inserts.
    ''' </summary>
    Private Function localInsertStatic(ByRef rsServerData As ADOR.Recordset, ByVal strTableName As String, ByVal intRecordCount As Integer) As Boolean
        'Attempts to bypass unique key error by differentiating (via table schema) between composite and compound primary keys

        Dim intCounter As Integer
        Dim rsLocalData As ADODB.Recordset
        Dim rsColumns As ADODB.Recordset
        Dim i As Integer

        On Error GoTo ErrFailed

        ' OpenSchema returns columns for all tables; the Filter narrows them to this table, so EOF
        ' means the table does not exist locally.
        rsColumns = BrisaLinCommonclsGlobal_definst.ADOGlobalConn.OpenSchema(ADODB.SchemaEnum.adSchemaColumns)

        rsColumns.Filter = "Table_name='" & strTableName & "'"

        ' A missing table is skipped, and True returned, only when messaging reported a version
        ' difference.
        If rsColumns.EOF And mbDifferentVersionFromServer Then
            localInsertStatic = True
            Exit Function
        End If

        rsLocalData = New ADODB.Recordset
        With rsLocalData
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .Open("Select * from " & strTableName, BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdText)

        End With

        fSy.UpdateProgressBarMaximum(intRecordCount)
        fSy.UpdateProgressBarValue(0)

        With BrisaLinCommonclsGlobal_definst.ADOGlobalConn

            'Delete from the CLIENT ONLY
            .Execute("DELETE * FROM " & strTableName)

            Do While Not rsServerData.EOF
                ' intCounter starts at 0, so the first pass flushes an empty batch; after that the
                ' pending inserts go out whenever the counter reaches a multiple of 50, such as 50
                ' or 100.
                If intCounter Mod 50 = 0 Then
                    fSy.UpdateProgressBarValue(intCounter)
                    rsLocalData.UpdateBatch()
                    System.Windows.Forms.Application.DoEvents()
                End If
                rsLocalData.AddNew()
                For i = 0 To rsLocalData.Fields.Count - 1
                    ' Field i of the local row receives field i of the server row; server fields
                    ' beyond the local field count are not copied.
                    rsLocalData.Fields(i).Value = rsServerData.Fields(i).Value
                Next i
                intCounter += 1
                rsServerData.MoveNext()
            Loop

            rsLocalData.UpdateBatch()

            'Finally, update the modified tables - done after Synch Complete below.

        End With
            ' Progress is set to the full count once all rows are written.
            fSy.UpdateProgressBarValue(intRecordCount)

            rsLocalData.Close()
            rsServerData.Close()

            localInsertStatic = True

ErrExit:
            Exit Function

ErrFailed:
            ' With a version difference the error is not reported, and the function returns its
            ' default False.
            If mbDifferentVersionFromServer Then 'Ignore error
                Exit Function
            End If

            localInsertStatic = False
            frmSyncClose = True
            Cursor.Current = Windows.Forms.Cursors.Default
            ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.LocalInsertStatic", MsgBoxStyle.Critical)
            GoTo ErrExit
            Resume Next

    End Function
    ''' <summary>
    ''' Walks the non-static entries of zsysSynchModifications in Order, TableName order. For each
    ''' table it collects local changes from the '&lt;table&gt;Mods' procedure, exchanges them with
    ''' the server through SynchServer, and merges the returned rows through localUpdateNonStatic.
    ''' Errors on the four DynamicField tables are collected and shown once at the end; an error on
    ''' any other table returns FAILED at once.
    ''' </summary>
    Private Function synchNonStaticTables(ByRef blnRetrieveUser As Boolean) As BrisaLinCommon.ClsGlobal.ESynchronise
        Dim strError As String
        Dim rsMod As ADOR.Recordset
        Dim strTable As String
        Dim rsRemote As ADOR.Recordset
        Dim rsModTemp As ADOR.Recordset
        Dim blnUpdateOK As Boolean
        Dim bErrorOccured As Boolean
        Dim sbDuplicateErrors As New StringBuilder
        Dim i As Integer
        Dim sErrorTables As String = ""


        On Error GoTo ErrFailed

        'Check up on which tables need updated and update them if the remote is newer, process carried out via busobj
        rsMod = New ADOR.Recordset
        With rsMod
            .CursorLocation = ADOR.CursorLocationEnum.adUseClient
            ' The next line disconnects this client-side static recordset, whose rows stay
            ' readable while the loop runs transactions on the global connection.
            .Open("SELECT * FROM zsysSynchModifications WHERE IsStatic = False ORDER BY [Order], TableName", BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockBatchOptimistic, ADOR.CommandTypeEnum.adCmdText)
            .ActiveConnection = Nothing
        End With
        rsModTemp = New ADOR.Recordset

        Do While Not rsMod.EOF

            With Me.fSy
                .UpdateProgressBarValue(0)
                .UpdateStatusBarText("Retrieving data from / sending data to remote database...")
            End With

            'Get list of tables from remote system
            strError = ""
            Me.fSy.UpdateBoldLabel(CInt(rsMod.Fields("Order").Value), FrmSynchronise.LabelState.Doing)
            If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
                synchNonStaticTables = ClsGlobal.ESynchronise.CANCEL
                GoTo Completion
            End If

            strTable = rsMod.Fields("TableName").Value
            ' AvailableYear sends no local changes (Nothing). For every other table the recordset
            ' is created again if an earlier AvailableYear pass cleared it.
            If strTable = "AvailableYear" Then
                rsModTemp = Nothing
            Else
                If rsModTemp Is Nothing Then rsModTemp = New ADOR.Recordset()
                With rsModTemp
                    .CursorLocation = ADOR.CursorLocationEnum.adUseClient
                    ' Opens the procedure named after the table plus 'Mods', e.g. 'FarmMods' for
                    ' Farm, then disconnects the result before it is sent.
                    .Open(strTable & "Mods", BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockBatchOptimistic, ADOR.CommandTypeEnum.adCmdStoredProc)
                    .ActiveConnection = Nothing
                End With
            End If

            ' Any non-zero LockDown forces retrieve-user mode for this and every later table; the
            ' parameter is ByRef, so the caller's variable changes too.
            blnRetrieveUser = blnRetrieveUser Or BrisaLinCommonclsGlobal_definst.Settings.LockDown > 0

            ' With DebugSkipSynchDetails set and no user retrieval, DynamicFieldYear is not
            ' requested from the server, and the merge step below skips it as well.
            If BrisaLinCommonclsGlobal_definst.Settings.DebugSkipSynchDetails And Not blnRetrieveUser And strTable = "DynamicFieldYear" Then
                rsRemote = Nothing
            Else
                rsRemote = moBusObj.SynchServer(msRemoteConnection, Me.msEncryptedServerKey, InstanceId, strTable, rsModTemp, blnRetrieveUser, strError)
            End If

            ' A server error records the text and the table name. The recordset returned
            ' alongside, if any, holds the key values of rejected duplicate rows, one row per
            ' duplicate.
            If strError > "" Then
                strFullErr = strFullErr & strError & Environment.NewLine & Environment.NewLine

                sErrorTables = sErrorTables & " - " & strTable & Environment.NewLine
                BrisaLinCommonclsGlobal_definst.StatusBar.Items(0).Text = "Attempting to retrieve error information..."
                BrisaLinCommonclsGlobal_definst.StatusBar.Refresh()

                '##############################################################################################################################################################
                ' There is a bug further down in the SQL execution environment which is leading to duplicate primary key
                ' insert errors. This fix, at least temporaraly solves the problem of innocent duplicate insertion operations.
                ' Begin:
                '##############################################################################################################################################################
                If rsRemote IsNot Nothing Then
                    bErrorOccured = True

                    With rsRemote
                        Do While Not .EOF
                            sbDuplicateErrors = New StringBuilder("")

                            ''###############################################################################################################################################################
                            ''#######  Simple concatenation of the Primary Keys to make a bigger Error Message; not a really pleasing user message but it does the trick.
                            ''###############################################################################################################################################################
                            For i = 0 To .Fields.Count - 1
                                ' Each duplicate row's fields are joined into one logged line,
                                ' e.g. key values 12 and 3 give ', 12, 3'.
                                sbDuplicateErrors.Append(", " & .Fields(i).Value)

                            Next

                            ClsGlobal.RecordError("Duplicate Value: " & sbDuplicateErrors.ToString() & vbCrLf, MsgBoxStyle.Information, False)
                            If bErrorOccured Then bErrorOccured = False
                            .MoveNext()
                        Loop


                    End With

                End If
                '##############################################################################################################################################################
                ' The next two lines of code are an emergency amendment which allow minor errors in teh Flexi features to show as incomplete tables.
                '##############################################################################################################################################################

                If strTable <> "DynamicFieldYear" And strTable <> "DynamicFieldCategoryYear" And strTable <> "DynamicFieldSubCategoryYear" And strTable <> "DynamicFieldYearMonth" Then
                    frmSyncClose = True
                    synchNonStaticTables = ClsGlobal.ESynchronise.FAILED
                    GoTo Completion
                Else
                    Me.fSy.UpdateBoldLabel(CInt(rsMod.Fields("Order").Value), FrmSynchronise.LabelState.ToDo)
                End If
            Else
                blnUpdateOK = True

                ' AvailableYear rows are never merged locally, nor is DynamicFieldYear when it was
                ' skipped above. An empty or missing result also skips the merge, but the table is
                ' still counted.
                If strTable <> "AvailableYear" And Not (strTable = "DynamicFieldYear" And BrisaLinCommonclsGlobal_definst.Settings.DebugSkipSynchDetails And Not blnRetrieveUser) Then
                    If Not rsRemote Is Nothing Then
                        If Not rsRemote.EOF Then

                            ' RecordCount is read from a field of the first returned row and
                            ' becomes the progress bar maximum.
                            blnUpdateOK = localUpdateNonStatic(rsRemote, strTable, CInt(rsRemote.Fields("RecordCount").Value))

                            If Not blnUpdateOK Then

                                '##############################################################################################################################################################
                                ' Only allow data errors without the need to backout the entire transaction. 
                                ' The next two lines of code are an emergency amendment which allow minor errors in teh Flexi features to show as incomplete tables but allowing transfer of the other data.
                                '##############################################################################################################################################################
                                If strTable <> "DynamicFieldYear" And strTable <> "DynamicFieldCategoryYear" And strTable <> "DynamicFieldSubCategoryYear" And strTable <> "DynamicFieldYearMonth" Then
                                    synchNonStaticTables = ClsGlobal.ESynchronise.FAILED
                                    GoTo Completion
                                Else
                                    sErrorTables = sErrorTables & " - " & strTable & Environment.NewLine
                                    Me.fSy.UpdateBoldLabel(CInt(rsMod.Fields("Order").Value), FrmSynchronise.LabelState.ToDo)
                                    blnUpdateOK = False
                                End If

                            End If
                        End If

                    End If
                End If
                ' Every table except AvailableYear adds one to mlngTablesComplete, going from -1
                ' straight to 1. After nine counted tables it reads 9, the value Synchronise
                ' requires before calling SynchComplete.
                If strTable <> "AvailableYear" Then
                    If mlngTablesComplete = -1 Then
                        mlngTablesComplete = 1
                    Else
                        mlngTablesComplete += 1
                    End If


                Else
                    'Ignore problem with not having "synchComplete fortables that clash (e.g. AvalibleYear
                    mlngTablesComplete = mlngTablesComplete

                End If

                If blnUpdateOK Then Me.fSy.UpdateBoldLabel(CInt(rsMod.Fields("Order").Value), FrmSynchronise.LabelState.Done)
            End If

            ' Closed at the end of each pass, so it can be reopened for the next table.
            If rsModTemp IsNot Nothing Then
                If rsModTemp.State = ADOR.ObjectStateEnum.adStateOpen Then rsModTemp.Close()
            End If

            rsMod.MoveNext()
        Loop

        ' strFullErr also collects errors from localUpdateNonStatic_New. The phase still returns
        ' COMPLETED after the summary, and the table count decides whether SynchComplete runs.
        If strFullErr.Length > 0 Then
            frmSyncClose = True
            System.Windows.Forms.MessageBox.Show("Synchronise finished with errors. " & _
                           "To make sure your data is up-to-date on both your computer and the server, please try to synchronise again later. " & _
                           "Tables that errored include:" & Environment.NewLine & sErrorTables & Environment.NewLine & strFullErr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

        End If

        synchNonStaticTables = ClsGlobal.ESynchronise.COMPLETED

Completion:
ErrExit:
        Exit Function

' Run-time errors fail the whole phase; tables merged before the error stay committed, because
' each merge had its own transaction.
ErrFailed:
        bErrorOccured = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.SynchNonStaticTables", MsgBoxStyle.Critical)
        synchNonStaticTables = ClsGlobal.ESynchronise.FAILED
        GoTo Completion
        Resume Next
    End Function
    ''' <summary>
    ''' Wraps one table's merge in a transaction on the global connection. It commits when
    ''' localUpdateNonStatic_New succeeds and rolls back otherwise, including after a cancel inside
    ''' it. intRecordCount becomes the progress bar maximum.
    ''' </summary>
    Private Function localUpdateNonStatic(ByVal rsServerData As ADOR.Recordset, ByRef strTableName As String, Optional ByVal intRecordCount As Integer = 0) As Boolean
        On Error GoTo ErrFailed

        fSy.UpdateProgressBarMaximum(intRecordCount)
        Dim cnnTemp As ADODB.Connection
        cnnTemp = BrisaLinCommonclsGlobal_definst.ADOGlobalConn

        'Update the local table 
        fSy.UpdateStatusBarText("Updating local database...")

        cnnTemp.BeginTrans()
        If localUpdateNonStatic_New(rsServerData, strTableName, BrisaLinCommonclsGlobal_definst.ADOGlobalConn) Then

            cnnTemp.CommitTrans()

        Else
            cnnTemp.RollbackTrans()
            localUpdateNonStatic = False
            Exit Function

        End If

        cnnTemp = Nothing
        localUpdateNonStatic = True

ErrExit:
        Exit Function

ErrFailed:
        localUpdateNonStatic = False
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.LocalUpdateNonStatic", MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next

    End Function
    ''' <summary>
    ''' Verifies a user's name and password against the server and prepares that user's data for
    ''' retrieval. It repeats Sync's connection steps, makes sure an instance ID exists, and asks
    ''' the server whether a prior sync for this instance completed. Only then does it compare the
    ''' password and insert the holding row; the result code tells the caller which step decided the
    ''' outcome.
    ''' </summary>
    Public Function CheckPassword(ByVal connection As String, ByVal userName As String, ByVal password As String, Optional ByVal appPath As String = "", Optional ByVal appTitle As String = "", Optional ByVal statusBar As StatusStrip = Nothing, Optional ByVal progressBar As ProgressBar = Nothing) As BrisaLinCommon.ClsGlobal.ErResult
        Dim oCursor As Cursor

        On Error GoTo ErrFailed
        Dim rsRemote As ADOR.Recordset
        Dim strPassword As String, strPort As String

        Dim strErrorMsg As String = ""

        oCursor = Cursor.Current

        ' FAILED is the default for every early exit that does not set a more specific code.
        CheckPassword = ClsGlobal.ErResult.FAILED
        If BrisaLinCommonclsGlobal_definst.ADOGlobalConn.State = ADODB.ObjectStateEnum.adStateClosed Then
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.ConnectionString = connection
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Open()
            mbHadToReOpen = True
        End If

        BrisaLinCommonclsGlobal_definst.AppPath = appPath
        BrisaLinCommonclsGlobal_definst.AppTitle = appTitle
        If statusBar Is Nothing Then statusBar = BrisaLinCommonclsGlobal_definst.StatusBar
        BrisaLinCommonclsGlobal_definst.StatusBar = statusBar
        BrisaLinCommonclsGlobal_definst.ProgressBar = progressBar

        Dim strMsg As String
        Dim strUserName As String = BrisaLinCommonclsGlobal_definst.Settings.UserID
        strPassword = BrisaLinCommonclsGlobal_definst.Settings.Password
        strPort = BrisaLinCommonclsGlobal_definst.Settings.Port

        If strPort <> "" Then
            strPort = ":" & strPort
        End If

        msServerID = "http://" & BrisaLinCommonclsGlobal_definst.Settings.Server & strPort

        msRemoteConnection = "uid=" & strUserName & ";pwd=" & strPassword
        msTestServerAuthentic = Date.Now().ToString("T") & BrisaLinCommonclsGlobal_definst.AppTitle & computerName()
        msClientKey = "Client Challenge from BrisaLin" & Date.Now().ToString("MMM-yy")
        msGeneralKey = "BrisaLin"

        If Not connect(ClsGlobal.EcmConnectMode.CheckPassword) Then
            GoTo ErrExit
        End If
        ' And evaluates both calls, so clientAuthentic runs, and may show its own message, even
        ' when serverAuthentic has already failed.
        If Not (serverAuthentic() And clientAuthentic()) Then
            GoTo ErrExit
        End If

        'Decrypt main connection string using key
        msRemoteConnection = moEncryptobj.EncryptData(Me.msRemoteConnection, moEncryptobj.DecryptData(Me.msEncryptedServerKey, msClientKey))

        If Not messaging() Then
            GoTo ErrExit
        End If

        'Check unique machine id
        If Not checkInstanceID() Then
            'New install - or problem with the register
            strMsg = "It appears that this is your first attempt at Synchronising." & vbCr & vbCr & _
                     "BrisaLin must first retrieve a unique ID for this machine." & vbCr & vbCr & _
                     "Continue ?"

            If MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                CheckPassword = ClsGlobal.ErResult.FAILED
                GoTo ErrExit

            End If
            ' Unlike Sync, the new ID is fetched straight away; failing to get or save it returns
            ' CANCEL.
            If Not handleInstanceID() Then
                CheckPassword = ClsGlobal.ErResult.CANCEL
                GoTo ErrExit
            End If
        End If

        'this checks whether a prior synchronise was completed and that a retrieval of the Modified tables was partially processed but not completed. 

        '########################################################################################################################################################################################
        If Not moBusObj.priorsynchcomplete(msRemoteConnection, msEncryptedServerKey, "USER_", InstanceId, strErrorMsg) Then
            ' A False result with no error text returns PASSWORDOK without the user lookup below;
            ' with error text the result is FAIL_PRIOR_SYNCH.
            If String.Equals(strErrorMsg, "") Then
                CheckPassword = BrisaLinCommon.ClsGlobal.ErResult.PASSWORDOK
            Else
                CheckPassword = ClsGlobal.ErResult.FAIL_PRIOR_SYNCH
                ClsGlobal.RecordError(strErrorMsg & vbCrLf & "Source: clsSynchronise.CheckPassword: priorsynchcomplete", MsgBoxStyle.Critical)
            End If

            '########################################################################################################################################################################################
            GoTo ErrExit
        End If

        ' Single quotes in the user name are doubled so it stays one SQL literal, e.g. a'b becomes
        ' a''b.
        rsRemote = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_SEL_RETRIEVE_USER('" & Replace(userName, "'", "''") & "')", strErrorMsg, False)

        If strErrorMsg > "" Then
            CheckPassword = ClsGlobal.ErResult.FAIL_GET_DATA
            ClsGlobal.RecordError(strErrorMsg & vbCrLf & "Source: clsSynchronise.CheckPassword: PROC_SEL_RETRIEVE_USER('" & userName & "')", MsgBoxStyle.Critical)
        ElseIf rsRemote.EOF = False Then

            ' The server's stored password is compared as text with the one passed in. A mismatch
            ' gives WRONG_PASSWORD; no rows at all gives WRONG_NAME.
            If rsRemote.Fields("Password").Value <> password Then
                CheckPassword = ClsGlobal.ErResult.WRONG_PASSWORD
            Else

                ' On a match, PROC_INS_RETRIEVE_USER_ is given the instance ID and the user name;
                ' only an empty error text then gives PASSWORDOK.
                rsRemote = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_INS_RETRIEVE_USER_('" & InstanceId & "','" & Replace(userName, "'", "''") & "')", strErrorMsg, True)

                If strErrorMsg = "" Then
                    CheckPassword = ClsGlobal.ErResult.PASSWORDOK
                Else
                    CheckPassword = ClsGlobal.ErResult.FAIL_PLACE_DATA
                    ClsGlobal.RecordError(strErrorMsg & vbCrLf & " erFAIL_INSERT_HOLDING_TABLE & Source: clsSynchronise.CheckPassword: PROC_INS_RETRIEVE_USER_('" & InstanceId & "','" & userName & "')", MsgBoxStyle.Critical)
                End If
            End If
        Else
            CheckPassword = ClsGlobal.ErResult.WRONG_NAME
        End If

ErrExit:
        Cursor.Current = oCursor
        Exit Function

ErrFailed:
        CheckPassword = ClsGlobal.ErResult.ERROR_OCCURRED
        Cursor.Current = Windows.Forms.Cursors.Default
        ClsGlobal.RecordError(strErrorMsg & vbCrLf & Err.Description & vbCrLf & "Source: clsSynchronise.CheckPassword", MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Connects in CheckTime mode, so no sync form is started, authenticates, and runs
    ''' PROC_INS_USERNAME with the caller's sql text placed verbatim inside the parentheses. It
    ''' returns the first field of the first row, or 1 when no rows come back. A Nothing result, an
    ''' error, or a failed connect or authentication returns -1.
    ''' </summary>
    Public Function UserExists(ByVal connection As String, ByVal sql As String, Optional ByVal appPath As String = "", Optional ByVal appTitle As String = "", Optional ByVal statusBar As StatusStrip = Nothing, Optional ByVal progressBar As ProgressBar = Nothing) As Integer
        Dim oCursor As Cursor
        UserExists = 0

        On Error GoTo ErrFailed
        Dim rsRemote As ADOR.Recordset
        Dim strPassword As String, strPort As String

        Dim strErrorMsg As String = ""

        oCursor = Cursor.Current
        UserExists = -1

        ' Clears a cancel left from an earlier run.
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = False

        If BrisaLinCommonclsGlobal_definst.ADOGlobalConn.State = ADODB.ObjectStateEnum.adStateClosed Then
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.ConnectionString = connection
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Open()
            mbHadToReOpen = True
        End If

        BrisaLinCommonclsGlobal_definst.AppPath = appPath
        BrisaLinCommonclsGlobal_definst.AppTitle = appTitle
        If statusBar Is Nothing Then statusBar = BrisaLinCommonclsGlobal_definst.StatusBar
        BrisaLinCommonclsGlobal_definst.StatusBar = statusBar
        BrisaLinCommonclsGlobal_definst.ProgressBar = progressBar

        Dim strUserName As String = BrisaLinCommonclsGlobal_definst.Settings.UserID
        strPassword = BrisaLinCommonclsGlobal_definst.Settings.Password
        strPort = BrisaLinCommonclsGlobal_definst.Settings.Port

        If strPort <> "" Then
            strPort = ":" & strPort
        End If

        msServerID = "http://" & BrisaLinCommonclsGlobal_definst.Settings.Server & strPort

        msRemoteConnection = "uid=" & strUserName & ";pwd=" & strPassword
        msTestServerAuthentic = Date.Now().ToString("T") & BrisaLinCommonclsGlobal_definst.AppTitle & computerName()
        msClientKey = "Client Challenge from BrisaLin" & Date.Now().ToString("MMM-yy")
        msGeneralKey = "BrisaLin"

        If connect(ClsGlobal.EcmConnectMode.CheckTime) Then
            ' And evaluates both calls here too, so clientAuthentic runs even when serverAuthentic
            ' fails.
            If serverAuthentic() = True And clientAuthentic() = True Then
                'Decrypt main connection string using key
                msRemoteConnection = moEncryptobj.EncryptData(Me.msRemoteConnection, moEncryptobj.DecryptData(Me.msEncryptedServerKey, msClientKey))
                rsRemote = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_INS_USERNAME(" & sql & ")", strErrorMsg, False)

                If rsRemote Is Nothing Then
                    MessageBox.Show("Unable to connect to Server.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    UserExists = -1
                ElseIf Not rsRemote.EOF Then
                    UserExists = CInt(rsRemote.Fields(0).Value)
                Else
                    UserExists = 1

                End If
            End If
        End If


ErrExit:

        Cursor.Current = oCursor
        Exit Function

ErrFailed:
        UserExists = -1
        Cursor.Current = Windows.Forms.Cursors.Default
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.UserExists", MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function
#End Region
#Region "Instance ID functions"
    ''' <summary>
    ''' Loads InstanceId with GetSetting from the per-user Visual Basic settings store and logs it
    ''' without a message box; returns True when a value was stored.
    ''' </summary>
    Private Function checkInstanceID() As Boolean

        On Error GoTo ErrFailed

        InstanceId = GetSetting("BrisaLinSyncronise", "Settings", "InstanceID", "")

        ClsGlobal.RecordError("##CURRENT InstanceID = " & InstanceId & "##", MsgBoxStyle.Information, False)

        checkInstanceID = (InstanceId <> "")

ErrExit:
        Exit Function

ErrFailed:
        checkInstanceID = False
        fSy.UpdateShown(False)
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.CheckInstanceID", MsgBoxStyle.Critical)
        fSy.UpdateShown(True)
        GoTo ErrExit

    End Function
    ''' <summary>
    ''' Asks the server for a new ID through PROC_SEL_INST_ID and stores it in InstanceId. An empty
    ''' value returns False and leaves InstanceId unchanged; server error text goes to ErrFailed to
    ''' be logged.
    ''' </summary>
    Private Function getNewInstanceID() As Boolean

        On Error GoTo ErrFailed
        Dim rsRemote As ADOR.Recordset
        Dim strError As String = ""

        rsRemote = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_SEL_INST_ID", strError, False)

        If strError > "" Then
            GoTo ErrFailed
        End If
        If rsRemote.Fields("InstanceID").Value = "" Then
            getNewInstanceID = False
        Else
            InstanceId = rsRemote.Fields("InstanceID").Value
            getNewInstanceID = True
        End If

        If rsRemote IsNot Nothing Then
            If rsRemote.State = ADOR.ObjectStateEnum.adStateOpen Then rsRemote.Close()
            rsRemote = Nothing
        End If


ErrExit:
        Exit Function
ErrFailed:
        frmSyncClose = True
        ClsGlobal.RecordError(strError & vbCrLf & "Source: clsSynchronise.GetNewInstanceID", MsgBoxStyle.Critical)
        GoTo ErrExit
    End Function
    ''' <summary>
    ''' Writes InstanceId under the same key checkInstanceID reads, so the next run finds it.
    ''' </summary>
    Private Function saveInstanceID() As Boolean
        On Error GoTo ErrFailed

        SaveSetting("BrisaLinSyncronise", "Settings", "InstanceID", InstanceId)
        saveInstanceID = True

ErrExit:
        Exit Function

ErrFailed:
        saveInstanceID = False
        frmSyncClose = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.SaveInstanceID", MsgBoxStyle.Critical)
        GoTo ErrExit
    End Function
    ''' <summary>
    ''' Fetches a new ID, then saves it. Each failure shows its own message and returns False; only
    ''' when both steps succeed is the new ID logged and True returned.
    ''' </summary>
    Private Function handleInstanceID() As Boolean
        Dim strMsg As String

        On Error GoTo ErrFailed

        strMsg = ""
        If Not getNewInstanceID() Then
            strMsg = "Unable to retrieve a unique ID for this machine." & vbCr & vbCr & _
                     " - Synchronise cannot continue." & vbCr & vbCr & _
                     "Please try again, and if this problem persists then exit BrisaLin and re-start the program, then go to Help Menu and select 'I'm Locked up – Please Clear Me!'. " & vbCrLf & _
                     "If there are still issues after retrying Synchronise, please contact support."

            frmSyncClose = True

            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Not saveInstanceID() Then
            strMsg = "Unable to save the unique ID for this machine." & vbCr & vbCr & _
              " - Synchronise cannot continue." & vbCr & vbCr & _
              "Please try again, and if this problem persists then exit BrisaLin and re-start the program, then go to Help Menu and select 'I'm Locked up – Please Clear Me!'. " & vbCrLf & _
              "If there are still issues after retrying Synchronise, please contact support."

            frmSyncClose = True
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ClsGlobal.RecordError("##NEW InstanceID = " & InstanceId & "##", MsgBoxStyle.Information, False)
            handleInstanceID = True
        End If

ErrExit:

        Exit Function

ErrFailed:
        frmSyncClose = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.HandleInstanceID", MsgBoxStyle.Critical)
        GoTo ErrExit
    End Function

#End Region

#Region "Licensing functions"



    ''' <summary>
    ''' Works out licence needs for the farms still selected. It clears FreeAreaYearsUsed and
    ''' NoOfLicensesReqd and lets the server's UpdateLicenses work on the selected farms. It copies
    ''' each farm's used free-area count from a local query, computes how many licences expired or
    ''' over-used farms need, and lets doAccountLicensing charge the account.
    ''' </summary>
    Private Function handleLicensing() As Boolean
        Dim intNoOfLicensesReqd As Integer

        On Error GoTo ErrFailed
        Dim rsRemote As ADOR.Recordset
        Dim rsTemp As ADODB.Recordset
        Dim strError As String = ""

        rsTemp = New ADODB.Recordset()
        rsRemote = New ADOR.Recordset

        ' Runs outside the transaction below, so the reset stays even when a later step rolls
        ' back.
        BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Execute("Update Farm Set FreeAreaYearsUsed=0, NoOfLicensesReqd=0")

        BrisaLinCommonclsGlobal_definst.ADOGlobalConn.BeginTrans()

        rsRemote.CursorLocation = ADOR.CursorLocationEnum.adUseClient
        rsRemote.Open("Select * From FarmsSelectedToPurchase", BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADOR.CursorTypeEnum.adOpenDynamic, ADOR.LockTypeEnum.adLockBatchOptimistic, ADOR.CommandTypeEnum.adCmdText)

        rsRemote.ActiveConnection = Nothing


        'Get the number of licenses in total required here !! So the fix to make it know that if
        'A/C not renewed, then use the next one there, i.e. for 3 A/C give 2 licences seems:

        ' 1) correct, 2) harmless - farmers will always want greedily more licenses than is really justified !
        '###################################################################################################
        ' etc for 7 & 8 Years
        '###################################################################################################

        If Not moBusObj.UpdateLicenses(msRemoteConnection, msEncryptedServerKey, rsRemote, strError) Then
            handleLicensing = False
        Else

            ' The recordset was disconnected before UpdateLicenses received it; it is reconnected
            ' here so its batch can be written.
            rsRemote.ActiveConnection = BrisaLinCommonclsGlobal_definst.ADOGlobalConn
            rsRemote.UpdateBatch()

            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.CommitTrans()


            rsTemp.Open("qryCountIsFreeAreasByFarm", BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified, ADODB.CommandTypeEnum.adCmdTable)


            With BrisaLinCommonclsGlobal_definst.ADOGlobalConn

                .BeginTrans()
                While Not rsTemp.EOF

                    rsRemote.MoveFirst()
                    ' Val(... & "") turns a Null FarmID into 0, which matches no farm. MoveFirst
                    ' before Find makes each search start from the first row.
                    rsRemote.Find("ID=" & Val(rsTemp.Fields("FarmID").Value & ""))

                    If Not rsRemote.EOF Then

                        rsRemote.Fields("FreeAreaYearsUsed").Value = rsTemp.Fields("NoOfFreeAreasUsed").Value

                    End If

                    rsTemp.MoveNext()
                End While

                rsRemote.UpdateBatch()

                ' MoveFirst only when the recordset has rows; EOF and BOF both True means it is
                ' empty.
                If Not (rsRemote.EOF And rsRemote.BOF) Then rsRemote.MoveFirst()


                While Not rsRemote.EOF

                    'Below added to increase farms any more more than 26 months
                    'ie 1 lic in free AA's used is full
                    '2 is 2 yrs within expiry date
                    '3 is 1 year over 2 in FAU
                    '4 = to 2.33
                    '5 - 2.66 ... and so on

                    If (rsRemote.Fields("LicenseExpiry").Value < Date.Today) Or (rsRemote.Fields("FreeAreaYearsUsed").Value > rsRemote.Fields("FreeAreaAllowance").Value And rsRemote.Fields("LicenseExpiry").Value >= Date.Today) Then

                        ' A farm needs licences when its licence has expired, or when it is still
                        ' valid but has used more free areas than its allowance. The count starts
                        ' at 1, and calculateNoOfLicenses replaces it only when used ≥ allowance.
                        ' For example, an expired farm with 2 used of 3 allowed keeps 1, while 8
                        ' used of 3 allowed gives a difference of 5 and 2 licences.
                        intNoOfLicensesReqd = 1

                        If calculateNoOfLicenses(rsRemote.Fields("FreeAreaYearsUsed").Value, rsRemote.Fields("FreeAreaAllowance").Value, intNoOfLicensesReqd) Then

                            If intNoOfLicensesReqd > 0 Then
                                rsRemote.Fields("NoOfLicensesReqd").Value = intNoOfLicensesReqd 'if != 0 rows updated in purchase transactions and then reset to -1 - hence the "=>0" 
                                rsRemote.Fields("Modified").Value = BrisaLinCommonclsGlobal_definst.GetServerTime
                            End If

                        Else
                            .RollbackTrans()
                            handleLicensing = False
                            GoTo ErrExit
                        End If

                    End If

                    rsRemote.MoveNext()

                End While


                rsRemote.UpdateBatch()
                .CommitTrans()

                ' A recordset with no Source is reopened from the query; otherwise Requery
                ' re-reads it, so doAccountLicensing sees the rows just written.
                If rsRemote.Source = "" Then
                    If rsRemote.State <> ADOR.ObjectStateEnum.adStateClosed Then
                        rsRemote.Close()
                    End If
                    rsRemote.Open("Select * From FarmsSelectedToPurchase", BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockBatchOptimistic, ADOR.CommandTypeEnum.adCmdText)
                Else
                    rsRemote.Requery()
                End If

                ' A False result from doAccountLicensing leaves handleLicensing at its default
                ' False.
                If Not doAccountLicensing(BrisaLinCommonclsGlobal_definst.ADOGlobalConn, rsRemote) Then
                    GoTo ErrExit
                End If

            End With

            If Not rsTemp Is Nothing Then rsTemp = Nothing
            If Not rsRemote Is Nothing Then rsRemote = Nothing

            handleLicensing = True

        End If

ErrExit:

        Exit Function

ErrFailed:
        handleLicensing = False
        ClsGlobal.RecordError(Err.Description & vbCrLf & vbCrLf & "Source: clsSynchronise.HandleLicensing" & vbCrLf & vbCrLf & strError, MsgBoxStyle.Critical)
        On Error Resume Next
        BrisaLinCommonclsGlobal_definst.ADOGlobalConn.RollbackTrans()
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Returns True unless an error occurs. The licence count changes only when used free areas
    ''' reach the allowance; otherwise the caller's starting value is kept.
    ''' </summary>
    Private Shared Function calculateNoOfLicenses(ByVal intFau As Integer, ByVal intFaa As Integer, ByRef intNoOfLicenses As Integer) As Boolean

        On Error GoTo ErrFailed

        calculateNoOfLicenses = False

        If intFau >= intFaa Then
            intNoOfLicenses = lookUpLicenses(intFau - intFaa)
        Else
            intNoOfLicenses = intNoOfLicenses
        End If

        calculateNoOfLicenses = True

ErrExit:
        Exit Function

ErrFailed:
        calculateNoOfLicenses = False
        ClsGlobal.RecordError(Err.Description & vbCrLf & vbCrLf & "Source: clsSynchronise.CalculateNoOfLicenses", MsgBoxStyle.Critical)
        GoTo ErrExit
    End Function
    ''' <summary>
    ''' Maps the excess of used over allowed free areas to a licence count. 0 to 3 give 1. From 4 on
    ''' the count is (difference + 2) / 3 rounded down, so 4 or 6 give 2, 7 gives 3 and 10 gives 4.
    ''' </summary>
    Private Shared Function lookUpLicenses(ByVal intDifference As Integer) As Integer

        On Error GoTo ErrFailed

        lookUpLicenses = 0

        Select Case intDifference
            Case 0, 1, 2, 3
                lookUpLicenses = 1
            Case Else
                lookUpLicenses = Math.Floor((intDifference + 2) / 3)
        End Select

ErrExit:
        Exit Function

ErrFailed:
        ClsGlobal.RecordError(Err.Description & vbCrLf & vbCrLf & "Source: clsSynchronise.LookUpLicenses", MsgBoxStyle.Critical)
        GoTo ErrExit
    End Function
    ''' <summary>
    ''' Asks the server's HoldingUser_ table whether this server user is held under an instance ID
    ''' other than this machine's. Returns -1 when the query gives Nothing or fails, 1 when such a
    ''' row exists, and 0 otherwise.
    ''' </summary>
    Friend Function DoingAnotherSync(ByVal intUserId As Integer) As Integer
        Dim rsRemote As ADOR.Recordset
        Dim strSql As String

        On Error GoTo ErrFailed

        DoingAnotherSync = 0

        ' intUserId goes into the SQL as a number; InstanceId is quoted as text.
        strSql = "SELECT ServerID FROM HoldingUser_ WHERE ServerID=" & intUserId & " AND "
        strSql = strSql & "InstanceID<>'" & InstanceId & "'"
        rsRemote = moBusObj.ConnectedRS(msRemoteConnection, Me.msEncryptedServerKey, strSql, "")


        If rsRemote Is Nothing Then
            MessageBox.Show("Unable to connect to Server.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DoingAnotherSync = -1
        ElseIf Not rsRemote.EOF Then
            DoingAnotherSync = 1
        Else
            DoingAnotherSync = 0
        End If

ErrExit:
        Exit Function

ErrFailed:
        DoingAnotherSync = -1
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.DoingAnotherSync", MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Removes this machine's holding data on the server. It takes the same connection and
    ''' authentication steps as the other entry points, then runs PROC_DEL_HOLDINGTABLES with
    ''' InstanceId. The procedure's result and error text are not examined.
    ''' </summary>
    Public Function ClearMe(ByVal connection As String, Optional ByVal staticOnly As Boolean = False, Optional ByVal appPath As String = "", Optional ByVal appTitle As String = "", Optional ByVal statusBar As StatusStrip = Nothing, Optional ByVal progressBar As ProgressBar = Nothing) As Boolean

        On Error GoTo ErrFailed
        Dim strPassword As String
        Dim strPort As String
        Dim strSql As String = ""

        If BrisaLinCommonclsGlobal_definst.ADOGlobalConn.State = ADODB.ObjectStateEnum.adStateClosed Then
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.ConnectionString = connection
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Open()
            mbHadToReOpen = True
        End If

        BrisaLinCommonclsGlobal_definst.AppPath = appPath
        BrisaLinCommonclsGlobal_definst.AppTitle = appTitle
        If statusBar Is Nothing Then statusBar = BrisaLinCommonclsGlobal_definst.StatusBar
        BrisaLinCommonclsGlobal_definst.StatusBar = statusBar
        BrisaLinCommonclsGlobal_definst.ProgressBar = progressBar

        Dim strUsername As String = BrisaLinCommonclsGlobal_definst.Settings.UserID
        strPassword = BrisaLinCommonclsGlobal_definst.Settings.Password
        strPort = BrisaLinCommonclsGlobal_definst.Settings.Port

        If strPort <> "" Then
            strPort = ":" & strPort
        End If

        msServerID = "http://" & BrisaLinCommonclsGlobal_definst.Settings.Server & strPort

        msRemoteConnection = "uid=" & strUsername & ";pwd=" & strPassword
        msTestServerAuthentic = Date.Now().ToString("T") & BrisaLinCommonclsGlobal_definst.AppTitle & computerName()
        msClientKey = "Client Challenge from BrisaLin" & Date.Now().ToString("MMM-yy")
        msGeneralKey = "BrisaLin"

        If Not connect(ClsGlobal.EcmConnectMode.CheckPassword) Then
            GoTo ErrExit
        End If
        'Server tries to decrypt client key string, failing that after 3 attempts or if it just times out, probably got wrong ID/PW !

        If Not serverAuthentic() = True Or Not clientAuthentic() = True Then
            ' Or evaluates both calls, so clientAuthentic runs even after serverAuthentic fails;
            ' either result being False ends with the default False.
            GoTo ErrExit
        End If

        'Decrypt main connection string using key
        msRemoteConnection = moEncryptobj.EncryptData(Me.msRemoteConnection, moEncryptobj.DecryptData(Me.msEncryptedServerKey, msClientKey))

        If Not checkInstanceID() Then
            If Not handleInstanceID() Then
                ClearMe = True
                GoTo ErrExit
            End If
        End If

        strSql = "PROC_DEL_HOLDINGTABLES('" & InstanceId & "')"

        moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, strSql, "", True)
        ClearMe = True
        frmSyncClose = True
ErrExit:

        Exit Function

ErrFailed:
        ClearMe = False
        frmSyncClose = True

        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.ClearME", MsgBoxStyle.Critical, True)
        GoTo ErrExit
        Resume Next
    End Function
#End Region
#Region "Non static functions"


    ''' <summary>
    ''' Loads the server rows into the local '&lt;table&gt;_temp' table through the prepared query
    ''' 'qapp&lt;table&gt;_temp', one Execute per row. It then runs 'qupd&lt;table&gt;' and
    ''' 'qapp&lt;table&gt;' once on the temp rows. Parameters come from server fields 1 up to a
    ''' fixed count per table, so field 0 is never sent and the server field layout must match these
    ''' counts.
    ''' </summary>
    Private Function localUpdateNonStatic_New(ByRef rsServerData As ADODB.Recordset, ByRef strTable As String, ByRef cnn As ADODB.Connection) As Boolean

        Dim j As Integer
        Dim lngFieldCount As Integer
        Dim cmd As ADODB.Command
        Dim sErr As String

        On Error GoTo ErrFailed
        Dim i As Integer
        Dim param As ADODB.Parameter

        cmd = New ADODB.Command()


        ' A trailing underscore is removed, e.g. 'Farm_' becomes 'Farm'. strTable is ByRef through
        ' localUpdateNonStatic, so the table name in synchNonStaticTables changes too.
        If strTable.EndsWith("_") Then
            strTable = strTable.Substring(0, strTable.Length - 1)
        End If

        ' A table not listed here leaves lngFieldCount at 0, so no parameters are created.
        Select Case strTable
            Case "User", "FarmGroup"
                lngFieldCount = 10
            Case "Farm"
                lngFieldCount = 49
            Case "Year"
                lngFieldCount = 75
            Case "Year2", "Group", "DynamicFieldYear", "DynamicFieldSubCategoryYear"
                lngFieldCount = 7
            Case "DynamicFieldCategoryYear"
                lngFieldCount = 8
            Case "DynamicFieldYearMonth"
                lngFieldCount = 18
        End Select

        ' sErr always holds the command in progress, for the error text in ErrFailed.
        sErr = "DELETE * FROM " & strTable & "_temp"
        cnn.Execute("DELETE * FROM " & strTable & "_temp")

        With cmd
            .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
            sErr = "qapp" & strTable & "_temp"
            .CommandText = "qapp" & strTable & "_temp"
            .ActiveConnection = cnn
            With rsServerData.Fields
                For i = 1 To lngFieldCount
                    ' Timestamp fields are declared as adDate parameters; all other fields keep
                    ' the server's type and size.
                    If .Item(i).Type = ADODB.DataTypeEnum.adDBTimeStamp Then
                        cmd.Parameters.Append(cmd.CreateParameter(.Item(i).Name, ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput, .Item(i).DefinedSize))
                    Else
                        cmd.Parameters.Append(cmd.CreateParameter(.Item(i).Name, .Item(i).Type, ADODB.ParameterDirectionEnum.adParamInput, .Item(i).DefinedSize))
                    End If
                Next
            End With
            ' Prepared lets the provider prepare the command once for the repeated per-row
            ' executes.
            .Prepared = True

            Do While Not rsServerData.EOF
                For Each param In cmd.Parameters
                    ' Values are matched by parameter name, which is the server field name.
                    .Parameters(param.Name).Value = rsServerData.Fields(param.Name).Value
                Next

                .Execute()

                j += 1
                fSy.UpdateProgressBarValue(j)

                rsServerData.MoveNext()

                ' Cancel is checked after each row; returning False makes localUpdateNonStatic
                ' roll back the whole table.
                If BrisaLinCommonclsGlobal_definst.SynchroniseCancel Then
                    localUpdateNonStatic_New = False
                    Exit Function
                End If
            Loop

        End With
        ' The update query runs before the append query, once all rows are in the temp table.
        sErr = "qupd" & strTable
        cnn.Execute("qupd" & strTable)
        sErr = "qapp" & strTable
        cnn.Execute("qapp" & strTable)
        localUpdateNonStatic_New = True

ErrExit:
        Exit Function

ErrFailed:
        localUpdateNonStatic_New = False
        ' For the four DynamicField tables the error goes into strFullErr for the end-of-run
        ' summary instead of a message box.
        If strTable <> "DynamicFieldYear" And strTable <> "DynamicFieldCategoryYear" And strTable <> "DynamicFieldSubCategoryYear" And strTable <> "DynamicFieldYearMonth" Then
            frmSyncClose = True
            ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.LocalUpdateNonStatic_New" & vbCrLf & "Table: " & strTable & vbCrLf & _
                        "Command trying to execute: " & sErr, MsgBoxStyle.Critical)
        Else
            Me.strFullErr = strFullErr & Err.Description & vbCrLf & "Source: clsSynchronise.LocalUpdateNonStatic_New" & vbCrLf & "Table: " & strTable & vbCrLf & _
                        "Command trying to execute: " & sErr & Environment.NewLine & Environment.NewLine
        End If
        GoTo ErrExit
        Resume Next

    End Function
#End Region
#Region "Account functions"
#Region "Licensing functions"
    ''' <summary>
    ''' Handles each farm row of qryFarmsUnderAccount in its own transaction. It updates the farm's
    ''' licence fields through updateFarmLicenseDetails, asks the user to confirm each account
    ''' deduction, and sends it with submitTrans. Full licences exclude the upgrade paths, and an
    ''' upgrade to full ends that farm's processing. Otherwise physical upgrades, their matching
    ''' annual reports and plain annual reports may each be charged; a declined confirmation rolls
    ''' back and returns False.
    ''' </summary>
    Private Function doAccountLicensing(ByRef cnn As ADODB.Connection, ByRef rsFarms As ADOR.Recordset) As Boolean
        Dim bCanOnlyHaveFullLicense As Boolean
        Dim iRequiredOptionLicense As Integer

        On Error GoTo ErrFailed

        Dim rsFencePost As ADOR.Recordset
        Dim strError As String = ""
        Dim sbArgs As New StringBuilder
        Dim strSPArgs As String = ""

        rsFencePost = cnn.Execute("qryFarmsUnderAccount")

        While Not (rsFencePost.EOF)
            cnn.BeginTrans()
            bCanOnlyHaveFullLicense = False
            rsFarms.Requery()

            If updateFarmLicenseDetails(cnn, rsFarms, rsFencePost, bCanOnlyHaveFullLicense) = False Then
                GoTo ErrExit
            Else

                ' Builds the shared start of the procedure arguments:
                ' '(GroupServerID,FarmServerID' with 0 for a Null farm ID, then a comma and the
                ' quoted farm name with its quotes doubled. Each charge closes it; farm 'North' in
                ' group 12 with no server ID and 2 full licences gives (12,0,'North',2).
                sbArgs = New StringBuilder("(" & CStr(rsFencePost.Fields("GroupServerID").Value))

                If Convert.IsDBNull(rsFencePost.Fields("FarmServerID").Value) Then
                    sbArgs.Append(",0")
                Else
                    sbArgs.Append("," & rsFencePost.Fields("FarmServerID").Value)
                End If
                sbArgs.Append(",'" & CStr(rsFencePost.Fields("Name").Value).Replace("'", "''"))


                ' Val(... & "") turns Null into 0, so a missing count never charges.
                If CInt(Val(rsFencePost.Fields("License_Full").Value & "")) > 0 And rsFencePost.Fields("NoOfLicensesReqd").Value > 0 Then
                    'Full/Space Licences purchased:
                    If CDate(rsFencePost.Fields("LicenseExpiry").Value) < Date.Today() Or (rsFencePost.Fields("FreeAreaYearsUsed").Value > rsFencePost.Fields("FreeAreaAllowance").Value And CDate(rsFencePost.Fields("LicenseExpiry").Value) >= Date.Today()) Then

                        ' Full licences are charged only when the licence has expired or the
                        ' allowance is exceeded while still valid, the same test handleLicensing
                        ' used.
                        strSPArgs = sbArgs.ToString() & "'," & rsFencePost.Fields("License_Full").Value & ")"

                        ' UpdateShown(False) is called before each confirmation box; ErrExit calls
                        ' UpdateShown(True).
                        fSy.UpdateShown(False)

                        If MessageBox.Show("For farm '" & rsFencePost.Fields("Name").Value & "':" & vbCr & vbLf & _
                        "This will deduct " & rsFencePost.Fields("License_Full").Value & " Full License(s) from your BrisaLin Account?", _
                           "BrisaLin Account", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                            If submitTrans(cnn, rsFarms, rsFencePost, strSPArgs, strError) = False Then
                                Exit While
                            End If
                            ' After a confirmed full-licence charge, the farm's license fields are
                            ' cleared and its years flagged through resetALLLicensesToFull.
                            resetALLLicensesToFull(cnn, rsFencePost.Fields("MyFarm.ID").Value)
                        Else
                            cnn.RollbackTrans()
                            GoTo ErrExit
                        End If

                    End If

                    bCanOnlyHaveFullLicense = True
                Else

                    If CInt(Val(rsFencePost.Fields("License_UpgradeToFull").Value & "")) > 0 Then
                        strSPArgs = sbArgs.ToString() & "'," & rsFencePost.Fields("License_UpgradeToFull").Value & ", 3)"

                        fSy.UpdateShown(False)
                        If MessageBox.Show("For farm '" & rsFencePost.Fields("Name").Value & "':" & vbCr & vbLf & _
                            "This will deduct " & rsFencePost.Fields("License_UpgradeToFull").Value & " 'Upgrade to Full License' from your BrisaLin Account?", _
                            "BrisaLin Account", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                            If submitTrans(cnn, rsFarms, rsFencePost, strSPArgs, strError) = False Then
                                Exit While
                            End If
                            bCanOnlyHaveFullLicense = False
                            resetALLLicensesToFull(cnn, rsFencePost.Fields("MyFarm.ID").Value)
                            ' A charged upgrade to full jumps to NextFarm, so no physical or
                            ' annual report charge follows for this farm.
                            GoTo NextFarm
                        Else
                            cnn.RollbackTrans()
                            GoTo ErrExit
                        End If


                    End If
                    If (Not bCanOnlyHaveFullLicense) Then
                        If (CInt(Val(rsFencePost.Fields("License_UpgradeToPhysical").Value & "")) > 0) Then
                            strSPArgs = sbArgs.ToString() & "'," & rsFencePost.Fields("License_UpgradeToPhysical").Value & ", 2)"

                            fSy.UpdateShown(False)
                            If MessageBox.Show("For farm '" & rsFencePost.Fields("Name").Value & "':" & vbCr & vbLf & _
                                "This will deduct " & rsFencePost.Fields("License_UpgradeToPhysical").Value & " Physical Upgrade License(s) from your BrisaLin Account?", _
                                "BrisaLin Account", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                                If Not submitTrans(cnn, rsFarms, rsFencePost, strSPArgs, strError) Then
                                    Exit While
                                End If
                            Else
                                cnn.RollbackTrans()
                                GoTo ErrExit
                            End If

                            'Now to charge for the Annual Report element as Years per Physcial license have already been used up in the Physical licence buying event
                            iRequiredOptionLicense = Val(rsFencePost.Fields("License_UpgradeToPhysical").Value & "") - numberofYearsTheSameAsCopyYear(cnn, rsFencePost.Fields("MyFarm.ID").Value)

                            ' The annual report count is the physical upgrades minus the years
                            ' already paid for; 3 physical upgrades with 1 paid year asks for 2,
                            ' and zero or less asks for nothing.
                            If iRequiredOptionLicense > 0 Then

                                strSPArgs = sbArgs.ToString & "'," & rsFencePost.Fields("License_UpgradeToPhysical").Value & ", 1)"

                                fSy.UpdateShown(False)
                                If MessageBox.Show("For farm '" & rsFencePost.Fields("Name").Value & "':" & vbCr & vbLf & _
                                    "This will deduct " & iRequiredOptionLicense & " Annual Report License(s) to go with these Physical Upgrades from your BrisaLin Account?", _
                                    "BrisaLin Account", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                                    If Not submitTrans(cnn, rsFarms, rsFencePost, strSPArgs, strError) Then
                                        Exit While
                                    End If
                                Else
                                    cnn.RollbackTrans()
                                    GoTo ErrExit
                                End If
                            End If

                        End If
                        '###########################################################
                        ' Section to sort out the Annual Report licenses
                        '###########################################################

                        If (CInt(Val(rsFencePost.Fields("License_AnnualReports").Value & "")) > 0) Then

                            strSPArgs = sbArgs.ToString & "'," & rsFencePost.Fields("License_AnnualReports").Value & ", 1)"

                            fSy.UpdateShown(False)
                            If MessageBox.Show("For farm '" & rsFencePost.Fields("Name").Value & "':" & vbCr & vbLf & _
                            "This will deduct " & rsFencePost.Fields("License_AnnualReports").Value & " Annual Report License(s) from your BrisaLin Account?", _
                               "BrisaLin Account", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                                If Not submitTrans(cnn, rsFarms, rsFencePost, strSPArgs, strError) Then
                                    Exit While
                                End If
                            Else
                                cnn.RollbackTrans()
                                GoTo ErrExit
                            End If
                        End If
                    End If
                End If
' Moves to the next account farm, then commits this farm's transaction. submitTrans commits and
' begins a new transaction after each accepted charge, so one is always open here.
NextFarm:
                rsFencePost.MoveNext()
                cnn.CommitTrans()

            End If

        End While

        ' Also reached after submitTrans fails and the loop is left with Exit While; submitTrans
        ' has already rolled back in that case.
        doAccountLicensing = True

ErrExit:
        fSy.UpdateShown(True)
        Exit Function

ErrFailed:
        frmSyncClose = True
        ClsGlobal.RecordError(Err.Description & vbCrLf & "Source: clsSynchronise.DoAccountLicensing", MsgBoxStyle.Critical)
        doAccountLicensing = False
        ' Any open transaction for the current farm is rolled back on error.
        cnn.RollbackTrans()

        GoTo ErrExit
        Resume Next

    End Function
    ''' <summary>
    ''' Applies the licences bought for one account farm to its row in rsFarms: a larger free-area
    ''' allowance and a later LicenseExpiry, with Modified set to the server time, then writes the
    ''' batch. Full licences take priority. Without them, an upgrade to full is applied; otherwise
    ''' physical upgrades and annual reports each add their count to the allowance.
    ''' </summary>
    Private Shared Function updateFarmLicenseDetails(ByRef cnn As ADODB.Connection, ByRef rsFarms As ADOR.Recordset, ByRef rsFencePost As ADOR.Recordset, ByRef bCanOnlyHaveFullLicense As Boolean) As Boolean
        Dim intRequiredLicense As Integer

        On Error GoTo ErrFailed

        ' license_expiry date update routine

        rsFarms.Requery()
        rsFarms.MoveFirst()

        While Not (rsFarms.EOF)

            bCanOnlyHaveFullLicense = False

            'Now the rsFarms recordset has to enter this loop :: rather obvious really.
            rsFarms.Find("ID=" & rsFencePost.Fields("MyFarm.ID").Value)


            ' Find searches forward from the current row, so after the MoveNext below the next
            ' Find only matches another row with the same ID; otherwise EOF ends the loop, leaving
            ' the matching farm row updated.
            If Not rsFarms.EOF Then
                intRequiredLicense = Val(rsFarms.Fields("License_Full").Value & "")

                If (intRequiredLicense > 0) And (rsFarms.Fields("NoOfLicensesReqd").Value > 0) Then

                    rsFarms.Fields("FreeAreaAllowance").Value += (BrisaLinCommonclsGlobal_definst.Settings.FREE_AREAS_PER_LICENSE * intRequiredLicense)

                    ' With n full licences the allowance grows by FREE_AREAS_PER_LICENSE × n, and
                    ' the expiry moves MONTHS_PER_LICENSE × n months. It counts from today if the
                    ' expiry is already past, or from the current expiry if not; with 12 months
                    ' per licence and n = 2, a past expiry becomes today plus 24 months.
                    If CDate(rsFarms.Fields("LicenseExpiry").Value) < Date.Today Then
                        rsFarms.Fields("LicenseExpiry").Value = Date.Today.AddMonths(BrisaLinCommonclsGlobal_definst.Settings.MONTHS_PER_LICENSE * intRequiredLicense)
                    Else
                        rsFarms.Fields("LicenseExpiry").Value = CDate(rsFarms.Fields("LicenseExpiry").Value).AddMonths(BrisaLinCommonclsGlobal_definst.Settings.MONTHS_PER_LICENSE * intRequiredLicense)
                    End If
                    bCanOnlyHaveFullLicense = True
                End If

                If Not bCanOnlyHaveFullLicense Then
                    'Now let's calculate the UpgradeToFull effect (as a function of FAA effects)  - This is how many Free Areas to upgrade - an extra FAA multiplier !
                    If CInt(Val(rsFarms.Fields("License_UpgradeToFull").Value & "")) > 0 Then
                        rsFarms.Fields("FreeAreaAllowance").Value += (BrisaLinCommonclsGlobal_definst.Settings.FREE_AREAS_PER_LICENSE * rsFarms.Fields("License_UpgradeToFull").Value)

                        If CDate(rsFarms.Fields("LicenseExpiry").Value) < Date.Today Then
                            rsFarms.Fields("LicenseExpiry").Value = Date.Today.AddMonths(BrisaLinCommonclsGlobal_definst.Settings.MONTHS_PER_LICENSE * rsFarms.Fields("License_UpgradeToFull").Value)
                        Else
                            rsFarms.Fields("LicenseExpiry").Value = CDate(rsFarms.Fields("LicenseExpiry").Value).AddMonths(BrisaLinCommonclsGlobal_definst.Settings.MONTHS_PER_LICENSE * rsFarms.Fields("License_UpgradeToFull").Value)
                        End If

                        bCanOnlyHaveFullLicense = True
                    Else
                        If CInt(Val(rsFarms.Fields("License_UpgradeToPhysical").Value & "")) > 0 Then

                            rsFarms.Fields("FreeAreaAllowance").Value += (1 * rsFarms.Fields("License_UpgradeToPhysical").Value)

                            If CDate(rsFarms.Fields("LicenseExpiry").Value) < Date.Today Then
                                ' Physical upgrades and annual reports add one allowance unit each
                                ' and only ever move the expiry forward: it becomes today plus the
                                ' configured days when that is later than the current expiry.
                                rsFarms.Fields("LicenseExpiry").Value = Date.Today.AddDays(BrisaLinCommonclsGlobal_definst.Settings.DAYS_PER_UPGRADETOPHYSICAL_LICENSE)
                            ElseIf (Date.Today.AddDays(BrisaLinCommonclsGlobal_definst.Settings.DAYS_PER_UPGRADETOPHYSICAL_LICENSE) > rsFarms.Fields("LicenseExpiry").Value) Then
                                rsFarms.Fields("LicenseExpiry").Value = Date.Today.AddDays(BrisaLinCommonclsGlobal_definst.Settings.DAYS_PER_UPGRADETOPHYSICAL_LICENSE)
                            End If

                        End If

                        If CInt(Val(rsFarms.Fields("License_AnnualReports").Value & "")) > 0 Then

                            rsFarms.Fields("FreeAreaAllowance").Value += (1 * rsFarms.Fields("License_AnnualReports").Value)

                            If CDate(rsFarms.Fields("LicenseExpiry").Value) < Date.Today Then
                                rsFarms.Fields("LicenseExpiry").Value = Date.Today.AddDays(BrisaLinCommonclsGlobal_definst.Settings.DAYS_PER_ANNUALREPORT_LICENSE)
                            ElseIf (Date.Today.AddDays(BrisaLinCommonclsGlobal_definst.Settings.DAYS_PER_ANNUALREPORT_LICENSE) > rsFarms.Fields("LicenseExpiry").Value) Then
                                rsFarms.Fields("LicenseExpiry").Value = Date.Today.AddDays(BrisaLinCommonclsGlobal_definst.Settings.DAYS_PER_ANNUALREPORT_LICENSE)
                            End If
                        End If
                    End If
                End If
                'License type to be updated here too:::  acc trans requires this MODIFIED field to be set on db.
                rsFarms.Fields("Modified").Value = BrisaLinCommonclsGlobal_definst.GetServerTime
                rsFarms.MoveNext()

            End If

        End While

        ' Writes all changed farm rows in one batch.
        rsFarms.UpdateBatch()

        updateFarmLicenseDetails = True

ErrExit:
        Exit Function

ErrFailed:

        ClsGlobal.RecordError(Err.Description & vbCr & vbCr & "Source: " & _
                    Err.Source & " UpdateFarmLicenseDetails" & vbCr & _
                    "Line Number: " & Erl(), MsgBoxStyle.Critical)
        updateFarmLicenseDetails = False
        GoTo ErrExit
        Resume Next

    End Function

    ''' <summary>
    ''' Runs qryCountYearsForWhichAnnualReportPAID with the farm ID as an integer parameter and
    ''' returns the first field of the first row; it returns 0 when there are no rows or on error.
    ''' </summary>
    Private Shared Function numberofYearsTheSameAsCopyYear(ByRef cnn As ADODB.Connection, ByVal iFarmId As Integer) As Integer

        On Error GoTo ErrFailed

        Dim objCommand As New ADODB.Command()
        objCommand.CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
        objCommand.CommandText = "qryCountYearsForWhichAnnualReportPAID"
        objCommand.ActiveConnection = cnn

        objCommand.Parameters.Append(objCommand.CreateParameter("P_farmID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, iFarmId))

        Dim objRs As ADODB.Recordset = objCommand.Execute

        If Not objRs.EOF Then

            numberofYearsTheSameAsCopyYear = objRs.Fields(0).Value

        Else

            numberofYearsTheSameAsCopyYear = 0

        End If

        objRs = Nothing
        objCommand = Nothing


ErrExit:
        Exit Function

ErrFailed:
        ClsGlobal.RecordError(Err.Description & vbCr & vbCr & "Source: " & _
                    Err.Source & "SameAsCopyYear" & vbCr & _
                    "Line Number: " & Erl(), MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function
    ''' <summary>
    ''' Sends one account charge to PROC_INS_ACC_TRANSACTION and acts on StatusCode. A Nothing
    ''' result or insufficient credit rolls back the farm's transaction, clears Purchase for the
    ''' farm (and, for credit, Calculate on its years) and returns False. A completed charge writes
    ''' rsFarms, commits and begins a new transaction for the caller; any other status returns True
    ''' with the transaction left as it was.
    ''' </summary>
    Private Function submitTrans(ByRef cnn As ADODB.Connection, ByRef rsFarms As ADOR.Recordset, ByRef rsFencePost As ADOR.Recordset, ByRef strSPArgs As String, ByRef strErrMsg As String) As Boolean
        Dim iFarmID As Integer

        On Error GoTo ErrFailed
        Dim rsTemp As ADOR.Recordset
        Dim strMsg As String

        With cnn
            iFarmID = rsFencePost.Fields("MyFarm.ID").Value
            rsTemp = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_INS_ACC_TRANSACTION" & strSPArgs, strErrMsg, False)

            If rsTemp Is Nothing Then
                'SOMETHING IS WRONG WITH WHAT'S BEING SENT BACK !
                strMsg = "The account transaction for this Farm ('" & rsFencePost.Fields("Name").Value & "') has failed with the following message..." & vbCr & vbCr & _
                                 strErrMsg & vbCr & vbCr & _
                                 "NB - Synchronise will continue but no data for this Farm will be synchronised until a successful account transaction has been made."

                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                .RollbackTrans()
                ' Runs after RollbackTrans, so the Purchase change is written outside the undone
                ' transaction and the rest of the sync leaves this farm out.
                .Execute("UPDATE Farm SET Purchase = False WHERE ID = " & Str(iFarmID))
                GoTo ErrExit

            Else


                Select Case rsTemp.Fields("StatusCode").Value

                    Case ClsGlobal.eACCOUNT_STATUS.eINSUFFICIENT_CREDIT
                        strMsg = "There is not enough Credit in this account to perform the transaction for the Farm ('" & rsFencePost.Fields("Name").Value & "')." & vbCr & vbCr & _
                                        "Please contact BrisaLin to either make a payment or to increase the Credit Limit." & vbCr & vbCr & _
                                        "NB - Synchronise will continue but no data for this Farm will be synchronised until a successful account transaction has been made."
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        .RollbackTrans()
                        .Execute("UPDATE [Farm] SET [Purchase] = 0 WHERE ID = " & Str(iFarmID))
                        .Execute("UPDATE [Year] SET [Calculate] = 0 WHERE FarmID=" & Str(iFarmID))
                        GoTo ErrExit


                    Case ClsGlobal.eACCOUNT_STATUS.eTRANSACTION_COMPLETE
                        rsFarms.UpdateBatch()
                        .CommitTrans()
                        ' Opens the transaction that the caller later commits at NextFarm or rolls
                        ' back.
                        .BeginTrans() 'for updating the vars !

                End Select

            End If
        End With
        submitTrans = True

ErrExit:
        Exit Function

ErrFailed:
        ClsGlobal.RecordError(Err.Description & vbCr & vbCr & "Source: " & _
                    Err.Source & "SubmitTrans" & vbCr & _
                    "Line Number: " & Erl(), MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next
    End Function
    Private Function messaging() As Boolean

        On Error GoTo ErrFailed
        Dim rsRemote As ADOR.Recordset
        Dim strVersion As String
        Dim strError As String = ""

        strVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & _
            My.Application.Info.Version.Revision

        rsRemote = moBusObj.execsp(msRemoteConnection, msEncryptedServerKey, "PROC_SEL_MESSAGE('" & strVersion & "')", strError, False)

        If strError > "" Then
            GoTo ErrFailed
        Else
            If Not rsRemote Is Nothing AndAlso rsRemote.RecordCount > 0 Then
                mbDifferentVersionFromServer = True
                With fM
                    .RsMessages = rsRemote
                    fSy.UpdateShown(False)
                    .ShowDialog()
                    fSy.UpdateShown(True)
                    messaging = Not .BlnCancel
                End With
            Else
                messaging = True
            End If
        End If

ErrExit:
        ' Cleanup runs on both normal and error exits and ignores its own errors.
        On Error Resume Next
        If Not rsRemote Is Nothing Then
            If rsRemote.State = ADOR.ObjectStateEnum.adStateOpen Then
                rsRemote.Close()
            End If
            rsRemote = Nothing
        End If
        Exit Function
ErrFailed:
        frmSyncClose = True
        ClsGlobal.RecordError(strError & vbCr & vbCr & _
                    Err.Description & vbCrLf & "Source: clsSynchronise.Messaging", MsgBoxStyle.Critical)
        GoTo ErrExit
        Resume Next


    End Function
#End Region
#End Region

#Region "Compare client/server time "
    ''' <summary>
    ''' Records the difference between this PC's clock and the server's in the local [DateTime]
    ''' table, and returns a text summary, or an empty string on failure. With a connection string
    ''' it does the full setup, connection and authentication itself. Without one it relies on the
    ''' moBusObj and keys already set by the caller.
    ''' </summary>
    Public Function CompareTimeSettings(Optional ByVal connection As String = "", Optional ByVal appPath As String = "", Optional ByVal appTitle As String = "", Optional ByVal statusBar As StatusStrip = Nothing, Optional ByVal progressBar As ProgressBar = Nothing) As String
        Dim intRecordsAffected As Integer
        Dim dtPCdatetime As DateTime
        Dim dtServerdatetime As DateTime
        Dim intDifference As Integer
        Dim strReturnmessage As String = String.Empty

        On Error GoTo Err01
        Dim rsClientSq As ADOR.Recordset
        Dim strClientSqldatetime As String
        Dim strDifference As String
        Dim strPassword As String
        Dim strPort As String
        Dim strServerSqlDatetime As String
        Dim strError As String = ""
        strReturnmessage = ""

        If BrisaLinCommonclsGlobal_definst.ADOGlobalConn.State = ADODB.ObjectStateEnum.adStateClosed Then
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.ConnectionString = connection
            BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Open()
            mbHadToReOpen = True
        End If

        ' Cleared for the calls made from Sync and set below only when this method does its own
        ' setup.
        mbStartupMode = False
        Dim strSQL As String
        Dim strUserName As String
        If connection <> "" Then

            mbStartupMode = True
            BrisaLinCommonclsGlobal_definst.AppPath = appPath
            BrisaLinCommonclsGlobal_definst.AppTitle = appTitle
            If statusBar Is Nothing Then statusBar = BrisaLinCommonclsGlobal_definst.StatusBar
            BrisaLinCommonclsGlobal_definst.StatusBar = statusBar
            BrisaLinCommonclsGlobal_definst.ProgressBar = progressBar

            strUserName = BrisaLinCommonclsGlobal_definst.Settings.UserID
            strPassword = BrisaLinCommonclsGlobal_definst.Settings.Password
            strPort = BrisaLinCommonclsGlobal_definst.Settings.Port

            If strPort <> "" Then
                strPort = ":" & strPort
            End If
            msServerID = "http://" & BrisaLinCommonclsGlobal_definst.Settings.Server & strPort
            msRemoteConnection = "uid=" & strUserName & ";pwd=" & strPassword
            msTestServerAuthentic = Date.Now().ToString("T") & BrisaLinCommonclsGlobal_definst.AppTitle & computerName()
            msClientKey = "Client Challenge from BrisaLin" & Date.Now().ToString("MMM-yy")
            msGeneralKey = "BrisaLin"

            If Not connect(ClsGlobal.EcmConnectMode.CheckTime) Then
                GoTo ErrExit
            End If

            'Now check that the client is recognised
            If Not (serverAuthentic() And clientAuthentic()) Then
                GoTo ErrExit
            End If

            'Decrypt main connection string using key
            msRemoteConnection = moEncryptobj.EncryptData(Me.msRemoteConnection, moEncryptobj.DecryptData(Me.msEncryptedServerKey, msClientKey))

            If Not checkInstanceID() Then
                'New install - or problem with the register
                If Not handleInstanceID() Then
                    GoTo ErrExit
                End If
            End If
        End If

        ' PC time taken just before the server query.
        dtPCdatetime = Date.Now()

        rsClientSq = moBusObj.ConnectedRS(Me.msRemoteConnection, Me.msEncryptedServerKey, "SELECT GetDate()", strError)

        ' The seconds spent on the server query are added to the PC time, so it matches the time
        ' of the reply; a 2-second round trip moves it 2 seconds later.
        intDifference = DateDiff("s", dtPCdatetime, Date.Now)
        dtPCdatetime = dtPCdatetime.AddSeconds(intDifference)

        If strError > "" Then
            GoTo Err01
        End If

        If Not rsClientSq Is Nothing And rsClientSq.RecordCount > 0 Then
            dtServerdatetime = rsClientSq.Fields(0).Value

            With BrisaLinCommonclsGlobal_definst.ADOGlobalConn

                strClientSqldatetime = dtPCdatetime.ToString("M/d/yyyy HH:mm:ss")
                strServerSqlDatetime = dtServerdatetime.ToString("M/d/yyyy HH:mm:ss")
                ' Server minus PC in whole seconds; PC 10:00:00 with server 10:00:45 gives 45.
                strDifference = DateDiff("s", dtPCdatetime, dtServerdatetime)
                ' #-delimited date literals in month-first M/d/yyyy form, as the local database's
                ' SQL expects.
                strSQL = "UPDATE [DateTime] SET ClientDateTime = #" & strClientSqldatetime
                strSQL = strSQL & "#, ServerDateTime = #" & strServerSqlDatetime
                strSQL = strSQL & "#, ClientAdjustment = " & strDifference

                ' The table holds one row that is updated in place; intRecordsAffected of 0 means
                ' it was empty, and the row is inserted instead.
                .Execute(strSQL, intRecordsAffected)

                If intRecordsAffected = 0 Then
                    strSQL = "INSERT INTO [DateTime](ClientDateTime, ServerDateTime, ClientAdjustment) " & _
                                "VALUES ( #" & dtPCdatetime.ToString("M/d/yyyy HH:mm:ss") & "#, #" & dtServerdatetime.ToString("M/d/yyyy HH:mm:ss") & _
                                "#, "
                    strSQL = strSQL & DateDiff("s", dtPCdatetime, dtServerdatetime) & ")"

                    .Execute(strSQL)
                End If

            End With

            strReturnmessage = "PC time = " & dtPCdatetime.ToString() & ", Server time= " & dtServerdatetime.ToString() & " difference(secs)  = " & strDifference
        End If

ErrExit:
        Return strReturnmessage
        Exit Function
Err01:
        On Error Resume Next

        strReturnmessage = ""
        ' Errors are logged without a message box and return the empty string, which Sync treats
        ' as a failure.
        ClsGlobal.RecordError(strError & vbCr & vbCr & Err.Description & vbCrLf & "Source: clsSynchronise.CompareTimeSettings", MsgBoxStyle.Information, False)
        GoTo ErrExit
        Resume Next
    End Function
#End Region
#Region "Form Display"
    ''' <summary>
    ''' Runs on a thread-pool thread. It creates and shows the sync form there and reports progress
    ''' 1 so that ProgressChanged sets frmSyncLoaded. It then pumps messages with DoEvents until
    ''' frmSyncClose is set, and finally closes and disposes the form.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        fSy = New FrmSynchronise()
        fSy.Show()
        BackgroundWorker1.ReportProgress(1)
        Do While Not frmSyncClose
            System.Windows.Forms.Application.DoEvents()

            ' A cancellation request closes the form, but the loop keeps running until
            ' frmSyncClose is set.
            If BackgroundWorker1.CancellationPending Then
                e.Cancel = True

                fSy.Close()
            End If
        Loop
        fSy.Close()

        If fSy IsNot Nothing Then fSy.Dispose()
    End Sub
    ''' <summary>
    ''' Raised on the thread that started the worker; 1 is the only progress value reported, and it
    ''' marks the form as loaded for connect's wait loop.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged

        If e.ProgressPercentage = 1 Then

            frmSyncLoaded = True
        End If
    End Sub
#End Region
End Class
