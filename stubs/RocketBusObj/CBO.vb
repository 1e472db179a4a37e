' Stand-in for the product's synchronisation server, the business object RocketBusObj.CBO that the
' client reaches through RDS or makes directly. It keeps its own tables in a SQLite file (the
' environment variable ROCKETBUSOBJ_DB names it; else RocketBusObj.db3 in the program's folder), made
' from ServerDatabase.sql when absent, and answers every call from those tables through the ADO
' stand-in. The licence server (UpdateLicenses) always refuses; billing (PROC_INS_ACC_TRANSACTION)
' answers insufficient credit unless a test itself sets TransactionsComplete.

<System.Runtime.InteropServices.ProgId("RocketBusObj.CBO")> Public Class CBO

    Private Const GENERAL_KEY As String = "BrisaLin"

    ''' <summary>Billing completes account transactions only when a test's own call sets this.</summary>
    Public Shared TransactionsComplete As Boolean

    Private ReadOnly mConn As New ADODB.Connection
    Private ReadOnly mEncrypt As New ClsEncrypt
    Private mEncryptedKey As String = ""
    Private mTestString As String = ""
    Private mChallenge As String = ""
    Private mClientAuthentic As Boolean

    Public Sub New()
        Dim file As String = Environment.GetEnvironmentVariable("ROCKETBUSOBJ_DB")
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        If String.IsNullOrEmpty(file) Then file = Path.Combine(folder, "RocketBusObj.db3")
        If Not IO.File.Exists(file) Then
            Using db As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file)
                db.Open()
                Using create As New Mono.Data.Sqlite.SqliteCommand(IO.File.ReadAllText(Path.Combine(folder, "ServerDatabase.sql")), db)
                    create.ExecuteNonQuery()
                End Using
            End Using
        End If
        mConn.Open("Data Source=" & file)
    End Sub

#Region "Handshake"
    ''' <summary>Reads the client's challenge with this month's key and sends it back under the general key.</summary>
    Public Function AuthenticityReply(ByVal encryptedKey As String, ByRef errorText As String) As String
        Try
            mTestString = mEncrypt.DecryptData(encryptedKey, monthKey())
        Catch ex As Exception
            errorText = "The server could not read the client's challenge."
            Return ""
        End Try
        mEncryptedKey = encryptedKey
        mClientAuthentic = False
        Return mEncrypt.EncryptData(mTestString, GENERAL_KEY)
    End Function

    ''' <summary>A new challenge of the server's, under the client's encrypted key.</summary>
    Public Function ClientAuthenticGet(ByVal encryptedKey As String) As String
        mChallenge = Guid.NewGuid().ToString()
        Return mEncrypt.EncryptData(mChallenge, encryptedKey)
    End Function

    ''' <summary>True when the client sent the challenge back under this month's key.</summary>
    Public Function ClientAuthenticAnswer(ByVal reply As String) As Boolean
        Try
            mClientAuthentic = mChallenge <> "" AndAlso mEncrypt.DecryptData(reply, monthKey()) = mChallenge
        Catch ex As Exception
            mClientAuthentic = False
        End Try
        Return mClientAuthentic
    End Function
#End Region

