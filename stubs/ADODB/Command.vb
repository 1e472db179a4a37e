' Stand-in for ADO (ADODB/ADOR/RDS) over SQLite: commands and their positional parameters.

Namespace ADODB
    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdUnknown
        ''' <summary>
        ''' Prepared is only stored here; ADO compiles the command on its first run when it is set.
        ''' </summary>
        Public Property Prepared As Boolean
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ' Values bind in order: those passed here (values or Fields) win over the Parameters collection.
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim values As IList = If(Parameters, Me.Parameters.List.Select(Function(p) ToDb(p.Value, p.Type)).ToList())
            Dim rs As New RecordsetClass
            RecordsAffected = rs.Query(ActiveConnection, CommandText, If(Options = -1, CommandType, Options), values)
            Return rs
        End Function
    End Class

    Public Class Parameter
        Public Property Name As String = ""
        Public Property Type As DataTypeEnum
        ''' <summary>
        ''' Direction is kept, but every value is bound as input; ADO writes output parameters back
        ''' into Value.
        ''' </summary>
        Public Property Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Inherits Collection(Of Parameter)

        Public Sub New()
            MyBase.New(Function(p) p.Name)
        End Sub

        ''' <summary>
        ''' Only Append is offered; ADO's Parameters collection also has Delete and Refresh.
        ''' </summary>
        Public Sub Append(ByVal [Object] As Object)
            List.Add([Object])
        End Sub
    End Class

    ''' <summary>ADO's collections: Count, and items by ordinal or by name ignoring case.</summary>
    Public MustInherit Class Collection(Of T As Class)
        Implements IEnumerable
        Friend ReadOnly List As New List(Of T)
        Private ReadOnly itemName As Func(Of T, String)

        Protected Sub New(ByVal itemName As Func(Of T, String))
            Me.itemName = itemName
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                Dim found = If(TypeOf Index Is String, List.Find(Function(x) String.Equals(itemName(x), CStr(Index), StringComparison.OrdinalIgnoreCase)),
                               If(CInt(Index) >= 0 AndAlso CInt(Index) < List.Count, List(CInt(Index)), Nothing))
                If found Is Nothing Then Throw New IndexOutOfRangeException(NotFound)
                Return found
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class
End Namespace
