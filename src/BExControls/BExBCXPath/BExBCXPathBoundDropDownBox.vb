' Binds a list-only combo box to one XPath location in an XML document. The setter methods store
' the path, root element and namespace manager, and XPathRetrieveValue reads that location into
' the box. The TextChanged and SelectedIndexChanged handlers, and XPathCommitValue, write the
' box's text back. No write happens until both a root and a non-empty path are stored; until then,
' edits stay in the control.
Option Strict On
Imports System.Windows.Forms
Imports System.Xml

Namespace BExControls.BExBCXPath
    Public Class BExBCXPathBoundDropDownBox
        Inherits ComboBox
        Implements IBExBCXPathBoundControl, IBExBCHighlightControl

        Protected oRootNode As XmlElement
        Protected oNSMGR As XmlNamespaceManager
        Protected oXPATH As String = ""

        Sub New()
            ' DropDownList stops the user from typing, so the text changes only when an item is
            ' picked or when code assigns Text.
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub

        Public Shadows Property XPathRootNode() As XmlElement
            Get
                Return oRootNode
            End Get
            Set(ByVal Value As System.Xml.XmlElement)
                oRootNode = Value
            End Set
        End Property
        Public Property XPathNSMgr() As XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
            Get
                Return oNSMGR
            End Get
            Set(ByVal Value As System.Xml.XmlNamespaceManager)
                oNSMGR = Value
            End Set
        End Property
        Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
            Get
                Return oXPATH
            End Get
            Set(ByVal Value As String)
                oXPATH = Value
            End Set
        End Property

        Private mMyNode As XmlNode
        Public Sub SetXPathWithFullNode(ByVal lMyNOde As XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            mMyNode = lMyNOde
        End Sub

        ''' <summary>
        ''' Only stores the three values and reads or writes nothing, so the box keeps its current
        ''' text until a retrieval or an edit.
        ''' </summary>
        Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            XPathNSMgr = iNSMGR
            XPathRootNode = iRootNode
            XPath = iXPath
        End Sub

        Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, _
                                             ByVal iRootNode As XmlElement, _
                                             ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
            XPathSetXPath(iXPath, iRootNode, iNSMGR)
            XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' Replaces only the root and namespace manager and keeps the stored path, so the same
        ''' location can be pointed at another document; iRetrieving true loads the value at once.
        ''' </summary>
        Public Sub XPathSetXPathData(ByVal iRootNode As XmlElement, _
                                     ByVal iNSMGR As XmlNamespaceManager, _
                                     Optional ByVal iRetrieving As Boolean = False, _
                                     Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
            XPathRootNode = iRootNode
            XPathNSMgr = iNSMGR
            If iRetrieving Then
                XPathRetrieveValue()
            End If
        End Sub

        ''' <summary>
        ''' A selection change also changes the text, so this handler and the selection handler can
        ''' both write the same value; each write uses whatever root and path are stored at that
        ''' moment.
        ''' </summary>
        Protected Sub OnEvent_TextChanged(ByVal iSender As System.Object, ByVal e As System.EventArgs) Handles Me.TextChanged
            'automatic update of the XML document
            If Not oRootNode Is Nothing Then
                If oXPATH <> String.Empty Then
                    BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                End If
            End If
        End Sub

        Protected Sub OnEvent_SelIndexChanged(ByVal iSender As System.Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
            'automatic update of the XML document
            If Not oRootNode Is Nothing Then
                If oXPATH <> String.Empty Then
                    BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Loading a value changes the text or selection, which fires the handlers above and writes
        ''' the same value straight back to the document; a DBNull result clears the text.
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim oXPathValue As Object = BExXMLServices.BExXMLShared.GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH)
            If oXPathValue Is DBNull.Value Then
                Me.Text = ""
            Else
                ' A list-only box shows only its items, so a value that is not among them is added
                ' to a list of its own (a bound list belongs to its data source).
                If DataSource Is Nothing AndAlso FindStringExact(CStr(oXPathValue)) < 0 Then Items.Add(CStr(oXPathValue))
                Me.Text = CStr(oXPathValue)
            End If
        End Sub

        ''' <summary>
        ''' Writes the current text without waiting for an event, and does nothing until both a root
        ''' element and a non-empty path are stored.
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If Not oRootNode Is Nothing Then
                If oXPATH <> String.Empty Then
                    BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Created on the first HighLight call and kept, so every highlight of this box passes the
        ''' same identifier.
        ''' </summary>
        Private mGUID As String

        Sub HighLight(ByVal iHighLightMode As IBExBCHighlightControl.BExBCHighLightStyle) Implements IBExBCHighlightControl.Highlight
            If String.IsNullOrEmpty(mGUID) Then
                mGUID = BExGUID.GetGuid25
            End If
            BExBCHighLight.Highlight(Me, iHighLightMode, mGUID)
        End Sub
    End Class
End Namespace
