<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does the main program's part for one test: a local database made from the shipped schema, the
''' server stand-in's own file in a temporary folder, a ClsGlobal with the demo login, a status bar
''' and progress bar, and a ClsSynchronise. A user stands by: each modal dialog that opens is
''' answered by the latest rule whose text it shows (clicking the buttons named, in order), else
''' with Cancel / No / OK; every dialog answered is kept in Seen.
''' </summary>
Friend NotInheritable Class Host
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PelreNor" & Guid.NewGuid().ToString("N"))
    Public ReadOnly LocalFile As String
    Public ReadOnly ServerFile As String
    Public ReadOnly Connection As String
    Public ReadOnly Glob As New ClsGlobal
    Public ReadOnly Status As New StatusStrip
    Public ReadOnly Progress As New ProgressBar
    Public ReadOnly Seen As New List(Of String)
    Public Sync As PelreNor.ClsSynchronise

    Private ReadOnly rules As New List(Of KeyValuePair(Of String, Action(Of Form)))
    Private ReadOnly answered As New HashSet(Of Form)
    Private ReadOnly watcher As Thread
    Private stopping As Boolean

    Public Sub New()
        Directory.CreateDirectory(Folder)
        LocalFile = Path.Combine(Folder, "Local.db3")
        ServerFile = Path.Combine(Folder, "Server.db3")
        Run(LocalFile, File.ReadAllText(Path.Combine(AppPath, "LocalDatabase.sql")))
        Connection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LocalFile
        Environment.SetEnvironmentVariable("ROCKETBUSOBJ_DB", ServerFile)
        Dim madeFromSchema As New RocketBusObj.CBO
        Server("DELETE FROM Message")
        RocketBusObj.CBO.TransactionsComplete = False

        Status.Items.Add(New ToolStripStatusLabel)
        Glob.AppPath = AppPath
        Glob.StatusBar = Status
        Glob.ProgressBar = Progress
        With Glob.Settings
            .UserID = "demo"
            .Password = "demo"
            .Server = Environment.MachineName
            .Port = ""
            .Advanced = True
            .LockDown = 0
        End With
        SaveSetting("BrisaLinSyncronise", "Settings", "InstanceID", "test")
        Sync = New PelreNor.ClsSynchronise(Glob)
        watcher = New Thread(AddressOf watch) With {.IsBackground = True}
        watcher.Start()
    End Sub

    ''' <summary>
    ''' Runs the test with a new host on the one user-interface thread that all tests share, as the
    ''' main program runs the library on its own user-interface thread for as long as it lives.
    ''' </summary>
    Public Shared Sub Run(ByVal test As Action(Of Host))
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            work.Add(Sub()
                         Try
                             Using h As New Host
                                 test(h)
                             End Using
                         Catch ex As Exception
                             failure = ex
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Shared ReadOnly work As New Concurrent.BlockingCollection(Of Action)
    Private Shared ReadOnly userInterface As Thread = startUserInterface()

    Private Shared Function startUserInterface() As Thread
        ' Mono's default for an exception in a window procedure is to close every form; the main
        ' program keeps running instead, and so does this host.
        AddHandler Application.ThreadException, Sub(sender, e) Console.Error.WriteLine(e.Exception)
        Dim ui As New Thread(Sub()
                                 For Each job As Action In work.GetConsumingEnumerable()
                                     job()
                                 Next
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Return ui
    End Function

    Public Shared ReadOnly Property AppPath As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>When a dialog showing this text opens, click these buttons in order.</summary>
    Public Sub Answer(ByVal text As String, ByVal ParamArray buttons As String())
        Answer(text, Sub(f) click(f, buttons))
    End Sub

    ''' <summary>When a dialog showing this text opens, do this with it.</summary>
    Public Sub Answer(ByVal text As String, ByVal action As Action(Of Form))
        SyncLock rules
            rules.Add(New KeyValuePair(Of String, Action(Of Form))(text, action))
        End SyncLock
    End Sub

    Public Function Saw(ByVal text As String) As Boolean
        SyncLock Seen
            Return Seen.Any(Function(s) s.Contains(text))
        End SyncLock
    End Function

