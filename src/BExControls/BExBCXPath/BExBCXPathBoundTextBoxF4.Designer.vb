Namespace BExControls.BExBCXPath
    Partial Class BExBCXPathBoundTextBoxF4
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents txtValue As BExBCTextBox
        Friend WithEvents btnMore As System.Windows.Forms.Button
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.txtValue = New BExBCTextBox
            Me.btnMore = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'txtValue
            '
            Me.txtValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtValue.Location = New System.Drawing.Point(0, 0)
            Me.txtValue.Name = "txtValue"
            Me.txtValue.Size = New System.Drawing.Size(203, 20)
            Me.txtValue.TabIndex = 0
            Me.txtValue.Text = ""
            '
            'btnMore
            '
            Me.btnMore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnMore.Location = New System.Drawing.Point(204, 0)
            Me.btnMore.Name = "btnMore"
            Me.btnMore.Size = New System.Drawing.Size(26, 20)
            Me.btnMore.TabIndex = 1
            Me.btnMore.Text = "..."
            '
            'BExBCXPathBoundF4TextBox
            '
            Me.Controls.Add(Me.btnMore)
            Me.Controls.Add(Me.txtValue)
            Me.Name = "BExBCXPathBoundF4TextBox"
            Me.Size = New System.Drawing.Size(230, 20)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
