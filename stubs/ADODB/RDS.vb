' Stand-in for ADO (ADODB/ADOR/RDS) over SQLite: RDS.DataSpace, which here makes the business object
' in this process (no COM, no HTTP).

Namespace RDS
    Public Class DataSpace
        Public Property InternetTimeout As Integer

        ' The public class whose ProgId or full name is progId: among the loaded assemblies, else in the
        ' assembly named by the first part of progId.
        Public Function CreateObject(ByVal ProgID As String, ByVal Connection As String) As Object
            Dim fits = Function(t As System.Type) t IsNot Nothing AndAlso t.IsClass AndAlso
                (t.FullName = ProgID OrElse TryCast(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)?.Value = ProgID)
            For Each a In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As System.Type() = {}
                Try
                    types = a.GetExportedTypes()
                Catch ex As Exception    ' dynamic assemblies have none to give
                End Try
                Dim found = types.FirstOrDefault(fits)
                If found IsNot Nothing Then Return Activator.CreateInstance(found)
            Next
            Dim named = System.Type.GetType(ProgID & ", " & ProgID.Split("."c)(0))
            If fits(named) Then Return Activator.CreateInstance(named)
            Throw New Exception("ActiveX component can't create object: '" & ProgID & "'.")
        End Function
    End Class
End Namespace
