Namespace BExControls
''' <summary>
''' Text column that filters what is typed into the cell by its RestrictionMode, by the same rule as
''' BExBCTextBox.
''' </summary>
Public Class BExDataGridStyleBCTextBox : Inherits DataGridTextBoxColumn
    ''' <summary>
    ''' The default NONE lets every character through; only a mode set by the column's owner filters
    ''' the cell.
    ''' </summary>
    Private mRestrictionMode As IBExBCRestriction.BExBCRestrictionMode = IBExBCRestriction.BExBCRestrictionMode.NONE

    Public Sub New()
        MyBase.New()
        ' TextBox is the edit box the column shows in the cell, so its key presses are the ones
        ' typed into the cell.
        AddHandler TextBox.KeyPress, AddressOf OnCellKeyPress
    End Sub

    Public Property RestrictionMode() As IBExBCRestriction.BExBCRestrictionMode
        Get
            Return mRestrictionMode
        End Get
        Set(ByVal Value As IBExBCRestriction.BExBCRestrictionMode)
            mRestrictionMode = Value
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Return TextBox.MaxLength
        End Get
        Set(ByVal Value As Integer)
            ' The limit goes to the shared edit box, so it holds in every row of this column.
            TextBox.MaxLength = Value
        End Set
    End Property

    Private Sub OnCellKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' An empty Charlist is passed, so only the RestrictionMode applies to grid cells.
        If Not BExBCTextBox.IsCharAllowed(e.KeyChar, mRestrictionMode, "") Then e.Handled = True
    End Sub
End Class

''' <exclude />
Public Class BExDataGridStyleBCIntBox : Inherits BExDataGridStyleBCTextBox
End Class

''' <summary>
''' Text column with value help: F4 in the cell, or SetFocus, runs F4DialogRequest on the cell's
''' text and puts its answer into the cell.
''' </summary>
Public Class BExDataGridStyleF4Help : Inherits BExDataGridStyleBCTextBox
    Implements BExColumnGrid.IFocusCell

    ''' <summary>
    ''' Receives the cell's current text and the owning form and returns the new value. While it is
    ''' Nothing, F4 and SetFocus do nothing.
    ''' </summary>
    Public F4DialogRequest As F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService
    ''' <summary>The cell's data column.</summary>
    Public Property Column() As DataColumn
    ''' <summary>
    ''' Edit records the cell being edited here, so SetFocus knows which row to write. Before the
    ''' first Edit, SetFocus returns at once.
    ''' </summary>
    Private mSource As CurrencyManager
    Private mRowNum As Integer

    Public Sub New()
        MyBase.New()
        AddHandler TextBox.KeyDown, AddressOf OnCellKeyDown
    End Sub

    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        mSource = source
        mRowNum = rowNum
        MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)
    End Sub

    Private Sub OnCellKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' F4 pressed in the cell's edit box opens the value help.
        If e.KeyCode = Keys.F4 Then SetFocus()
    End Sub

    Public Sub SetFocus() Implements BExColumnGrid.IFocusCell.SetFocus
        If F4DialogRequest Is Nothing OrElse mSource Is Nothing Then Exit Sub
        Dim lValue As String = TextBox.Text
        ' The edit box shows NullText for an empty cell, and that caption must not reach the
        ' dialog as if it were a value.
        If lValue = NullText Then lValue = ""
        ' The dialog's return value replaces the text, even when it comes back unchanged.
        lValue = F4DialogRequest.Invoke(lValue, TextBox.FindForm)
        TextBox.Text = lValue
        ' The value is written to the row at once as well as shown, so it is stored without
        ' waiting for the grid to commit the edit.
        SetColumnValueAtRow(mSource, mRowNum, lValue)
    End Sub
End Class

