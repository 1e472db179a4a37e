' Stand-in for Microsoft.VisualBasic.Compatibility (the VB6 compatibility library), which cannot be
' had here: only the two members that FrmSynchronise and FrmLicense call.
Namespace Microsoft.VisualBasic.Compatibility

    Public Module VB6

        ''' <summary>The same font with bold set or cleared.</summary>
        Public Function FontChangeBold(ByVal currentFont As Font, ByVal bold As Boolean) As Font
            If bold Then
                Return New Font(currentFont, currentFont.Style Or FontStyle.Bold)
            End If
            Return New Font(currentFont, currentFont.Style And Not FontStyle.Bold)
        End Function

        ''' <summary>Hands on to Microsoft.VisualBasic's Format.</summary>
        Public Function Format(ByVal expression As Object, Optional ByVal style As String = "") As String
            Return Strings.Format(expression, style)
        End Function

    End Module

End Namespace