#Region "Calls"
    ''' <summary>Runs a server procedure, written as NAME or NAME('arg', 2, ...).</summary>
    Public Function execsp(ByVal connection As String, ByVal key As String, ByVal procedure As String, ByRef errorText As String, ByVal isAction As Boolean) As Object
        If login(connection, key, errorText) = 0 Then Return Nothing
        Dim name As String = procedure.Split("("c)(0).Trim().ToUpperInvariant()
        Dim args As List(Of String) = Regex.Matches(procedure.Substring(name.Length), "'((?:[^']|'')*)'|([^,\s()']+)").
            Cast(Of Match)().Select(Function(m) If(m.Groups(1).Success, m.Groups(1).Value.Replace("''", "'"), m.Value)).ToList()
        Dim rs As ADODB.Recordset = Nothing
        Select Case name
            Case "PROC_SEL_STATIC_UPDATE"
                If args(0) = "" Then
                    rs = query("SELECT TableName, LastModified, [Order] FROM zsysSynchModifications WHERE IsStatic = -1 ORDER BY [Order]")
                Else
                    rs = query("SELECT LastModified FROM zsysSynchModifications WHERE TableName = ?", args(0))
                End If
            Case "PROC_SEL_STATIC_DATA"
                If Not args(0).Equals("zsysSynchModifications", StringComparison.OrdinalIgnoreCase) AndAlso Not isTable(args(0), True) Then
                    errorText = "'" & args(0) & "' is not a static table."
                    Return Nothing
                End If
                rs = query("SELECT *, (SELECT COUNT(*) FROM [" & args(0) & "]) AS RecordCount FROM [" & args(0) & "]")
            Case "PROC_SEL_RETRIEVE_USER"
                rs = query("SELECT * FROM User_ WHERE Username = ?", args(0))
            Case "PROC_INS_RETRIEVE_USER_"
                execute("INSERT INTO HoldingUser_ (ServerID, InstanceID) SELECT ID, ? FROM User_ WHERE Username = ?", args(0), args(1))
            Case "PROC_INS_USERNAME"
                Dim exists As Boolean = Not query("SELECT ID FROM User_ WHERE Username = ?", args(0)).EOF
                If Not exists Then
                    execute("INSERT INTO User_ (Username, Password, Fullname, Modified) VALUES (?, ?, ?, datetime('now', 'localtime'))", args(0), args(1), args(2))
                    execute("UPDATE User_ SET ServerID = ID WHERE ServerID IS NULL")
                End If
                rs = query("SELECT ? AS UserExists", If(exists, 1, 0))
            Case "PROC_SEL_INST_ID"
                execute("INSERT INTO Instance (Issued) VALUES (datetime('now', 'localtime'))")
                rs = query("SELECT CAST(last_insert_rowid() AS TEXT) AS InstanceID")
            Case "PROC_DEL_HOLDINGTABLES"
                execute("DELETE FROM HoldingUser_ WHERE InstanceID = ?", args(0))
            Case "PROC_INS_ACC_TRANSACTION"
                Dim status As ClsGlobal.eACCOUNT_STATUS = ClsGlobal.eACCOUNT_STATUS.eINSUFFICIENT_CREDIT
                If TransactionsComplete Then
                    execute("INSERT INTO AccountTransaction (GroupServerID, FarmServerID, FarmName, Quantity, LicenseType, Created) " &
                            "VALUES (?, ?, ?, ?, ?, datetime('now', 'localtime'))", args(0), args(1), args(2), args(3), If(args.Count > 4, args(4), "0"))
                    status = ClsGlobal.eACCOUNT_STATUS.eTRANSACTION_COMPLETE
                End If
                rs = query("SELECT ? AS StatusCode", CInt(status))
            Case "PROC_SEL_MESSAGE"
                rs = query("SELECT Text, Type FROM Message WHERE Version <> ?", args(0))
            Case Else
                errorText = "Unknown procedure " & name & "."
        End Select
        If isAction Then Return Nothing
        Return rs
    End Function

    ''' <summary>Runs a statement of the client's; GetDate() is the server's time.</summary>
    Public Function ConnectedRS(ByVal connection As String, ByVal key As String, ByVal sql As String, ByRef errorText As String) As Object
        If login(connection, key, errorText) = 0 Then Return Nothing
        Return query(Regex.Replace(sql, "GetDate\(\)", "datetime('now', 'localtime')", RegexOptions.IgnoreCase))
    End Function

    ''' <summary>
    ''' Keeps the client's new rows of the table and those it changed later than the server, marks the
    ''' user as being synchronised by this instance and returns that user's rows: RecordCount, then the
    ''' table's fields.
    ''' </summary>
    Public Function SynchServer(ByVal connection As String, ByVal key As String, ByVal instance As String, ByVal table As String, ByVal localRows As ADODB.Recordset, ByVal retrieveUser As Boolean, ByRef errorText As String) As Object
        Dim userID As Integer = login(connection, key, errorText)
        If userID = 0 Then Return Nothing
        If Not isTable(table, False) Then
            errorText = "'" & table & "' is not a synchronised table."
            Return Nothing
        End If
        Dim holding As ADODB.Recordset = query("SELECT ServerID FROM HoldingUser_ WHERE InstanceID = ?", instance)
        If retrieveUser AndAlso Not holding.EOF Then
            userID = holding.Fields(0).Value
        ElseIf holding.EOF Then
            execute("INSERT INTO HoldingUser_ (ServerID, InstanceID) VALUES (?, ?)", userID, instance)
        End If
        If localRows IsNot Nothing AndAlso Not (localRows.EOF And localRows.BOF) Then keep(table, localRows)

        Dim owned As String
        Select Case table
            Case "User_"
                owned = "ID = ?"
            Case "Farm"
                owned = "UserID = ?"
            Case "Group_"
                owned = "ID IN (SELECT GroupID FROM FarmGroup WHERE FarmID IN (SELECT ID FROM Farm WHERE UserID = ?))"
            Case "FarmGroup", "Year"
                owned = "FarmID IN (SELECT ID FROM Farm WHERE UserID = ?)"
            Case Else
                owned = "YearID IN (SELECT ID FROM [Year] WHERE FarmID IN (SELECT ID FROM Farm WHERE UserID = ?))"
        End Select
        Return query("SELECT (SELECT COUNT(*) FROM [" & table & "] WHERE " & owned & ") AS RecordCount, * FROM [" & table & "] WHERE " & owned, userID, userID)
    End Function

    ''' <summary>The instance has finished: its users are no longer held.</summary>
    Public Function SynchComplete(ByVal connection As String, ByVal key As String, ByVal tablesComplete As Integer, ByVal instance As String, ByRef errorText As String) As Boolean
        If login(connection, key, errorText) = 0 Then Return False
        execute("DELETE FROM HoldingUser_ WHERE InstanceID = ?", instance)
        Return True
    End Function

    ''' <summary>True when the instance holds no rows in the holding table named.</summary>
    Public Function priorsynchcomplete(ByVal connection As String, ByVal key As String, ByVal table As String, ByVal instance As String, ByRef errorText As String) As Boolean
        If login(connection, key, errorText) = 0 Then Return False
        Return query("SELECT ServerID FROM [Holding" & table.Replace("]", "") & "] WHERE InstanceID = ?", instance).EOF
    End Function

    ''' <summary>The licence server's answer: it always refuses.</summary>
    Public Function UpdateLicenses(ByVal connection As String, ByVal key As String, ByVal farms As Object, ByRef errorText As String) As Boolean
        errorText = "The licence server refused to update the licences."
        Return False
    End Function