''' <summary>
''' Editable combo box column: the cell is edited through ComboBox, placed over it. The cell holds
''' the entry's key where the combo is bound to keys and captions, else its text.
''' </summary>
Public Class BExDataGridStyleComboBox : Inherits DataGridColumnStyle
    Implements BExColumnGrid.IFocusCell

    ''' <summary>
    ''' One combo serves every row. Edit moves it over the cell being edited, and WithEvents lets
    ''' mComboBox_Changed handle its events.
    ''' </summary>
    Private WithEvents mComboBox As New BExBCDataBoundComboBox
    ''' <summary>
    ''' Set only by a change the user makes; Commit writes the cell only when it is true.
    ''' </summary>
    Private isEditing As Boolean
    ''' <summary>
    ''' True while Edit loads the cell's value, so the change events this raises are not taken as
    ''' user edits.
    ''' </summary>
    Private mUpdating As Boolean

    Public Sub New()
        mComboBox.Visible = False
        mComboBox.DropDownStyle = ComboBoxStyle.DropDown
    End Sub

    Public ReadOnly Property ComboBox() As BExBCDataBoundComboBox
        Get
            Return mComboBox
        End Get
    End Property

    Private ReadOnly Property IsKeyed() As Boolean
        Get
            Return mComboBox.ValueMember <> ""
        End Get
    End Property

    Private Function DisplayText(ByVal iValue As Object) As String
        ' Appending "" turns Nothing into "", giving a string to compare with the keys.
        Dim lValue As String = iValue & ""
        If IsKeyed Then
            For Each lItem As Object In mComboBox.Items
                ' Each item is read as a DataRowView. Example: a cell holding key "R" paints the
                ' caption of the item whose ValueMember field is "R"; a key with no item paints as
                ' "R" itself.
                If CStr(CType(lItem, DataRowView)(mComboBox.ValueMember)) = lValue Then Return mComboBox.GetItemText(lItem)
            Next
        End If
        Return lValue
    End Function

    Private Sub mComboBox_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles mComboBox.SelectedIndexChanged, mComboBox.TextChanged
        If mUpdating Then Exit Sub
        isEditing = True
        ' Tells the grid the cell has changed, so the grid calls Commit when the user leaves the
        ' cell.
        ColumnStartedEditing(mComboBox)
    End Sub

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        isEditing = False
        mComboBox.Visible = False
        ' The combo's changes are dropped, and the repaint shows the value still held in the row.
        Invalidate()
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        mComboBox.Visible = False
        ' A cell that was only entered and left keeps its stored value, even when the combo could
        ' not show it, such as a key missing from the list.
        If Not isEditing Then Return True
        isEditing = False
        If IsKeyed Then
            ' With nothing selected, SelectedKey is "", so "" is written.
            SetColumnValueAtRow(dataSource, rowNum, mComboBox.SelectedKey)
        Else
            SetColumnValueAtRow(dataSource, rowNum, mComboBox.Text)
        End If
        Invalidate()
        Return True
    End Function

    Protected Overrides Sub ConcedeFocus()
        mComboBox.Visible = False
    End Sub

    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        Dim lValue As String = GetColumnValueAtRow(source, rowNum) & ""
        ' The combo is placed into the grid's own controls, so its bounds, given in grid
        ' coordinates, put it over the cell.
        If mComboBox.Parent IsNot DataGridTableStyle.DataGrid Then DataGridTableStyle.DataGrid.Controls.Add(mComboBox)
        mUpdating = True
        If IsKeyed Then
            ' An empty or unknown key leaves no entry selected.
            mComboBox.SelectedKey = lValue
        Else
            mComboBox.Text = lValue
        End If
        mUpdating = False
        mComboBox.Bounds = bounds
        mComboBox.Enabled = Not [readOnly]
        ' A cell scrolled out of view gets no visible combo, although its value is loaded.
        mComboBox.Visible = cellIsVisible
    End Sub

    ''' <summary>
    ''' The combo box takes the focus and drops its list down.
    ''' </summary>
    Public Sub SetFocus() Implements BExColumnGrid.IFocusCell.SetFocus
        mComboBox.Visible = True
        mComboBox.Focus()
        ' Dropping the list down at once lets the user choose without another click.
        mComboBox.DroppedDown = True
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        ' The rows of this column are at least as tall as the combo, so it fits over a cell.
        Return mComboBox.PreferredHeight
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return mComboBox.PreferredHeight
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As Size
        Return New Size(Width, mComboBox.PreferredHeight)
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        ' This overload and the next pass to the full overload with the window's own colours, so
        ' there is one place that paints.
        Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        Paint(g, bounds, source, rowNum, SystemBrushes.Window, SystemBrushes.WindowText, alignToRight)
    End Sub

    ''' <summary>
    ''' Shows the caption of the entry with the cell's key, or the cell's text.
    ''' </summary>
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        ' DisplayText puts the caption in place of a stored key, so a keyed cell shows its caption
        ' while it is not being edited.
        g.DrawString(DisplayText(GetColumnValueAtRow(source, rowNum)), DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.op_Implicit(bounds))
    End Sub
End Class

''' <summary>
''' List-only combo box column.
''' </summary>
Public Class BExDataGridStyleDropDown : Inherits BExDataGridStyleComboBox
    Public Sub New()
        MyBase.New()
        ' The user can only pick list entries here. In the unkeyed case, the text that Commit
        ' stores is the chosen entry's text.
        ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub
End Class
End Namespace
