Namespace BExControls
''' <summary>
''' Combo box whose entries are selected by key: the bound ValueMember where one is set, else the
''' entry's text.
''' </summary>
Public Class BExBCDataBoundComboBox
    Inherits ComboBox

    ''' <summary>True while SelectedKey's setter changes the selection.</summary>
    Protected mSettingText As Boolean = False

    Public Sub New()
        ' Its own binding context lets a bound list fill before the box has a parent, and keeps the
        ' selection when the box is placed into one.
        BindingContext = New BindingContext
    End Sub

    Private Function KeyOf(ByVal iItem As Object) As String
        If ValueMember <> "" Then Return CStr(FilterItemOnProperty(iItem, ValueMember))
        Return GetItemText(iItem)
    End Function

    ''' <summary>
    ''' The selected entry's key, "" with nothing selected. Setting selects the entry with that key,
    ''' none for "" or an unknown key.
    ''' </summary>
    Public Property SelectedKey() As String
        Get
            If SelectedIndex < 0 Then Return ""
            Return KeyOf(SelectedItem)
        End Get
        Set(ByVal Value As String)
            Dim lIndex As Integer = -1
            For i As Integer = 0 To Items.Count - 1
                If Value <> "" AndAlso KeyOf(Items(i)) = Value Then
                    lIndex = i
                    Exit For
                End If
            Next
            mSettingText = True
            Try
                SelectedIndex = lIndex
                ' A bound list moves back to its current row on the first -1; the second one holds.
                If lIndex = -1 Then SelectedIndex = -1
            Finally
                mSettingText = False
            End Try
        End Set
    End Property
End Class

Public Class BExBCDTS
    ''' <summary>
    ''' Value help entries: a position, a key and the caption shown for it.
    ''' </summary>
    Public Class F4VALUEKEYCAPTIONDataTable
        Inherits DataTable

        Public ReadOnly POSITIONColumn As DataColumn
        Public ReadOnly VALUEKEYColumn As DataColumn
        Public ReadOnly CAPTIONColumn As DataColumn

        Public Sub New()
            MyBase.New("F4VALUEKEYCAPTION")
            POSITIONColumn = Columns.Add("POSITION", GetType(Integer))
            VALUEKEYColumn = Columns.Add("VALUEKEY", GetType(String))
            CAPTIONColumn = Columns.Add("CAPTION", GetType(String))
        End Sub

        Public Sub AddF4VALUEKEYCAPTIONRow(ByVal iPosition As Integer, ByVal iValueKey As String, ByVal iCaption As String)
            Rows.Add(iPosition, iValueKey, iCaption)
        End Sub
    End Class
End Class
End Namespace
