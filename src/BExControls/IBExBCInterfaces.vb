Namespace BExControls
''' <summary>
''' Controls that filter the characters typed into them.
''' </summary>
Public Interface IBExBCRestriction
    Enum BExBCRestrictionMode
        NONE
        eUnRestricted
        Text
        Numeric
        eIntegerOnly
        ONLY_ENGLISHNUMBER_SIGN
    End Enum

    Property RestrictionMode() As BExBCRestrictionMode
End Interface

''' <summary>
''' Controls whose value is kept in the registry under an application key and a value key.
''' </summary>
Public Interface IBExBCRegSetGet
    Sub RegGetValue()
    Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.INITREGMODE)
    Property RegKeyAppKey() As String
    Property RegKeyValueKey() As String
    Property RegMode() As BExControlsConst.EnumRegMode
    Sub RegSetValue()
End Interface

Public Interface IBExBCValidateInput
    Function ValidateInput() As Boolean
End Interface

Public Interface IBExBCHighlightControl
    Enum BExBCHighLightStyle
        eNone
        eHighLight
    End Enum

    Sub Highlight(ByVal iHighLightMode As BExBCHighLightStyle)
End Interface

Public Class BExControlsConst
    Public Enum EnumRegMode
        NONE
        getAllways
        getIfDefaultNotSet
        eModeCharData
        UserMachine
        INITREGMODE = UserMachine
    End Enum
End Class

''' <summary>
''' Marks a control by its back colour and gives the colour it had back, remembered under an id.
''' </summary>
Public Class BExBCHighLight
    Private Shared mColors As New Hashtable

    Public Shared Sub Highlight(ByVal iControl As Control, ByVal iHighLightMode As IBExBCHighlightControl.BExBCHighLightStyle, ByVal iID As String)
        If iHighLightMode = IBExBCHighlightControl.BExBCHighLightStyle.eNone Then
            If mColors.ContainsKey(iID) Then
                iControl.BackColor = CType(mColors(iID), Color)
                mColors.Remove(iID)
            End If
        Else
            If Not mColors.ContainsKey(iID) Then mColors(iID) = iControl.BackColor
            iControl.BackColor = Color.Yellow
        End If
    End Sub
End Class
End Namespace
