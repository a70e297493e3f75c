Namespace BExControls
''' <summary>
''' Combo box that keeps its text in the registry and, beside it, a history of the values entered,
''' newest first.
''' </summary>
Public Class BExBCHistTextBox
    Inherits ComboBox
    Implements IBExBCRegSetGet, IBExBCRestriction

    Public Enum EnumHistoryAutoFilter
        eHistAutoFilterNone
    End Enum
    Public Enum EnumHistoryRegistryMergeOrder
        eHistRegMergeOrderAtTop
    End Enum
    Public Enum EnumHistorySortOrder
        eHistSortNo
    End Enum

    Private Const cHISTORYSUFFIX As String = "_HISTORY"
    Private mReg As New BExBCRegSetGet
    Private mRestrictionMode As IBExBCRestriction.BExBCRestrictionMode = IBExBCRestriction.BExBCRestrictionMode.NONE

    Public Property BorderStyle() As System.Windows.Forms.BorderStyle
    Public Property Charlist() As String = ""
    ''' <summary>Zero keeps the entries for ever.</summary>
    Public Property HistoryAging() As TimeSpan
    Public Property HistoryAutoFilter() As EnumHistoryAutoFilter
    Public Property HistoryLength() As Integer = 15
    Public Property HistoryRegistryMergeOrder() As EnumHistoryRegistryMergeOrder
    Public Property HistorySortOrder() As EnumHistorySortOrder

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If Not BExBCTextBox.IsCharAllowed(e.KeyChar, mRestrictionMode, Charlist) Then e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub

    Public Property RestrictionMode() As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode
        Get
            Return mRestrictionMode
        End Get
        Set(ByVal Value As IBExBCRestriction.BExBCRestrictionMode)
            mRestrictionMode = Value
        End Set
    End Property

#Region "History"
    Private Function HistoryFromRegistry() As String()
        Dim lHistory As Object = BExBCRegSetGet.ReadValue(RegKeyAppKey, RegKeyValueKey & cHISTORYSUFFIX, RegMode)
        If TypeOf lHistory Is String() Then Return CType(lHistory, String())
        Return New String() {}
    End Function

    ''' <summary>
    ''' Puts the current text first in the kept history, without repeats and with at most
    ''' HistoryLength entries.
    ''' </summary>
    Public Sub HistorySaveCurrentValueInHistory()
        If Text = "" Then Exit Sub
        Dim lHistory As New ArrayList
        lHistory.Add(Text)
        For Each lEntry As String In HistoryFromRegistry()
            If Not lHistory.Contains(lEntry) AndAlso lHistory.Count < HistoryLength Then lHistory.Add(lEntry)
        Next
        BExBCRegSetGet.WriteValue(RegKeyAppKey, RegKeyValueKey & cHISTORYSUFFIX, RegMode, lHistory.ToArray(GetType(String)))
    End Sub

    ''' <summary>
    ''' Adds the kept entries that the list does not hold yet at the top of its items.
    ''' </summary>
    Public Sub HistoryMergeFromRegistry()
        Dim lHistory As String() = HistoryFromRegistry()
        For lIndex As Integer = lHistory.Length - 1 To 0 Step -1
            If Not Items.Contains(lHistory(lIndex)) Then Items.Insert(0, lHistory(lIndex))
        Next
        ' FillComboBoxValues, which calls this once the list is filled, has used the InitReg
        ' marker: it is never shown, and a later read with nothing kept leaves the text as it is.
        If Text = InitReg Then Text = ""
        InitReg = ""
    End Sub
#End Region

#Region "BExBCRegSetGet"
    Public Property InitReg() As String
        Get
            Return mReg.InitReg
        End Get
        Set(ByVal Value As String)
            mReg.InitReg = Value
        End Set
    End Property

    Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
        Dim lValue As String = mReg.GetValue(Text)
        ' Nothing kept gives the InitReg marker, which a list-only box would drop as no item of
        ' its list; the box stays editable until FillComboBoxValues sets its style.
        If lValue = InitReg AndAlso InitReg <> "" Then DropDownStyle = ComboBoxStyle.DropDown
        Text = lValue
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
        mReg.SetValue(Text)
    End Sub
#End Region
End Class
End Namespace
