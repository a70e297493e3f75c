' Binds a list-only, data-bound combo box to one XPath location, storing the selected item's key
' rather than its displayed text. The setter methods store the path, root and namespace manager.
' XPathRetrieveValue reads the location and assigns it to SelectedKey, while the change handlers
' and XPathCommitValue write SelectedKey back. Writes happen only once both a root and a non-empty
' path are stored, and the inherited mSettingText flag suppresses the selection-change write while
' it is set.
Option Strict On
Imports System.Windows.Forms
Imports System.Xml

Namespace BExControls.BExBCXPath
    Public Class BExBCXPathBoundDropDownBox2
        Inherits BExBCDataBoundComboBox
        Implements IBExBCXPathBoundControl

        Protected oRootNode As XmlElement
        Protected oNSMGR As XmlNamespaceManager
        Protected oXPATH As String = ""

        Sub New()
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
        ''' Only stores the values; nothing is read or written until a retrieval, a change event or
        ''' XPathCommitValue.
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
        ''' Keeps the stored path and swaps only the root and namespace manager; the value is loaded
        ''' only when iRetrieving is true.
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
        ''' Writes the key, not Text, so the document holds the key while the box shows the item's
        ''' text; unlike the selection handler, this one does not check mSettingText.
        ''' </summary>
        Protected Sub OnEvent_TextChanged(ByVal iSender As System.Object, ByVal e As System.EventArgs) Handles Me.TextChanged
            'automatic update of the XML document
            If Not oRootNode Is Nothing Then
                If oXPATH <> String.Empty Then
                    BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.SelectedKey)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles the base class's event; while the inherited mSettingText flag is true, a
        ''' selection change is not written to the document.
        ''' </summary>
        Protected Sub OnEvent_SelIndexChanged(ByVal iSender As System.Object, ByVal e As EventArgs) Handles MyBase.SelectedIndexChanged

            If mSettingText Then
                Exit Sub
            End If

            'automatic update of the XML document
            If Not oRootNode Is Nothing Then
                If oXPATH <> String.Empty Then
                    BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.SelectedKey)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Assigning SelectedKey can fire the change handlers, so a retrieved key is normally
        ''' written straight back; a DBNull result clears the key whatever iRegistryGet is.
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim oXPathValue As Object = BExXMLServices.BExXMLShared.GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH)
            If oXPathValue Is DBNull.Value Then
                If iRegistryGet Then
                    Me.SelectedKey = ""
                Else
                    Me.SelectedKey = ""
                End If
            Else
                ' CStr converts the returned Object to the string key assigned to SelectedKey.
                Me.SelectedKey = CStr(oXPathValue)

            End If
        End Sub

        ''' <summary>
        ''' Performs the same write as the handlers, for callers that need the key stored without
        ''' waiting for a change event.
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If Not oRootNode Is Nothing Then
                If oXPATH <> String.Empty Then
                    BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.SelectedKey)
                End If
            End If
        End Sub

    End Class
End Namespace
