Public Class HelperFunctions
    Public Shared Function IIfString(ByVal iCondition As Boolean, ByVal iTrue As String, ByVal iFalse As String) As String
        If iCondition Then Return iTrue
        Return iFalse
    End Function
End Class

Public Class BExGUID
    ''' <summary>
    ''' A new unique id of 25 characters.
    ''' </summary>
    Public Shared Function GetGuid25() As String
        Return Guid.NewGuid.ToString("N").Substring(0, 25)
    End Function
End Class

Public Class BExFileServices
    ''' <summary>
    ''' The local path of a file: URI, or of a relative path against the application's base folder;
    ''' other text comes back unchanged. It never throws.
    ''' </summary>
    Public Shared Function ResolveBWURNSafe(ByVal iURN As String) As String
        Try
            Dim lUri As Uri = Nothing
            If Uri.TryCreate(iURN, UriKind.Absolute, lUri) Then
                If lUri.IsFile Then Return lUri.LocalPath
            ElseIf Not IO.Path.IsPathRooted(iURN) Then
                Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, iURN)
            End If
        Catch ex As Exception
            BExTrace.WriteException("$ Unable to resolve " & iURN, ex)
        End Try
        Return iURN
    End Function
End Class
