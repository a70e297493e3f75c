Imports com.sap.bi.et.common.BExXMLServices
Imports System.Xml
Namespace BExControls.BExBCXPath

#Region "TextBox"

    ''' <summary>
    ''' Text box that can bound to an xml node, can be linked with the registry
    ''' binds to a single value
    ''' </summary>
    ''' <remarks>An XPath defines the bound node, if it does not exist it is created
    ''' the path can be condition-based</remarks>
    Public Class BExBCXPathBoundTextBox
        Inherits BExBCTextBox
        Implements IBExBCXPathBoundControl

#Region "Members"
        Protected oRootNode As XmlElement
        Protected oNSMGR As XmlNamespaceManager
        Protected oXPATH As String = ""
        Private mMyNode As XmlNode
#End Region

#Region "Interface Implementations"
        Public Property XPathRootNode() As XmlElement
            Set(ByVal Value As XmlElement)
                oRootNode = Value
            End Set
            Get
                Return oRootNode
            End Get
        End Property


        Public Property XPathNSMgr() As XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
            Set(ByVal Value As XmlNamespaceManager)
                oNSMGR = Value
            End Set
            Get
                Return oNSMGR
            End Get
        End Property

        Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
            Set(ByVal Value As String)
                oXPATH = Value
            End Set
            Get
                Return oXPATH
            End Get
        End Property

        Public Sub SetXPathWithFullNode(ByVal lMyNOde As System.Xml.XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            mMyNode = lMyNOde
        End Sub

        ''' <summary>
        ''' sets the XPath and binds the control to the node on XPathCommitValue
        ''' </summary>
        ''' <param name="iXPath">XPath to the Element/Attribute</param>
        ''' <param name="iRootNode">Node to bind to</param>
        ''' <param name="iNSMGR">Namespace Manager</param>
        Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            ' These only assign fields. No value is read or written here; that happens on the next
            ' edit, on XPathCommitValue, or through XPathSetXPathRetrieving.
            XPathNSMgr = iNSMGR
            XPathRootNode = iRootNode
            XPath = iXPath
        End Sub

        ''' <summary>
        ''' sets the XPath and binds the control to the node on XPathCommitValue
        ''' </summary>
        ''' <param name="iXPath">XPath to the Element/Attribute</param>
        ''' <param name="iRootNode">Node to bind to</param>
        ''' <param name="iNSMGR">Namespace Manager</param>
        Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
            ' Binding comes first, so the read below resolves against the new root, path and
            ' namespace manager.
            XPathSetXPath(iXPath, iRootNode, iNSMGR)
            XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' sets the RootNode dan the NamespaceManager
        ''' </summary>
        ''' <param name="iRootNode">Node to bind to</param>
        ''' <param name="iNSMGR">Namespace Manager</param>
        Public Sub XPathSetXPathData(ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
            XPathRootNode = iRootNode
            XPathNSMgr = iNSMGR
            ' Only the root node and namespace manager are replaced. The XPath set earlier is
            ' kept, so one path can be reused against another document or element.
            If iRetrieving Then XPathRetrieveValue(iRegistryGet)
        End Sub

        ''' <summary>
        ''' sets the Value of the bound node
        ''' </summary>
        ''' <remarks>RootNode, NSMGR and XPath must be set</remarks>
        Protected Sub OnEvent_TextChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.TextChanged
            ' Writes on every edit. Nothing is written until both the root node and the XPath are
            ' set, so text typed or assigned before binding stays only in the control.
            If Not oRootNode Is Nothing AndAlso oXPATH <> String.Empty Then
                BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
            End If
        End Sub

        ''' <summary>
        ''' retrieves the Value of the bound node
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            ' DBNull marks that no value was found at the path. An empty string found at the path
            ' is still a value and is shown as such.
            Dim lMyValue As Object = BExXMLShared.GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH)
            If lMyValue Is DBNull.Value Then
                If iRegistryGet Then
                    ' The registry value is used only when the caller asks for it; otherwise a
                    ' missing node clears the text.
                    Me.RegGetValue()
                Else
                    ' Assigning Text raises TextChanged when the text actually changes. The
                    ' handler then writes the value straight back to the path, creating the node,
                    ' so a read can change the document.
                    Me.Text = ""
                End If

            Else
                ' CStr turns whatever non-DBNull value the lookup returns into the displayed text.
                Me.Text = CStr(lMyValue)
            End If
        End Sub

        ''' <summary>
        ''' sets the Value of the bound node, the node is created if it does not exist
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            ' TextChanged fires only when the text changes. This method writes the current text
            ' even when it already matches, for example to create a node that is still missing.
            If Not oRootNode Is Nothing AndAlso oXPATH <> String.Empty Then
                BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
            End If

        End Sub

#End Region

    End Class
#End Region

#Region "RadioButton"

    ''' <summary>
    ''' RadioButton that can bound to an xml node, can be linked with the registry 
    ''' binds to a single value
    ''' </summary>
    ''' <remarks>An XPath defines the bound node, if it does not exist it is created
    ''' the path can be condition-based</remarks>

    Public Class BExBCXPathBoundRadioButton
        Inherits BExBCRadioButton
        Implements IBExBCXPathBoundControl

#Region "Members"
        Protected oRootNode As XmlElement
        Protected oNSMGR As XmlNamespaceManager
        Protected oXPATH As String = ""
        Private mMyNode As XmlNode
#End Region

#Region "Interface Implementations"
        Public Property XPathRootNode() As XmlElement
            Set(ByVal Value As XmlElement)
                oRootNode = Value
            End Set
            Get
                Return oRootNode
            End Get
        End Property


        Public Property XPathNSMgr() As XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
            Set(ByVal Value As XmlNamespaceManager)
                oNSMGR = Value
            End Set
            Get
                Return oNSMGR
            End Get
        End Property

        Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
            Set(ByVal Value As String)
                oXPATH = Value
            End Set
            Get
                Return oXPATH
            End Get
        End Property

        Public Sub SetXPathWithFullNode(ByVal lMyNOde As System.Xml.XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            mMyNode = lMyNOde
        End Sub

        ''' <summary>
        ''' sets the XPath and binds the control to the node on XPathCommitValue
        ''' </summary>
        ''' <param name="iXPath">XPath to the Element/Attribute</param>
        ''' <param name="iRootNode">Node to bind to</param>
        ''' <param name="iNSMGR">Namespace Manager</param>
        Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            XPathNSMgr = iNSMGR
            XPathRootNode = iRootNode
            XPath = iXPath
        End Sub

        ''' <summary>
        ''' sets the XPath and binds the control to the node on XPathCommitValue
        ''' </summary>
        ''' <param name="iXPath">XPath to the Element/Attribute</param>
        ''' <param name="iRootNode">Node to bind to</param>
        ''' <param name="iNSMGR">Namespace Manager</param>
        Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
            XPathSetXPath(iXPath, iRootNode, iNSMGR)
            XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' sets the RootNode dan the NamespaceManager
        ''' </summary>
        ''' <param name="iRootNode">Node to bind to</param>
        ''' <param name="iNSMGR">Namespace Manager</param>
        Public Sub XPathSetXPathData(ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
            XPathRootNode = iRootNode
            XPathNSMgr = iNSMGR
            If iRetrieving Then XPathRetrieveValue(iRegistryGet)
        End Sub

        ''' <summary>
        ''' sets the Value of the bound node
        ''' </summary>
        ''' <remarks>RootNode, NSMGR and XPath must be set</remarks>
        Protected Sub OnEvent_CheckedChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.CheckedChanged
            If Not oRootNode Is Nothing AndAlso oXPATH <> String.Empty Then
                ' Checked is stored as "X" and unchecked as an empty string. Radio buttons in one
                ' container uncheck each other, so the unchecked button also writes its empty
                ' value.
                BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, HelperFunctions.IIfString(Me.Checked, "X", ""))
            End If
        End Sub


        ''' <summary>
        ''' retrieves the Value of the bound node
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim lMyValue As Object = BExXMLShared.GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH)
            ' Unlike the text box, a missing node without the registry fallback leaves Checked as
            ' it was rather than clearing it.
            If lMyValue Is DBNull.Value Then
                If iRegistryGet Then
                    Me.RegGetValue()
                End If

            Else
                ' The stored string goes through StringToBool, which is expected to read back the
                ' "X" written above. Setting Checked raises CheckedChanged when the state changes,
                ' which writes "X" or "" back to the node.
                Me.Checked = BExTypeConversions.StringToBool(CStr(lMyValue))
            End If
        End Sub

        ''' <summary>
        ''' sets the Value of the bound node, the node is created if it does not exist
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If Not oRootNode Is Nothing AndAlso oXPATH <> String.Empty Then
                ' Writes even when Checked has not changed since binding, which the event handler
                ' alone would not do.
                BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, HelperFunctions.IIfString(Me.Checked, "X", ""))
            End If
        End Sub

