' Stand-in for ADO (ADODB/ADOR/RDS) over SQLite: the recordset, a client-side snapshot of its rows
' that writes added and changed rows back with UpdateBatch.
' ADODB.Recordset and ADOR.Recordset are COM-style interfaces with one class behind both, so either
' can be made with New and each converts to the other.

Namespace ADODB
    <ComImport(), Guid("00000535-0000-0010-8000-00AA006D2EA4"), CoClass(GetType(RecordsetClass))>
    Public Interface Recordset
        Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
        Sub Close()
        ReadOnly Property State As ObjectStateEnum
        ReadOnly Property EOF As Boolean
        ReadOnly Property BOF As Boolean
        ReadOnly Property RecordCount As Integer
        ReadOnly Property Fields As Fields
        Sub MoveFirst()
        Sub MoveNext()
        Sub Requery()
        Sub AddNew()
        Sub UpdateBatch()
        Sub Find(ByVal Criteria As String, Optional ByVal SkipRecords As Integer = 0, Optional ByVal SearchDirection As SearchDirectionEnum = SearchDirectionEnum.adSearchForward, Optional ByVal Start As Object = Nothing)
        Property Filter As Object
        Property CursorLocation As CursorLocationEnum
        Property ActiveConnection As Object
        ReadOnly Property Source As String
    End Interface

    Friend Class Row
        Friend Values As Object()
        Friend Orig As Object()        ' values as read, kept from the first change on
        Friend Changed As Boolean()    ' Nothing while the row has no pending change
        Friend IsNew As Boolean
    End Class

    Public Class RecordsetClass
        Implements ADOR.Recordset

        Private ReadOnly mFields As New Fields
        Friend Rows As New List(Of Row)
        Private view As New List(Of Row)            ' the rows the Filter lets through
        Private ReadOnly pending As New List(Of Row)
        Private pos As Integer
        Private isOpen As Boolean
        Private conn As Connection
        Private src As String = ""
        Private opts As Integer = -1
        Private args As IList
        Private criteria As Object = 0
        Private baseObject As String = ""

        ''' <summary>
        ''' CursorType and LockType are ignored, so every recordset acts as the same modifiable
        ''' snapshot. ActiveConnection must be a Connection object, whereas ADO also accepts a
        ''' connection string there.
        ''' </summary>
        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1) Implements Recordset.Open
            Query(If(ActiveConnection, conn), If(Source, src), Options, Nothing)
        End Sub

        Public Sub Close() Implements Recordset.Close
            isOpen = False
            Rows.Clear()
            view.Clear()
            pending.Clear()
            mFields.List.Clear()
            criteria = 0
            pos = 0
        End Sub

        Public ReadOnly Property State As ObjectStateEnum Implements Recordset.State
            Get
                Return If(isOpen, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean Implements Recordset.EOF
            Get
                CheckOpen()
                Return pos >= view.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean Implements Recordset.BOF
            Get
                CheckOpen()
                Return pos < 0 OrElse view.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' This is always the number of rows the Filter lets through. ADO returns -1 when the
        ''' cursor cannot count its records, for example a forward-only server cursor.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer Implements Recordset.RecordCount
            Get
                CheckOpen()
                Return view.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields Implements Recordset.Fields
            Get
                Return mFields
            End Get
        End Property

        Public Sub MoveFirst() Implements Recordset.MoveFirst
            CheckOpen()
            pos = 0
        End Sub

        Public Sub MoveNext() Implements Recordset.MoveNext
            If EOF Then Throw New InvalidOperationException(NoRecord)
            pos += 1
        End Sub

        ' Runs Source again on ActiveConnection; pending changes are dropped, the Filter stays.
        Public Sub Requery() Implements Recordset.Requery
            CheckOpen()
            Dim keep = criteria
            Query(conn, src, opts, args)
            Filter = keep
        End Sub

        Public Sub AddNew() Implements Recordset.AddNew
            CheckOpen()
            Dim row As New Row With {.Values = Enumerable.Repeat(Of Object)(DBNull.Value, mFields.Count).ToArray(), .Changed = New Boolean(mFields.Count - 1) {}, .IsNew = True}
            Rows.Add(row)
            view.Add(row)
            pending.Add(row)
            pos = view.Count - 1
        End Sub

        ' Writes added rows as INSERT and changed rows as UPDATE (changed columns only) to the table or view
        ' the recordset was read from; a row is found by its original ID, or else by all its original values.
        Public Sub UpdateBatch() Implements Recordset.UpdateBatch
            ' A column named ID stands in for the key, whatever key the table really has. With no
            ' such column, every original value is used instead. ADO takes the key columns from
            ' the provider's metadata.
            If conn Is Nothing Then Throw New InvalidOperationException("Connection cannot be used to perform this operation. It is either closed or invalid in this context.")
            For Each row In pending.ToArray()
                Dim cols = Enumerable.Range(0, mFields.Count).Where(Function(i) row.Changed(i)).ToList()
                Dim values = cols.Select(Function(i) ToDb(row.Values(i), mFields.List(i).FType)).ToList()
                Dim sql As String
                If row.IsNew Then
                    sql = "INSERT INTO [" & baseObject & "] " & If(cols.Count = 0, "DEFAULT VALUES",
                          "(" & String.Join(", ", cols.Select(Function(i) "[" & mFields.List(i).Name & "]")) & ") VALUES (" & String.Join(", ", cols.Select(Function(i) "?")) & ")")
                Else
                    Dim keys = mFields.List.Where(Function(f) String.Equals(f.Name, "ID", StringComparison.OrdinalIgnoreCase)).ToList()
                    If keys.Count = 0 Then keys = mFields.List
                    sql = "UPDATE [" & baseObject & "] SET " & String.Join(", ", cols.Select(Function(i) "[" & mFields.List(i).Name & "] = ?")) & " WHERE " &
                          String.Join(" AND ", keys.Select(Function(f) "[" & f.Name & "]" & If(IsDBNull(row.Orig(f.Ordinal)), " IS NULL", " = ?")))
                    values.AddRange(keys.Where(Function(f) Not IsDBNull(row.Orig(f.Ordinal))).Select(Function(f) ToDb(row.Orig(f.Ordinal), f.FType)))
                End If
                conn.Exec(Nothing, sql, values)
                row.IsNew = False
                row.Orig = Nothing
                row.Changed = Nothing
                pending.Remove(row)
            Next
        End Sub

        ' Criteria "Field=value" (value plain, 'quoted' or #dated#); searches forward from the current
        ' row, after skipping SkipRecords; not found: EOF.
        Public Sub Find(ByVal Criteria As String, Optional ByVal SkipRecords As Integer = 0, Optional ByVal SearchDirection As SearchDirectionEnum = SearchDirectionEnum.adSearchForward, Optional ByVal Start As Object = Nothing) Implements Recordset.Find
            ' Only "=" is understood here, and SearchDirection and Start are ignored. ADO also
            ' accepts <, >, <=, >=, <> and LIKE, and can search backward or start from a bookmark.
            CheckOpen()
            Dim c = Criterion(Criteria)
            Dim i = Math.Max(pos + SkipRecords, 0)
            Do While i < view.Count AndAlso Not Matches(view(i).Values(c.Key), c.Value)
                i += 1
            Loop
            pos = i
        End Sub

        ' A criteria string "Field=value [AND Field=value ...]" shows only the matching rows; "" or 0 shows all.
        Public Property Filter As Object Implements Recordset.Filter
            Get
                Return criteria
            End Get
            Set(ByVal value As Object)
                ' Only criteria strings joined by AND are applied, and any other value shows all
                ' rows. ADO also accepts OR, FilterGroupEnum constants and arrays of bookmarks.
                CheckOpen()
                criteria = If(value, 0)
                Dim text = TryCast(value, String)
                Dim conds = If(String.IsNullOrEmpty(text), New String() {}, Regex.Split(text, "\s+AND\s+", RegexOptions.IgnoreCase)).Select(AddressOf Criterion).ToList()
                view = Rows.Where(Function(r) conds.All(Function(c) Matches(r.Values(c.Key), c.Value))).ToList()
                pos = 0
            End Set
        End Property

        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer Implements Recordset.CursorLocation

        ' Nothing disconnects (rows and pending changes stay); a Connection attaches again.
        Public Property ActiveConnection As Object Implements Recordset.ActiveConnection
            Get
                Return conn
            End Get
            Set(ByVal value As Object)
                conn = value
            End Set
        End Property

        Public ReadOnly Property Source As String Implements Recordset.Source
            Get
                Return src
            End Get
        End Property

        ' Runs source on c and loads its rows; returns the records affected.
        Friend Function Query(ByVal c As Connection, ByVal source As String, ByVal options As Integer, ByVal values As IList) As Integer
            If c Is Nothing Then Throw New InvalidOperationException("Connection cannot be used to perform this operation. It is either closed or invalid in this context.")
            Close()
            conn = c
            src = source
            opts = options
            args = values
            Return c.Run(Me, source, options, values)
        End Function

        Friend Sub Load(ByVal r As SqliteDataReader, ByVal sql As String)
            For i = 0 To r.FieldCount - 1
                Dim size As Integer
                Dim type = MapType(r.GetDataTypeName(i), size)
                mFields.List.Add(New Field(Me, i, r.GetName(i), type, size))
            Next
            While r.Read()
                Dim values(mFields.Count - 1) As Object
                For i = 0 To values.Length - 1
                    values(i) = ReadValue(r, i, mFields.List(i))
                Next
                Rows.Add(New Row With {.Values = values})
            End While
            For Each f In mFields.List.Where(Function(x) x.FType = DataTypeEnum.adEmpty)
                f.FType = DataTypeEnum.adVarWChar
            Next
            view = New List(Of Row)(Rows)
            baseObject = Regex.Match(sql, "\bFROM\s+(\[[^\]]+\]|[\w.]+)", RegexOptions.IgnoreCase).Groups(1).Value.Trim("["c, "]"c)
            isOpen = True
        End Sub

        Friend Function Current() As Row
            If BOF OrElse EOF Then Throw New InvalidOperationException(NoRecord)
            Return view(pos)
        End Function

        Friend Sub SetValue(ByVal ordinal As Integer, ByVal value As Object)
            Dim row = Current()
            If row.Changed Is Nothing Then
                row.Orig = DirectCast(row.Values.Clone(), Object())
                row.Changed = New Boolean(mFields.Count - 1) {}
                pending.Add(row)
            End If
            row.Values(ordinal) = If(value, DBNull.Value)
            row.Changed(ordinal) = True
        End Sub

        Private Function Criterion(ByVal text As String) As KeyValuePair(Of Integer, String)
            Dim m = Regex.Match(text, "^\s*\(?\s*\[?(.+?)\]?\s*=\s*(.*?)\s*\)?\s*$")
            Dim value = m.Groups(2).Value
            If value.Length > 1 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") Then value = value.Substring(1, value.Length - 2).Replace("''", "'")
            If value.Length > 1 AndAlso value.StartsWith("#") AndAlso value.EndsWith("#") Then value = value.Trim("#"c)
            Return New KeyValuePair(Of Integer, String)(mFields(m.Groups(1).Value).Ordinal, value)
        End Function

        Private Sub CheckOpen()
            If Not isOpen Then Throw New InvalidOperationException(Jet.Closed)
        End Sub
    End Class

    Public Class Fields
        Inherits Collection(Of Field)

        Public Sub New()
            MyBase.New(Function(f) f.Name)
        End Sub
    End Class

    Public Class Field
        Private ReadOnly owner As RecordsetClass
        Friend ReadOnly Ordinal As Integer
        Friend FType As DataTypeEnum
        Friend FSize As Integer

        Friend Sub New(ByVal owner As RecordsetClass, ByVal ordinal As Integer, ByVal name As String, ByVal type As DataTypeEnum, ByVal size As Integer)
            Me.owner = owner
            Me.Ordinal = ordinal
            Me.Name = name
            FType = type
            FSize = size
        End Sub

        Public ReadOnly Property Name As String

        Public ReadOnly Property Type As DataTypeEnum
            Get
                Return FType
            End Get
        End Property

        Public ReadOnly Property DefinedSize As Integer
            Get
                Return FSize
            End Get
        End Property

        ' The value in the current row; setting it marks the row changed for UpdateBatch.
        Public Property Value As Object
            Get
                Return owner.Current().Values(Ordinal)
            End Get
            Set(ByVal value As Object)
                ' The change stays pending until UpdateBatch, because this stub has no Update and
                ' moving to another row writes nothing. ADO in immediate mode writes an edited row
                ' on Update or when the cursor leaves it.
                owner.SetValue(Ordinal, value)
            End Set
        End Property
    End Class
End Namespace

Namespace ADOR
    <ComImport(), Guid("00000535-0000-0010-8000-00AA006D2EA5"), CoClass(GetType(ADODB.RecordsetClass))>
    Public Interface Recordset
        Inherits ADODB.Recordset
    End Interface
End Namespace
