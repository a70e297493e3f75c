Namespace BExControls
''' <summary>
''' Text box that filters what is typed by its RestrictionMode and Charlist, and keeps its text in
''' the registry.
''' </summary>
Public Class BExBCTextBox
    Inherits TextBox
    Implements IBExBCRestriction, IBExBCRegSetGet

    ''' <summary>
    ''' NONE is not matched by any Case in IsCharAllowed, so a new box accepts every character its
    ''' Charlist allows until another mode is set.
    ''' </summary>
    Private mRestrictionMode As IBExBCRestriction.BExBCRestrictionMode = IBExBCRestriction.BExBCRestrictionMode.NONE
    ''' <summary>
    ''' An empty Charlist turns the list check off, so only the RestrictionMode filters.
    ''' </summary>
    Private mCharlist As String = ""
    ''' <summary>
    ''' Holds the registry keys, RegMode and InitReg; every registry member of this box reads or
    ''' writes through it.
    ''' </summary>
    Private mReg As New BExBCRegSetGet

    ''' <summary>
    ''' Control keys always pass. A Charlist that is not empty lists the only characters accepted.
    ''' Numeric and eIntegerOnly take digits only, ONLY_ENGLISHNUMBER_SIGN printable ASCII only.
    ''' </summary>
    Public Shared Function IsCharAllowed(ByVal iChar As Char, ByVal iMode As IBExBCRestriction.BExBCRestrictionMode, ByVal iCharlist As String) As Boolean
        ' Control characters such as Backspace pass before any other check, so editing keys still
        ' work when the Charlist holds only digits.
        If Char.IsControl(iChar) Then Return True
        ' The Charlist is checked before the mode, and a character must pass both: with Charlist
        ' "0123456789." and Numeric, "." passes the list but fails the digit test, so it is
        ' refused.
        If Not String.IsNullOrEmpty(iCharlist) AndAlso iCharlist.IndexOf(iChar) < 0 Then Return False
        Select Case iMode
            Case IBExBCRestriction.BExBCRestrictionMode.Numeric, IBExBCRestriction.BExBCRestrictionMode.eIntegerOnly
                Return iChar >= "0"c AndAlso iChar <= "9"c
            Case IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN
                ' Space through tilde is the printable ASCII range, so a letter such as "é" is
                ' refused in this mode.
                Return iChar >= " "c AndAlso iChar <= "~"c
        End Select
        ' Text, eUnRestricted and NONE accept whatever the Charlist check let through.
        Return True
    End Function

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' Marking the key press handled before the base runs keeps the TextBox from inserting the
        ' refused character.
        If Not IsCharAllowed(e.KeyChar, mRestrictionMode, mCharlist) Then e.Handled = True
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

    Public Property Charlist() As String
        Get
            Return mCharlist
        End Get
        Set(ByVal Value As String)
            mCharlist = Value
        End Set
    End Property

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
        ' With a value kept, the text becomes that value; with none, it becomes InitReg where that
        ' is set, and otherwise stays as it is.
        Text = mReg.GetValue(Text)
    End Sub

    ''' <summary>
    ''' The keys and the mode must be set before the read. The default mode, INITREGMODE, equals
    ''' UserMachine rather than NONE, so a call without a mode does read.
    ''' </summary>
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
        ' Writes nothing when RegMode is NONE.
        mReg.SetValue(Text)
    End Sub
#End Region
End Class
End Namespace