#End Region

    End Class
#End Region

#Region "CheckBox"

    ''' <summary>
    ''' CheckBox that can bound to an xml node
    ''' binds to a single value
    ''' </summary>
    ''' <remarks>An XPath defines the bound node, if it does not exist it is created
    ''' the path can be condition-based</remarks>
    Public Class BExBCXPathBoundCheckBox
        Inherits CheckBox
        Implements IBExBCXPathBoundControl

#Region "Members"
        Protected oRootNode As XmlElement
        Protected oNSMGR As XmlNamespaceManager
        Protected oXPATH As String = ""
        Private mMyNode As XmlNode
#End Region

#Region "Interface Implementations"
        Public Property XPathRootNode() As XmlElement
            Set(ByVal Value As XmlElement)
                oRootNode = Value
            End Set
            Get
                Return oRootNode
            End Get
        End Property

        Public Property XPathNSMgr() As XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
            Set(ByVal Value As XmlNamespaceManager)
                oNSMGR = Value
            End Set
            Get
                Return oNSMGR
            End Get
        End Property

        Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
            Set(ByVal Value As String)
                oXPATH = Value
            End Set
            Get
                Return oXPATH
            End Get
        End Property

        Public Sub SetXPathWithFullNode(ByVal lMyNOde As System.Xml.XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            mMyNode = lMyNOde
        End Sub

        Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            XPathNSMgr = iNSMGR
            XPathRootNode = iRootNode
            XPath = iXPath
        End Sub

        Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
            XPathSetXPath(iXPath, iRootNode, iNSMGR)
            XPathRetrieveValue()
        End Sub

        Public Sub XPathSetXPathData(ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
            XPathRootNode = iRootNode
            XPathNSMgr = iNSMGR
            If iRetrieving Then XPathRetrieveValue(iRegistryGet)
        End Sub

        ''' <summary>
        ''' sets the Value of the bound node, "X" when checked and "" when not
        ''' </summary>
        Protected Sub OnEvent_CheckedChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.CheckedChanged
            If Not oRootNode Is Nothing AndAlso oXPATH <> String.Empty Then
                BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, HelperFunctions.IIfString(Me.Checked, "X", ""))
            End If
        End Sub

        ''' <summary>
        ''' retrieves the Value of the bound node; a missing node leaves Checked as it was
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim lMyValue As Object = BExXMLShared.GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH)
            If Not lMyValue Is DBNull.Value Then
                Me.Checked = BExTypeConversions.StringToBool(CStr(lMyValue))
            End If
        End Sub

        ''' <summary>
        ''' sets the Value of the bound node, the node is created if it does not exist
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If Not oRootNode Is Nothing AndAlso oXPATH <> String.Empty Then
                BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, HelperFunctions.IIfString(Me.Checked, "X", ""))
            End If
        End Sub

#End Region

    End Class
#End Region
End Namespace
