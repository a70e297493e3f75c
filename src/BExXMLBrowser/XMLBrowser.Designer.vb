Namespace BExXMLBrowser
Partial Public Class XMLBrowser : Inherits BExHTMLBrowser.BExHTMLBrowser1
   Private components As System.ComponentModel.IContainer

   ' Clean up any resources being used.
   Overloads Overrides Protected Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         If Not components Is Nothing Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   ''' <exclude/>
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.SuspendLayout()
      '
      ' XMLBrowser
      '
      Me.Name = "XMLBrowser"
      Me.Size = New System.Drawing.Size(288, 176)
      Me.ResumeLayout(False)

   End Sub

End Class
End Namespace