#Region "Jobs as the main program calls them"
    Public Sub RunSync(Optional ByVal staticOnly As Boolean = False)
        Sync.Sync(Connection, staticOnly, AppPath, "BrisaLin", Status, Progress)
    End Sub

    ''' <summary>CheckPassword with the settings' login, then the retrieval of that user's data.</summary>
    Public Function Retrieve() As ClsGlobal.ESynchronise
        Assert.Equal(ClsGlobal.ErResult.PASSWORDOK, Sync.CheckPassword(Connection, "demo", "demo", AppPath, "BrisaLin", Status, Progress))
        Return Sync.Synchronise(Connection, True, False, AppPath, "BrisaLin", Status, Progress)
    End Function

    ''' <summary>A new ClsSynchronise, as the main program makes one for each job.</summary>
    Public Sub NextJob()
        Sync.Dispose()
        Do While Application.OpenForms.OfType(Of PelreNor.FrmSynchronise)().Any()
            Thread.Sleep(50)
        Loop
        Sync = New PelreNor.ClsSynchronise(Glob)
    End Sub
#End Region

#Region "The two databases"
    Public Function Local(ByVal sql As String) As String
        Return Run(LocalFile, sql)
    End Function

    Public Function Server(ByVal sql As String) As String
        Return Run(ServerFile, sql)
    End Function

    ''' <summary>Runs the SQL on the file; the rows come back as lines of |-separated values.</summary>
    Private Shared Function Run(ByVal file As String, ByVal sql As String) As String
        Dim lines As New List(Of String)
        Using db As New SqliteConnection("Data Source=" & file), command As New SqliteCommand(sql, db)
            db.Open()
            Using reader As SqliteDataReader = command.ExecuteReader()
                Do While reader.Read()
                    lines.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) Convert.ToString(reader.GetValue(i)))))
                Loop
            End Using
        End Using
        Return String.Join(Environment.NewLine, lines)
    End Function
#End Region

#Region "The user at the dialogs"
    Private Sub watch()
        Do Until stopping
            Thread.Sleep(100)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.Modal AndAlso f.Visible AndAlso f.IsHandleCreated AndAlso answered.Add(f) Then
                        f.BeginInvoke(New Action(Of Form)(AddressOf respond), f)
                    End If
                Next
            Catch ex As InvalidOperationException
                ' The list of open forms changed while it was read; read it again.
            End Try
        Loop
    End Sub

    Private Sub respond(ByVal f As Form)
        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim shown As String = f.Text & " | " & If(field Is Nothing, "", CStr(field.GetValue(f)))
        SyncLock Seen
            Seen.Add(shown)
        End SyncLock
        Dim action As Action(Of Form)
        SyncLock rules
            action = rules.Where(Function(r) shown.Contains(r.Key)).Select(Function(r) r.Value).LastOrDefault()
        End SyncLock
        If action Is Nothing Then
            click(f, {"Cancel", "No", "OK"}.Where(Function(text) findButton(f, text) IsNot Nothing).Take(1).ToArray())
        Else
            action(f)
        End If
    End Sub

    Private Shared Sub click(ByVal f As Form, ByVal buttons As String())
        For Each text As String In buttons
            findButton(f, text)?.PerformClick()
        Next
    End Sub

    Private Shared Function findButton(ByVal parent As Control, ByVal text As String) As Button
        For Each child As Control In parent.Controls
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = text Then Return DirectCast(child, Button)
            Dim inner As Button = findButton(child, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        File.AppendAllText("/tmp/seen.log", "---" & Environment.NewLine & String.Join(Environment.NewLine, Seen) & Environment.NewLine)
        Sync.Dispose()
        stopping = True
        watcher.Join()
        Glob.ADOGlobalConn.Close()
    End Sub

End Class
