' Renders a DataGrid column whose cell values are indices into an assigned ImageList, drawing the
' matching image at the top-left of each cell over a GhostWhite background. Paint reads the cell
' through GetColumnValueAtRow, treats DBNull as no image, and draws only when an image list is set
' and the index falls inside it. The grid's current row also gets a YellowGreen border. Editing
' keeps only an isEditing flag, which Commit and Abort clear before invalidating the column. Both
' the minimum and preferred heights are fixed at 14 pixels.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace BExControls
''' <exclude />
Public Class BExDataGridStyleImage : Inherits DataGridColumnStyle
    ''' <summary>
    ''' Set only through the write-only ImageList property; while it is Nothing, Paint fills cells
    ''' but draws no image.
    ''' </summary>
    Private mImageList As ImageList
    ''' <exclude />
    Public WriteOnly Property ImageList() As ImageList
        Set(ByVal Value As ImageList)
            mImageList = Value
        End Set
    End Property
    Private isEditing As Boolean
    Private mSize As Size

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        isEditing = False
        Me.Invalidate()
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, _
                                        ByVal rowNum As Integer) As Boolean
        ' Both paths return True, so committing never fails for this column; the repaint happens
        ' only when an edit was open.
        If Not isEditing Then Return True

        isEditing = False

        Invalidate()
        Return True
    End Function

    Protected Overrides Sub Edit(ByVal source As CurrencyManager, _
                                ByVal rowNum As Integer, _
                                ByVal bounds As Rectangle, _
                                ByVal [readOnly] As Boolean, _
                                ByVal instantText As String, _
                                ByVal cellIsVisible As Boolean)
        Dim Str As String
        Str = GetColumnValueAtRow(source, rowNum) & ""
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        Return 14
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, _
                                                    ByVal value As Object) As Integer
        Return 14
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, _
                                                  ByVal value As Object) As Size
        Return mSize
    End Function

    Protected Overrides Sub Paint(ByVal g As Graphics, _
                                  ByVal bounds As Rectangle, _
                                  ByVal source As CurrencyManager, _
                                  ByVal rowNum As Integer)
        ' Passes alignToRight as False, so both Paint overloads share one drawing path.
        Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, _
                                  ByVal bounds As Rectangle, _
                                  ByVal source As CurrencyManager, _
                                  ByVal rowNum As Integer, _
                                  ByVal alignToRight As Boolean)
        Dim lCellValue As Object
        Dim lImageIndex As Integer

        lCellValue = GetColumnValueAtRow(source, rowNum)
        lImageIndex = -1
        If lCellValue IsNot DBNull.Value Then
            ' Relies on implicit conversion; a cell value of 2 selects the third image, while
            ' DBNull leaves -1 and no image is drawn.
            lImageIndex = lCellValue
        End If
        Dim rect As Rectangle

        rect = bounds

        If DataGridTableStyle.DataGrid.CurrentRowIndex = rowNum Then
            g.FillRectangle(Brushes.GhostWhite, rect)

            ' DrawRectangle covers Width + 1 and Height + 1 pixels, so narrowing both by one keeps
            ' the YellowGreen border of the current row inside the cell bounds.
            rect.Width -= 1
            rect.Height -= 1

            If lImageIndex >= 0 Then
                If Not mImageList Is Nothing Then
                    If lImageIndex < mImageList.Images.Count Then
                        ' The image goes at the top-left of the full bounds, not the narrowed
                        ' rect, and is drawn before the border so the border stays on top.
                        g.DrawImage(mImageList.Images.Item(lImageIndex), bounds.X, bounds.Y)
                    End If
                End If
            End If

            g.DrawRectangle(Pens.YellowGreen, rect)
        Else
            g.FillRectangle(Brushes.GhostWhite, rect)
            rect.Offset(0, 2)
            rect.Height -= 2
            If lImageIndex >= 0 Then
                If Not mImageList Is Nothing Then
                    If lImageIndex < mImageList.Images.Count Then
                        g.DrawImage(mImageList.Images.Item(lImageIndex), bounds.X, bounds.Y)
                    End If
                End If
            End If
        End If

    End Sub
End Class
End Namespace
