''' <summary>
''' A short host for the synchronise library, doing the main program's part: it makes the local
''' database from the shipped schema when its file is absent, a ClsGlobal with the settings given on
''' the command line, a main window with the status bar and progress bar the library writes to, and
''' a ClsSynchronise, then runs the one job named and prints what it returns.
''' Usage: Example.exe [--user=demo] [--password=demo] [--server=THIS_MACHINE] [--port=] JOB [ARGS]
''' Jobs: sync | static | retrieve | checkpassword USER PASSWORD | userexists ARGS | clearme |
'''       comparetime | yearsql FARMID
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        Dim options = args.Where(Function(a) a.StartsWith("--")).Select(Function(a) a.Substring(2).Split({"="c}, 2)).ToDictionary(Function(p) p(0), Function(p) p(1))
        Dim words = args.Where(Function(a) Not a.StartsWith("--")).ToList()
        If words.Count = 0 Then
            Console.WriteLine("Usage: Example.exe [--user=U] [--password=P] [--server=S] [--port=N] sync|static|retrieve|checkpassword U P|userexists ARGS|clearme|comparetime|yearsql FARMID")
            Return 1
        End If

        Dim appPath As String = AppDomain.CurrentDomain.BaseDirectory
        Dim database As String = Path.Combine(appPath, "Local.db3")
        If Not File.Exists(database) Then
            Using db As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & database)
                db.Open()
                Using create As New Mono.Data.Sqlite.SqliteCommand(File.ReadAllText(Path.Combine(appPath, "LocalDatabase.sql")), db)
                    create.ExecuteNonQuery()
                End Using
            End Using
        End If
        Dim connection As String = "Data Source=" & database

        Dim glob As New BrisaLinCommon.ClsGlobal
        glob.AppPath = appPath
        glob.AppTitle = "BrisaLin"
        glob.Settings.UserID = If(options.ContainsKey("user"), options("user"), "demo")
        glob.Settings.Password = If(options.ContainsKey("password"), options("password"), "demo")
        glob.Settings.Server = If(options.ContainsKey("server"), options("server"), Environment.MachineName)
        glob.Settings.Port = If(options.ContainsKey("port"), options("port"), "")

        Dim mainWindow As New Form With {.Text = "BrisaLin", .Width = 480, .Height = 160}
        Dim status As New StatusStrip
        status.Items.Add(New ToolStripStatusLabel)
        Dim progress As New ProgressBar With {.Dock = DockStyle.Top}
        mainWindow.Controls.Add(progress)
        mainWindow.Controls.Add(status)

        glob.StatusBar = status
        glob.ProgressBar = progress
        ' Mono's default for an exception in a window procedure is to close every form. The progress
        ' window's thread, still closing when the program ends, is aborted: that is no failure.
        AddHandler Application.ThreadException, Sub(sender, e) If Not TypeOf e.Exception Is Threading.ThreadAbortException Then Console.Error.WriteLine(e.Exception)
        Dim sync As New PelreNor.ClsSynchronise(glob)
        AddHandler mainWindow.Shown,
            Sub()
                Console.WriteLine(runJob(sync, words, connection, appPath, glob, status, progress))
                mainWindow.Close()
            End Sub
        Application.Run(mainWindow)
        sync.Dispose()
        Return 0
    End Function

    Private Function runJob(ByVal sync As PelreNor.ClsSynchronise, ByVal words As List(Of String), ByVal connection As String, ByVal appPath As String,
                            ByVal glob As BrisaLinCommon.ClsGlobal, ByVal status As StatusStrip, ByVal progress As ProgressBar) As String
        Dim title As String = glob.AppTitle
        Select Case words(0).ToLowerInvariant()
            Case "sync", "static"
                sync.Sync(connection, words(0).ToLowerInvariant() = "static", appPath, title, status, progress)
                Return status.Items(0).Text
            Case "retrieve"
                Dim checked = sync.CheckPassword(connection, glob.Settings.UserID, glob.Settings.Password, appPath, title, status, progress)
                If checked <> BrisaLinCommon.ClsGlobal.ErResult.PASSWORDOK Then Return checked.ToString()
                Return sync.Synchronise(connection, True, False, appPath, title, status, progress).ToString()
            Case "checkpassword"
                Return sync.CheckPassword(connection, words(1), words(2), appPath, title, status, progress).ToString()
            Case "userexists"
                Return CStr(sync.UserExists(connection, String.Join(" ", words.Skip(1)), appPath, title, status, progress))
            Case "clearme"
                Return CStr(sync.ClearMe(connection, False, appPath, title, status, progress))
            Case "comparetime"
                Return sync.CompareTimeSettings(connection, appPath, title, status, progress)
            Case "yearsql"
                Dim sql As String = PelreNor.ClsSynchronise.YearSQL(CInt(words(1)))
                If glob.ADOGlobalConn.State = 0 Then glob.ADOGlobalConn.Open(connection)
                Dim rs As ADODB.Recordset = glob.ADOGlobalConn.Execute(sql)
                Dim lines As New List(Of String) From {sql}
                Do While Not rs.EOF
                    lines.Add("Year " & CStr(rs.Fields("ID").Value) & " " & CStr(rs.Fields("Name").Value) & ": licence type " & CStr(If(IsDBNull(rs.Fields("LicenseType").Value), "(none)", rs.Fields("LicenseType").Value)))
                    rs.MoveNext()
                Loop
                Return String.Join(Environment.NewLine, lines)
        End Select
        Return "Unknown job " & words(0)
    End Function

End Module
