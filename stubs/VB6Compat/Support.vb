' Replacement for the Support module of Microsoft.VisualBasic.Compatibility (VB6 namespace),
' which Mono does not have: Format hands on to Microsoft.VisualBasic.Strings.Format.
Public Module Support

    Public Function Format(ByVal Expression As Object, ByVal Style As String) As String
        Return Strings.Format(Expression, Style)
    End Function

End Module
