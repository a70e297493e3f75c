''' <summary>
''' Tracing onto System.Diagnostics.Trace, and the application's key for values kept in the
''' registry.
''' </summary>
Public Class BExTrace
    Private Shared mAPPPrefix As String

    ''' <summary>
    ''' The key under which the application keeps its values in the registry. The host program may
    ''' set it; by default it is the running program's product name.
    ''' </summary>
    Public Shared Property APPPrefix() As String
        Get
            If String.IsNullOrEmpty(mAPPPrefix) Then mAPPPrefix = Application.ProductName
            Return mAPPPrefix
        End Get
        Set(ByVal Value As String)
            mAPPPrefix = Value
        End Set
    End Property

    Public Shared Sub Write(ByVal iMessage As String)
        Trace.Write(iMessage)
    End Sub

    Public Shared Sub WriteLine(ByVal iMessage As String)
        Trace.WriteLine(iMessage)
    End Sub

    Public Shared Sub WriteLineADMIN(ByVal iMessage As String, ByVal iDetail As String)
        Trace.WriteLine(iMessage & iDetail, "ADMIN")
    End Sub

    Public Shared Sub WriteException(ByVal iMessage As String, ByVal iException As Exception, Optional ByVal iLevel As TraceLevel = TraceLevel.Warning)
        Trace.WriteLine(iMessage & " " & iException.ToString, iLevel.ToString)
    End Sub

    Public Shared Sub WriteExceptionADMIN(ByVal iMessage As String, ByVal iException As Exception)
        WriteException(iMessage, iException, TraceLevel.Error)
    End Sub
End Class
