''' <summary>A grid of a form, with the row selection it keeps across a sort.</summary>
Public Class ClsGrid

    Public Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic

    ''' <summary>Selects the row whose column 0 holds the id.</summary>
    Public Sub ChooseRow(ByVal id As Integer)
        For row As Integer = 1 To Grid.Rows - 1
            If Val(Grid.TextMatrix(row, 0)) = id Then
                Grid.Row = row
                Exit Sub
            End If
        Next
    End Sub

End Class
