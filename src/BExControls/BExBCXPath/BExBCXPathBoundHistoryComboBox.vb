' Binds an editable history combo box to one XPath location, with fallback and history saving
' inherited from its base class. The setter methods store the path, root and namespace manager.
' XPathRetrieveValue loads the document value, or calls the base class's RegGetValue when the
' location yields DBNull. The change handlers keep the document in step with the text, but only
' XPathCommitValue also calls RegSetValue and saves the value in the history, so those happen on
' an explicit commit and not on each edit.
Option Strict On
Imports System.Windows.Forms
Imports System.Xml

Namespace BExControls.BExBCXPath
    Public Class BExBCXPathBoundHistoryComboBox
        Inherits BExBCHistTextBox
        Implements IBExBCXPathBoundControl

        Protected oRootNode As XmlElement
        Protected oNSMGR As XmlNamespaceManager
        Protected oXPATH As String = ""

        Sub New()
            ' DropDown lets the user type any value, not only pick listed ones.
            DropDownStyle = ComboBoxStyle.DropDown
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
        ''' Each keystroke rewrites the document node with the partial text; the history and
        ''' RegSetValue are not touched here.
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
        ''' A DBNull result calls RegGetValue instead of clearing the box, so the base class
        ''' supplies the text; a loaded text that changes the box fires TextChanged, which writes it
        ''' into the document at the stored path.
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim oXPathValue As Object = BExXMLServices.BExXMLShared.GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH)
            If oXPathValue Is DBNull.Value Then
                RegGetValue()
            Else
                MyBase.Text = CStr(oXPathValue)
            End If
        End Sub

        ''' <summary>
        ''' Order: document first, then RegSetValue, then the history entry; all three are skipped
        ''' together when the root or the path is missing.
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If Not oRootNode Is Nothing Then
                If oXPATH <> String.Empty Then
                    BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, MyBase.Text)
                    RegSetValue()
                    HistorySaveCurrentValueInHistory()
                End If
            End If
        End Sub
    End Class
End Namespace
