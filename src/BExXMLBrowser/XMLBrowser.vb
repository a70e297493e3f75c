Imports com.sap.bi.et.common.BExXMLServices
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace BExXMLBrowser
Partial Public Class XMLBrowser

   Public Sub New()
      MyBase.New()
      ' This call is required by the Windows.Forms Form Designer.
      InitializeComponent()
   End Sub

   Public Sub SetXMLDoc(ByVal xdoc As BExXMLDoc)
      ' Shows the document by navigating to its local URL form.
      Navigate(xdoc.AsLocalURL)
   End Sub


End Class
End Namespace
