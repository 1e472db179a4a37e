' Stand-in for ADO (ADODB/ADOR/RDS) over SQLite: the connection, with Jet's saved queries and nested transactions.

Namespace ADODB
    Public Class Connection
        Private db As SqliteConnection
        Private level As Integer

        Public Property ConnectionString As String = ""

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(db Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        ' Only Data Source= (the SQLite file) is used; Provider= and the rest are ignored.
        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Dim file = Regex.Match(Me.ConnectionString, "(?:^|;)\s*Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            db = New SqliteConnection("Data Source=" & file)
            db.Open()
            level = 0
        End Sub

        ' Closing the SQLite connection rolls back any open transaction.
        Public Sub Close()
            If db IsNot Nothing Then db.Close()
            db = Nothing
            level = 0
        End Sub

        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim rs As New RecordsetClass
            RecordsAffected = rs.Query(Me, CommandText, Options, Nothing)
            Return rs
        End Function

        ' Level 1 is a transaction, deeper levels are savepoints.
        Public Function BeginTrans() As Integer
            Exec(Nothing, If(level = 0, "BEGIN", "SAVEPOINT sp" & (level + 1)), Nothing)
            level += 1
            Return level
        End Function

        Public Sub CommitTrans()
            If level = 0 Then Throw New InvalidOperationException("No transaction is active.")
            Exec(Nothing, If(level = 1, "COMMIT", "RELEASE sp" & level), Nothing)
            level -= 1
        End Sub

        Public Sub RollbackTrans()
            If level = 0 Then Throw New InvalidOperationException("No transaction is active.")
            If level = 1 Then
                Exec(Nothing, "ROLLBACK", Nothing)
            Else
                Exec(Nothing, "ROLLBACK TO sp" & level, Nothing)
                Exec(Nothing, "RELEASE sp" & level, Nothing)
            End If
            level -= 1
        End Sub

        ' adSchemaColumns: one row per column of every table and view.
        Public Function OpenSchema(ByVal Schema As SchemaEnum, Optional ByVal Restrictions As Object = Nothing) As Recordset
            Dim rs As New RecordsetClass
            rs.Query(Me, "SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME, " &
                         "p.cid + 1 AS ORDINAL_POSITION, p.type AS DATA_TYPE FROM sqlite_master AS m, pragma_table_info(m.name) AS p " &
                         "WHERE m.type IN ('table', 'view') AND m.name NOT LIKE 'sqlite%' ORDER BY m.name, p.cid", CommandTypeEnum.adCmdText, Nothing)
            Dim f = rs.Fields("DATA_TYPE")
            f.FType = DataTypeEnum.adInteger
            For Each row In rs.Rows
                row.Values(f.Ordinal) = CInt(MapType(Convert.ToString(row.Values(f.Ordinal)), 0))
            Next
            Return rs
        End Function

        ' Runs a command text: a table, view or saved query by name, or SQL; rows (if any) go into rs.
        Friend Function Run(ByVal rs As RecordsetClass, ByVal text As String, ByVal options As Integer, ByVal args As IList) As Integer
            Return Exec(rs, Translate(Resolve(text, options)), args)
        End Function

        ' A bare name, [name], EXECUTE name, or a table/stored-procedure command type names a table or view
        ' (read whole) or a saved query (its SQL from zsysQueries).
        Private Function Resolve(ByVal text As String, ByVal options As Integer) As String
            Dim m = Regex.Match(text, "^\s*(?:EXECUTE\s+)?(?:\[([^\]]+)\]|(\w+))\s*;?\s*$", RegexOptions.IgnoreCase)
            If Not m.Success AndAlso options <> 2 AndAlso options <> 4 AndAlso options <> 512 Then Return text
            Dim name = If(m.Success, m.Groups(1).Value & m.Groups(2).Value, text.Trim(" "c, "["c, "]"c, ";"c))
            Const objects As String = "SELECT name FROM sqlite_master WHERE type IN ('table', 'view') AND name = ? COLLATE NOCASE"
            Dim found = Scalar(objects, name)
            If found IsNot Nothing Then Return "SELECT * FROM [" & CStr(found) & "]"
            If Scalar(objects, "zsysQueries") IsNot Nothing Then found = Scalar("SELECT SQL FROM zsysQueries WHERE Name = ? COLLATE NOCASE", name)
            If found Is Nothing Then Throw New InvalidOperationException("The Microsoft Jet database engine cannot find the input table or query '" & name & "'.")
            Return CStr(found)
        End Function

        Private Function Scalar(ByVal sql As String, ByVal arg As Object) As Object
            If db Is Nothing Then Throw New InvalidOperationException(Jet.Closed)
            Using cmd As New SqliteCommand(sql, db)
                cmd.Parameters.Add(New SqliteParameter() With {.Value = arg})
                Dim v = cmd.ExecuteScalar()
                Return If(IsDBNull(v), Nothing, v)
            End Using
        End Function

        ' Runs SQLite SQL with positional values: as many as it has ? (missing ones NULL, excess ones ignored).
        Friend Function Exec(ByVal rs As RecordsetClass, ByVal sql As String, ByVal args As IList) As Integer
            If db Is Nothing Then Throw New InvalidOperationException(Jet.Closed)
            Try
                Using cmd As New SqliteCommand(sql, db)
                    For i = 0 To CountParams(sql) - 1
                        cmd.Parameters.Add(New SqliteParameter() With {.Value = If(args IsNot Nothing AndAlso i < args.Count, ToDb(args(i), DataTypeEnum.adEmpty), DBNull.Value)})
                    Next
                    Using r = cmd.ExecuteReader()
                        If rs IsNot Nothing AndAlso r.FieldCount > 0 Then rs.Load(r, sql)
                        Return r.RecordsAffected
                    End Using
                End Using
            Catch ex As SqliteException
                Throw New InvalidOperationException(ex.Message & vbCrLf & "SQL: " & sql, ex)
            End Try
        End Function
    End Class
End Namespace
