Imports Microsoft.Win32

Namespace BExControls
''' <summary>
''' Values kept in the current user's registry, key Software\app, value key. RegMode NONE reads
''' and writes nothing. A control holds one of these for its registry settings.
''' </summary>
Public Class BExBCRegSetGet
    Public RegKeyAppKey As String = ""
    Public RegKeyValueKey As String = ""
    Public RegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.NONE
    Public InitReg As String = ""

    ''' <summary>
    ''' The value kept under app and key, or iDefault where none is kept.
    ''' </summary>
    Public Shared Function RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, ByVal iRegMode As BExControlsConst.EnumRegMode, ByVal iDefault As String) As String
        Dim lValue As Object = ReadValue(iRegKeyAppKey, iRegKeyValueKey, iRegMode)
        If lValue Is Nothing Then Return iDefault
        Return CStr(lValue)
    End Function

    Friend Shared Function ReadValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, ByVal iRegMode As BExControlsConst.EnumRegMode) As Object
        If iRegMode = BExControlsConst.EnumRegMode.NONE Then Return Nothing
        Using lKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\" & iRegKeyAppKey)
            If lKey Is Nothing Then Return Nothing
            Return lKey.GetValue(iRegKeyValueKey)
        End Using
    End Function

    Friend Shared Sub WriteValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, ByVal iRegMode As BExControlsConst.EnumRegMode, ByVal iValue As Object)
        If iRegMode = BExControlsConst.EnumRegMode.NONE Then Exit Sub
        Using lKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\" & iRegKeyAppKey)
            lKey.SetValue(iRegKeyValueKey, iValue)
        End Using
    End Sub

    ''' <summary>
    ''' The value kept; where none is, InitReg if that is not empty, else what the control shows.
    ''' </summary>
    Public Function GetValue(ByVal iShown As String) As String
        Return RegGetValue(RegKeyAppKey, RegKeyValueKey, RegMode, HelperFunctions.IIfString(InitReg = "", iShown, InitReg))
    End Function

    Public Sub SetValue(ByVal iValue As String)
        WriteValue(RegKeyAppKey, RegKeyValueKey, RegMode, iValue)
    End Sub
End Class
End Namespace
