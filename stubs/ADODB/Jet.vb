' Stand-in for ADO (ADODB/ADOR/RDS) over SQLite: Jet SQL to SQLite, and ADO types to and from SQLite values.

Namespace ADODB
    Friend Module Jet
        Private Const Literal As String = "('(?:[^']|'')*')"
        Private ReadOnly IsoFormats As String() = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd"}
        Friend Const NoRecord As String = "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record."
        Friend Const NotFound As String = "Item cannot be found in the collection corresponding to the requested name or ordinal."
        Friend Const Closed As String = "Operation is not allowed when the object is closed."

        ' Rewrites the Jet forms the callers use into SQLite; string literals are left as they are.
        Public Function Translate(ByVal sql As String) As String
            Const ic As RegexOptions = RegexOptions.IgnoreCase
            ' Only DateAdd with the 'd' interval is rewritten; Jet's other intervals, such as 'm'
            ' or 'yyyy', reach SQLite unchanged.
            sql = Regex.Replace(sql, "DateAdd\(\s*'d'\s*,\s*(-?\d+)\s*,\s*(.+?\)?)\s*\)", "datetime($2, '$1 days')", ic)
            ' Only an UPDATE that joins two tables with an INNER JOIN and gives each an AS alias
            ' is rewritten to SQLite's UPDATE ... FROM; Jet also accepts joined updates without
            ' aliases, and these go through as they are.
            Dim m = Regex.Match(sql, "^\s*UPDATE\s+(\S+)\s+AS\s+(\w+)\s+INNER\s+JOIN\s+(\S+)\s+AS\s+(\w+)\s+ON\s+(.+?)\s+SET\s+(.+?)(?:\s+WHERE\s+(.+?))?\s*;?\s*$", ic Or RegexOptions.Singleline)
            If m.Success Then
                Dim target = m.Groups(2).Value
                sql = "UPDATE " & m.Groups(1).Value & " AS " & target &
                      " SET " & Regex.Replace(m.Groups(6).Value, "(?<=^\s*|,\s*)" & target & "\.", "", ic) &
                      " FROM " & m.Groups(3).Value & " AS " & m.Groups(4).Value & " WHERE (" & m.Groups(5).Value & ")" &
                      If(m.Groups(7).Success, " AND (" & m.Groups(7).Value & ")", "")
            End If
            Dim parts = Regex.Split(sql, Literal)
            For i = 0 To parts.Length - 1 Step 2
                Dim p = Regex.Replace(parts(i), "\bDELETE\s+\*\s+FROM\b", "DELETE FROM", ic)
                ' Only month-first literals with a four-digit year, such as #1/15/2020#, are
                ' rewritten; Jet's #2020-01-15# form and two-digit years reach SQLite unchanged.
                p = Regex.Replace(p, "#(\d{1,2})[/.-](\d{1,2})[/.-](\d{4})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2}))?)?#",
                    Function(d) "'" & FormatDate(New Date(CInt(d.Groups(3).Value), CInt(d.Groups(1).Value), CInt(d.Groups(2).Value),
                        CInt(Val(d.Groups(4).Value)), CInt(Val(d.Groups(5).Value)), CInt(Val(d.Groups(6).Value)))) & "'")
                p = Regex.Replace(p, "\bTrue\b", "-1", ic)
                p = Regex.Replace(p, "\bFalse\b", "0", ic)
                parts(i) = Regex.Replace(p, "\bnow\s*\(\s*\)", "datetime('now', 'localtime')", ic)
            Next
            Return String.Concat(parts)
        End Function

        ' Number of ? placeholders outside string literals.
        Public Function CountParams(ByVal sql As String) As Integer
            Return Regex.Split(sql, Literal).Where(Function(p, i) i Mod 2 = 0).Sum(Function(p) p.Count(Function(c) c = "?"c))
        End Function

        ' Declared SQLite column type to ADO type and DefinedSize; adEmpty when there is none.
        Public Function MapType(ByVal declared As String, ByRef size As Integer) As DataTypeEnum
            Dim m = Regex.Match(If(declared, "").ToUpperInvariant(), "^\s*(\w*)\s*(?:\(\s*(\d+))?")
            Dim t = m.Groups(1).Value
            size = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 255)
            Select Case True
                Case t = "" : Return DataTypeEnum.adEmpty
                Case {"BIT", "YESNO", "BOOLEAN", "LOGICAL"}.Contains(t) : size = 2 : Return DataTypeEnum.adBoolean
                Case {"DATETIME", "DATE", "TIME", "TIMESTAMP"}.Contains(t) : size = 16 : Return DataTypeEnum.adDBTimeStamp
                Case {"CURRENCY", "MONEY"}.Contains(t) : size = 8 : Return DataTypeEnum.adCurrency
                Case {"MEMO", "LONGTEXT", "CLOB"}.Contains(t) : size = 536870910 : Return DataTypeEnum.adLongVarWChar
                Case t.Contains("INT") OrElse {"LONG", "COUNTER", "AUTOINCREMENT", "BYTE"}.Contains(t) : size = 4 : Return DataTypeEnum.adInteger
                Case {"REAL", "DOUBLE", "FLOAT", "SINGLE", "NUMERIC", "DECIMAL"}.Contains(t) : size = 8 : Return DataTypeEnum.adDouble
                Case Else : Return DataTypeEnum.adVarWChar
            End Select
        End Function

        ' Reads one value of a row without Mono.Data.Sqlite's own conversions (which fail on non-ISO dates and
        ' read REAL as Single); a column without a declared type takes its type from its first value.
        Public Function ReadValue(ByVal r As SqliteDataReader, ByVal i As Integer, ByVal f As Field) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            Dim first As Integer
            Select Case f.FType
                Case DataTypeEnum.adInteger, DataTypeEnum.adBoolean : first = 1
                Case DataTypeEnum.adDouble, DataTypeEnum.adCurrency : first = 2
                Case DataTypeEnum.adEmpty : first = 3
            End Select
            Dim raw As Object = Nothing
            For Each k In {first, 0, 1, 2}
                Try
                    Select Case k
                        Case 0 : raw = r.GetString(i)
                        Case 1 : raw = r.GetInt64(i)
                        Case 2 : raw = r.GetDouble(i)
                        Case Else : raw = r.GetValue(i)
                    End Select
                    Exit For
                Catch ex As InvalidCastException
                End Try
            Next
            If f.FType = DataTypeEnum.adEmpty Then
                f.FType = If(TypeOf raw Is Long, DataTypeEnum.adInteger, If(TypeOf raw Is Double, DataTypeEnum.adDouble, DataTypeEnum.adVarWChar))
                f.FSize = If(TypeOf raw Is Long, 4, If(TypeOf raw Is Double, 8, 255))
            End If
            Select Case f.FType
                Case DataTypeEnum.adDBTimeStamp : Return If(TypeOf raw Is String, ParseDate(raw), Date.FromOADate(CDbl(raw)))
                ' A whole number outside the 32-bit range is returned as a Long here, although
                ' ADO's adInteger is a 32-bit type.
                Case DataTypeEnum.adInteger : If TypeOf raw Is Long AndAlso CLng(raw) >= Integer.MinValue AndAlso CLng(raw) <= Integer.MaxValue Then Return CInt(raw)
                Case DataTypeEnum.adBoolean : If Not TypeOf raw Is String Then Return CBool(raw)
                Case DataTypeEnum.adDouble : If Not TypeOf raw Is String Then Return CDbl(raw)
                Case DataTypeEnum.adCurrency : If Not TypeOf raw Is String Then Return CDec(raw)
            End Select
            Return raw
        End Function

        ' A value as written to SQLite: dates as text, booleans as -1/0, for a column or parameter of type t.
        Public Function ToDb(ByVal v As Object, ByVal t As DataTypeEnum) As Object
            If TypeOf v Is Field Then Return ToDb(DirectCast(v, Field).Value, DirectCast(v, Field).FType)
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            If TypeOf v Is String AndAlso t = DataTypeEnum.adBoolean Then
                If String.Equals(CStr(v), "True", StringComparison.OrdinalIgnoreCase) Then Return -1L
                If String.Equals(CStr(v), "False", StringComparison.OrdinalIgnoreCase) Then Return 0L
            End If
            If TypeOf v Is String AndAlso (t = DataTypeEnum.adDBTimeStamp OrElse t = DataTypeEnum.adDate) Then v = ParseDate(v)
            If TypeOf v Is Date Then Return FormatDate(v)
            If TypeOf v Is Boolean Then Return If(v, -1L, 0L)
            If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return CDbl(v)
            Return v
        End Function

        Public Function FormatDate(ByVal d As Date) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ' Stored date text, ISO or the current culture's form, as a Date (left as text when it is neither).
        Public Function ParseDate(ByVal s As String) As Object
            Dim d As Date
            If Date.TryParseExact(s, IsoFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, d) OrElse Date.TryParse(s, d) Then Return d
            Return s
        End Function

        ' Jet's comparison for Find and Filter: numbers numerically, anything else as text ignoring case.
        Public Function Matches(ByVal v As Object, ByVal criterion As String) As Boolean
            If IsDBNull(v) Then Return False
            Dim a, b As Double
            Dim text = Convert.ToString(v, CultureInfo.InvariantCulture)
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, a) AndAlso
               Double.TryParse(criterion, NumberStyles.Float, CultureInfo.InvariantCulture, b) Then Return a = b
            Return String.Equals(text, criterion, StringComparison.OrdinalIgnoreCase)
        End Function
    End Module
End Namespace
