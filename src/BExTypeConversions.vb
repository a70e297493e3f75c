Public Class BExTypeConversions

    ''' <summary>
    ''' "X", "true" and "1", in any case, are True; anything else is False.
    ''' </summary>
    Public Shared Function StringToBool(ByVal iValue As String) As Boolean
        Select Case UCase(iValue)
            Case "X", "TRUE", "1"
                Return True
        End Select
        Return False
    End Function

    Public Class ColorConversion
        ''' <summary>
        ''' "#RRGGBB" and colour names; what can't be read throws.
        ''' </summary>
        Public Shared Function ParseColor(ByVal iColor As String) As Color
            Return ColorTranslator.FromHtml(iColor)
        End Function
    End Class
End Class
