Namespace BExControls
''' <summary>
''' Radio button whose Checked state is kept in the registry as "X" or "". Buttons of one container
''' with the same Group uncheck each other and leave the buttons of other groups alone.
''' </summary>
Public Class BExBCRadioButton
    Inherits RadioButton
    Implements IBExBCRegSetGet

    Private mReg As New BExBCRegSetGet
    Private mGroup As String = ""

    ''' <summary>
    ''' A grouped button leaves the container's automatic unchecking and unchecks only the buttons
    ''' of its own group.
    ''' </summary>
    Public Property Group() As String
        Get
            Return mGroup
        End Get
        Set(ByVal Value As String)
            mGroup = Value
            AutoCheck = (Value = "")
        End Set
    End Property

    ''' <summary>
    ''' A click checks a grouped button, whatever the base made of it.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        If Not AutoCheck Then Checked = True
    End Sub

    Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
        If Checked AndAlso mGroup <> "" AndAlso Parent IsNot Nothing Then
            For Each lControl As Control In Parent.Controls
                If lControl IsNot Me AndAlso TypeOf lControl Is BExBCRadioButton AndAlso CType(lControl, BExBCRadioButton).Group = mGroup Then
                    CType(lControl, BExBCRadioButton).Checked = False
                End If
            Next
        End If
        MyBase.OnCheckedChanged(e)
    End Sub

#Region "BExBCRegSetGet"
    Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
        Checked = BExTypeConversions.StringToBool(mReg.GetValue(HelperFunctions.IIfString(Checked, "X", "")))
    End Sub

    Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.INITREGMODE) Implements IBExBCRegSetGet.RegGetValue
        RegKeyAppKey = iRegKeyAppKey
        RegKeyValueKey = iRegKeyValueKey
        RegMode = iRegMode
        RegGetValue()
    End Sub

    Public Property RegKeyAppKey() As String Implements IBExBCRegSetGet.RegKeyAppKey
        Get
            Return mReg.RegKeyAppKey
        End Get
        Set(ByVal Value As String)
            mReg.RegKeyAppKey = Value
        End Set
    End Property

    Public Property RegKeyValueKey() As String Implements IBExBCRegSetGet.RegKeyValueKey
        Get
            Return mReg.RegKeyValueKey
        End Get
        Set(ByVal Value As String)
            mReg.RegKeyValueKey = Value
        End Set
    End Property

    Public Property RegMode() As BExControlsConst.EnumRegMode Implements IBExBCRegSetGet.RegMode
        Get
            Return mReg.RegMode
        End Get
        Set(ByVal Value As BExControlsConst.EnumRegMode)
            mReg.RegMode = Value
        End Set
    End Property

    Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
        mReg.SetValue(HelperFunctions.IIfString(Checked, "X", ""))
    End Sub
#End Region
End Class
End Namespace
