' Stand-in for the C1FlexGrid Classic grid control: the property accessors that
' FrmFarmsSynchronise calls by name (get_TextMatrix, set_TextMatrix, ...). VB hides the accessors of
' a property written in VB, so they are extension methods here, in the global namespace so that
' the form sees them without an Imports line.

Public Module C1FlexGridClassicAccessors

    <System.Runtime.CompilerServices.Extension()>
    Public Function get_TextMatrix(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal row As Integer, ByVal col As Integer) As String
        Return grid.TextMatrix(row, col)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub set_TextMatrix(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal row As Integer, ByVal col As Integer, ByVal value As String)
        grid.TextMatrix(row, col) = value
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub set_ColHidden(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal col As Integer, ByVal value As Boolean)
        grid.ColHidden(col) = value
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub set_ColDataType(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal col As Integer, ByVal value As Type)
        grid.ColDataType(col) = value
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub set_IsSubtotal(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal row As Integer, ByVal value As Boolean)
        grid.IsSubtotal(row) = value
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub set_RowOutlineLevel(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal row As Integer, ByVal value As Integer)
        grid.RowOutlineLevel(row) = value
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub set_Cell(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal setting As C1.Win.C1FlexGrid.Classic.CellPropertySettings, ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
        grid.Cell(setting, row, col) = value
    End Sub

End Module