#End Region

#Region "Helpers"
    Private Shared Function monthKey() As String
        Return "Client Challenge from BrisaLin" & Date.Now.ToString("MMM-yy")
    End Function

    ''' <summary>The server user named by the remote connection, or 0 with the error set.</summary>
    Private Function login(ByVal connection As String, ByVal key As String, ByRef errorText As String) As Integer
        If Not mClientAuthentic OrElse key <> mEncryptedKey Then
            errorText = "The client has not been authenticated."
            Return 0
        End If
        Dim uid As String = "", pwd As String = ""
        Try
            For Each part As String In mEncrypt.DecryptData(connection, mTestString).Split(";"c)
                Dim pair As String() = part.Split("="c)
                If pair(0).Trim().ToLowerInvariant() = "uid" Then uid = pair(1)
                If pair(0).Trim().ToLowerInvariant() = "pwd" Then pwd = pair(1)
            Next
        Catch ex As Exception
        End Try
        Dim user As ADODB.Recordset = query("SELECT ID FROM User_ WHERE Username = ? AND Password = ?", uid, pwd)
        If user.EOF Then
            errorText = "Login failed for user '" & uid & "'."
            Return 0
        End If
        Return user.Fields(0).Value
    End Function

    ''' <summary>True when zsysSynchModifications lists the table as static, or as synchronised.</summary>
    Private Function isTable(ByVal table As String, ByVal isStatic As Boolean) As Boolean
        Return Not query("SELECT TableName FROM zsysSynchModifications WHERE TableName = ? AND IsStatic = ?", table, If(isStatic, -1, 0)).EOF
    End Function

    Private Sub keep(ByVal table As String, ByVal rows As ADODB.Recordset)
        Dim names As New List(Of String)
        For i As Integer = 0 To rows.Fields.Count - 1
            names.Add("[" & rows.Fields(i).Name & "]")
        Next
        Dim sql As String = "INSERT INTO [" & table & "] (" & String.Join(", ", names) & ") VALUES (" &
            String.Join(", ", names.Select(Function(n) "?")) & ") ON CONFLICT (ID) DO UPDATE SET " &
            String.Join(", ", names.Select(Function(n) n & " = excluded." & n)) & " WHERE excluded.Modified > [" & table & "].Modified"
        rows.MoveFirst()
        Do While Not rows.EOF
            Dim values As New List(Of Object)
            For i As Integer = 0 To rows.Fields.Count - 1
                values.Add(rows.Fields(i).Value)
            Next
            execute(sql, values.ToArray())
            rows.MoveNext()
        Loop
    End Sub

    Private Function command(ByVal sql As String, ByVal values As Object()) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = mConn
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each value As Object In values
            cmd.Parameters.Append(cmd.CreateParameter("", , , , value))
        Next
        Return cmd
    End Function

    ''' <summary>The rows of a select, disconnected as RDS hands them to the client.</summary>
    Private Function query(ByVal sql As String, ByVal ParamArray values As Object()) As ADODB.Recordset
        Dim rs As ADODB.Recordset = command(sql, values).Execute()
        rs.ActiveConnection = Nothing
        Return rs
    End Function

    Private Sub execute(ByVal sql As String, ByVal ParamArray values As Object())
        command(sql, values).Execute()
    End Sub
#End Region

End Class
