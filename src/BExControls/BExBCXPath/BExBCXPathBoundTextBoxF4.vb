' Binds a composite text box with an F4 lookup button to one or several XPath locations in an XML
' document. The exposed Text reads and writes the inner txtValue box, and every change of that box
' commits, so retrieval, typing and a lookup result all end in XPathCommitValue. Without a
' definition node, the single stored path is used. With one set through SetXPathWithFullNode, its
' XPATH attribute, or its numbered XPATH1, XPATH2 and so on together with XPATHSEPARATOR, decide
' the locations: retrieval joins values with the separator that commit splits on. The Reg members,
' RestrictionMode and the highlight pass through to txtValue.
Option Strict On
Imports System.Windows.Forms
Imports System.Xml

Namespace BExControls.BExBCXPath
    Public Class BExBCXPathBoundTextBoxF4
        Implements IBExBCXPathBoundControl, IBExBCRestriction, IBExBCRegSetGet, IBExBCHighlightControl

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
        End Sub

        Protected oRootNode As XmlElement
        Protected oNSMGR As XmlNamespaceManager
        ''' <summary>
        ''' An empty path means unbound; in single-path mode, commit skips it and retrieval clears
        ''' the box.
        ''' </summary>
        Protected oXPATH As String = ""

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
        ''' <summary>
        ''' Setting the path commits the current text immediately, so the root and namespace manager
        ''' must already be in place, or the write is skipped (no root) or uses the previously
        ''' stored root.
        ''' </summary>
        Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
            Get
                Return oXPATH
            End Get
            Set(ByVal Value As String)
                oXPATH = Value
                XPathCommitValue()
            End Set
        End Property

        Private mMyNode As XmlNode
        ''' <summary>
        ''' Storing a definition node switches both retrieval and commit to its attributes and
        ''' immediately writes the current text through them; passing Nothing returns to the single
        ''' stored path.
        ''' </summary>
        Public Sub SetXPathWithFullNode(ByVal lMyNOde As XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            mMyNode = lMyNOde
            XPathCommitValue()
        End Sub

        ''' <summary>
        ''' The path is assigned last because its setter commits, so the write uses the new root and
        ''' namespace manager; the document's value at that path is overwritten with the current
        ''' text.
        ''' </summary>
        Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            XPathNSMgr = iNSMGR
            XPathRootNode = iRootNode
            XPath = iXPath
        End Sub

        Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, _
                                             ByVal iRootNode As XmlElement, _
                                             ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
            ' The path is set without the XPath setter's commit, so the document's value is read
            ' before the current text could overwrite it.
            XPathNSMgr = iNSMGR
            XPathRootNode = iRootNode
            oXPATH = iXPath
            XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' Unlike the path setter, changing the root and namespace manager here writes nothing;
        ''' with iRetrieving, the document value replaces the text, and that change then commits it
        ''' back.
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
        ''' Every change of the inner box, including text set by retrieval, by the F4 button or by
        ''' the Text property, is written to the document immediately.
        ''' </summary>
        Protected Sub OnEvent_TextChanged(ByVal iSender As System.Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged
            XPathCommitValue()
        End Sub

        ''' <summary>
        ''' Turns each matched node into text: an attribute gives its value, an element with child
        ''' nodes gives its InnerXml, and an element without children gives its value attribute (an
        ''' empty string when it is absent). Assigning Text fires txtValue.TextChanged, so the
        ''' loaded text is committed straight back. Any exception is caught and ignored, leaving the
        ''' text as the last completed step set it.
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Try
                If mMyNode Is Nothing Then
                    ' An empty stored path clears the box, while a path that matches nothing
                    ' leaves the current text unchanged.
                    If oXPATH = String.Empty Then
                        Me.txtValue.Text = ""
                        Exit Sub
                    End If
                    Dim txNod As XmlNode = oRootNode.SelectSingleNode(oXPATH, oNSMGR)
                    If txNod Is Nothing Then
                        Exit Sub
                    End If
                    Dim sVal As String = ""
                    If TypeOf (txNod) Is XmlAttribute Then
                        'attributes are set as "Text=..."
                        sVal = CType(txNod, XmlAttribute).Value
                    Else
                        If txNod.ChildNodes.Count > 0 Then
                            'elements with child nodes deliver their InnerXml
                            sVal = CType(txNod, XmlElement).InnerXml
                        Else
                            'otherwise the "value" attribute is used
                            sVal = CType(txNod, XmlElement).GetAttribute("value")
                        End If
                    End If
                    Text = sVal
                Else
                    'we use the node
                    Dim iXPathSep As String = Nothing
                    If Not mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR") Is Nothing Then
                        iXPathSep = mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR").Value
                    End If

                    ' A non-empty XPATHSEPARATOR selects multi-path mode; a missing or empty one
                    ' falls back to the node's single XPATH attribute.
                    If Not iXPathSep Is Nothing AndAlso iXPathSep <> String.Empty Then
                        'there are multiple XPATHs to be considered in one textbox
                        Dim oXPathsClean As New ArrayList
                        Dim oTextsClean As New ArrayList
                        Dim idxXPathTextMax As Integer = 0
                        ' Numbered attributes are read from XPATH1 upward, at most 100, and the
                        ' list ends at the first missing or empty one, so XPATH1, XPATH2 and
                        ' XPATH4 yield only the first two.
                        For i As Integer = 1 To 100
                            If mMyNode.Attributes.GetNamedItem("XPATH" & i.ToString) Is Nothing Then
                                Exit For
                            End If
                            Dim iXPath As String = mMyNode.Attributes.GetNamedItem( _
                              "XPATH" & i.ToString).Value
                            If iXPath = String.Empty Then
                                Exit For
                            End If
                            Dim iXPathType As String = Nothing
                            If Not mMyNode.Attributes.GetNamedItem( _
                             "XPATH" & i.ToString & "TYPE") Is Nothing Then
                                iXPathType = mMyNode.Attributes.GetNamedItem( _
                                 "XPATH" & i.ToString & "TYPE").Value
                            End If
                            ' READONLY paths contribute no text, which keeps the joined text
                            ' aligned with the writable paths that commit fills. Example:
                            ' XPATH1=a, XPATH2=b marked READONLY, XPATH3=c and separator ';', with
                            ' a holding 1 and c holding 3, give the text '1;3'.
                            If iXPathType Is Nothing OrElse iXPathType <> "READONLY" Then
                                Dim iText As String = ""
                                Dim txNod As XmlNode = oRootNode.SelectSingleNode(iXPath, oNSMGR)
                                ' A path that matches nothing still takes an empty slot, so later
                                ' values keep their positions.
                                If txNod Is Nothing Then
                                    idxXPathTextMax = i
                                    oTextsClean.Add("")
                                Else
                                    'get text
                                    If TypeOf (txNod) Is XmlAttribute Then
                                        'attributes are set as "Text=..."
                                        iText = CType(txNod, XmlAttribute).Value
                                    Else
                                        If txNod.ChildNodes.Count > 0 Then
                                            'elements with child nodes deliver their InnerXml
                                            iText = CType(txNod, XmlElement).InnerXml
                                        Else
                                            'otherwise the "value" attribute is used
                                            iText = CType(txNod, XmlElement).GetAttribute("value")
                                        End If
                                    End If
                                    idxXPathTextMax = i
                                    oTextsClean.Add(iText)
                                End If
                            End If
                            oXPathsClean.Add(iXPath)
                        Next

                        Dim iCombinedText As String = ""
                        ' Each value is followed by the separator, and one trailing separator is
                        ' then cut: the texts 'x' and '' give 'x;;', trimmed to 'x;'. With no
                        ' writable paths, the text is empty.
                        For i As Integer = 0 To oTextsClean.Count - 1
                            Dim iXPathValue As String = CStr(oTextsClean.Item(i))
                            iCombinedText &= iXPathValue & iXPathSep
                        Next
                        If iCombinedText.EndsWith(iXPathSep) Then
                            'remove the last separator
                            iCombinedText = iCombinedText.Substring(0, iCombinedText.Length - iXPathSep.Length)
                        End If
                        Text = iCombinedText
                    Else
                        'only one XPATH is considered here
                        If mMyNode.Attributes.GetNamedItem("XPATH") Is Nothing Then
                            Text = ""
                        Else
                            Dim iXPath As String = mMyNode.Attributes.GetNamedItem("XPATH").Value
                            If iXPath = String.Empty Then
                                Text = ""
                            Else
                                ' Here a missing node leaves the text unchanged, whereas a missing
                                ' or empty XPATH attribute clears it.
                                Dim txNod As XmlNode = oRootNode.SelectSingleNode(iXPath, oNSMGR)
                                If txNod Is Nothing Then
                                    Exit Sub
                                End If
                                Dim iText As String = ""
                                'get text
                                If TypeOf (txNod) Is XmlAttribute Then
                                    'attributes are set as "Text=..."
                                    iText = CType(txNod, XmlAttribute).Value
                                Else
                                    If txNod.ChildNodes.Count > 0 Then
                                        'elements with child nodes deliver their InnerXml
                                        iText = CType(txNod, XmlElement).InnerXml
                                    Else
                                        'otherwise the "value" attribute is used
                                        iText = CType(txNod, XmlElement).GetAttribute("value")
                                    End If
                                End If
                                Text = iText
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                'we do not use error processing yet (no RAISEwork)
            End Try
        End Sub


        ''' <summary>
        ''' Public so callers can force a write; it also runs from the XPath setter,
        ''' SetXPathWithFullNode and every txtValue change. Nothing is written without a root
        ''' element, and exceptions are caught and ignored, so a multi-path write that fails keeps
        ''' the paths already written.
        ''' </summary>
        Public Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            Try
                If mMyNode Is Nothing Then
                    If Not oRootNode Is Nothing Then
                        If oXPATH <> String.Empty Then
                            BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                        End If
                    End If
                Else
                    If Not oRootNode Is Nothing Then
                        Dim strVal As String = Me.Text
                        'we use the node
                        Dim strXPathSeparator As String = Nothing
                        If Not mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR") Is Nothing Then
                            ' The text is split on the whole attribute string, which retrieval
                            ' joins with.
                            strXPathSeparator = mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR").Value
                        End If
                        ' Splitting with StringSplitOptions.None keeps empty pieces, and they
                        ' still overwrite their paths: 'x;' writes 'x' to the first writable path
                        ' and an empty string to the second.
                        If Not mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR") Is Nothing AndAlso strXPathSeparator <> String.Empty Then
                            'we split the text accordingly and set all XPATH not READONLY
                            Dim sVal() As String = strVal.Split(New String() {strXPathSeparator}, StringSplitOptions.None)
                            Dim oXPathsClean As New ArrayList
                            Dim iXPathsCleanCount As Integer = 0
                            ' Collects the writable paths with the same numbering and READONLY
                            ' rules as retrieval, so piece n of the text goes to the n-th writable
                            ' path.
                            For i As Integer = 1 To 100
                                If mMyNode.Attributes.GetNamedItem("XPATH" & i.ToString) Is Nothing Then
                                    Exit For
                                End If
                                Dim iXPath As String = mMyNode.Attributes.GetNamedItem("XPATH" & i.ToString).Value
                                If iXPath = String.Empty Then
                                    Exit For
                                End If
                                Dim iXPathType As String = Nothing
                                If Not mMyNode.Attributes.GetNamedItem( _
                                 "XPATH" & i.ToString & "TYPE") Is Nothing Then
                                    iXPathType = mMyNode.Attributes.GetNamedItem( _
                                     "XPATH" & i.ToString & "TYPE").Value
                                End If
                                If iXPathType Is Nothing OrElse iXPathType <> "READONLY" Then
                                    iXPathsCleanCount += 1
                                    oXPathsClean.Add(iXPath)
                                End If
                            Next
                            'now we set the values
                            Dim iXPathValCount As Integer = 0
                            ' Only as many paths are written as there are both pieces and writable
                            ' paths: the text '1;2;3' with two writable paths ignores '3', and the
                            ' text '1' with two leaves the second path unchanged.
                            iXPathValCount = Math.Min(iXPathsCleanCount, sVal.Length)
                            For i As Integer = 0 To iXPathValCount - 1
                                Dim iXPath As String = CStr(oXPathsClean.Item(i))
                                Dim iVal As String = CStr(sVal.GetValue(i))
                                BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, iXPath, iVal)
                            Next
                        Else
                            'only one XPATH is to be used for this control
                            Dim iXPath As String = mMyNode.Attributes.GetNamedItem("XPATH").Value
                            If iXPath <> String.Empty Then
                                BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, iXPath, strVal)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                'we do not use error processing yet (no RAISEwork)
            End Try
        End Sub


        'EVENTS----------------------------
        Public Event StartF4(ByVal eSender As System.Object, _
                            ByVal txtView As System.Windows.Forms.TextBox)

        ''' <summary>
        ''' Without an F4DialogRequest delegate, the lookup is left to StartF4 handlers, which
        ''' receive the inner text box to fill in. With a delegate, its return value replaces the
        ''' text, which commits it to the document. Either way, RegSetValue on txtValue runs
        ''' afterwards, so it stores whatever the box holds once the handler or delegate has
        ''' returned.
        ''' </summary>
        Private Sub btnMore_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) Handles btnMore.Click
            If F4DialogRequest Is Nothing Then
                RaiseEvent StartF4(Me, txtValue)
            Else
                txtValue.Text = F4DialogRequest.Invoke(txtValue.Text, Me.ParentForm)
            End If
            txtValue.RegSetValue()
        End Sub

#Region "Individual F4 functions"

        ''' <summary>
        ''' When set, this delegate takes precedence over the StartF4 event; it receives the current
        ''' text and the parent form, and its result becomes the new text.
        ''' </summary>
        Public F4DialogRequest As com.sap.bi.et.common.F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService


#End Region
#Region "direct interface of F4BoundTextBoxControls"

        ''' <summary>
        ''' Overridden so that Text means the inner box's text; retrieval and commit both read and
        ''' write through here.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return txtValue.Text
            End Get
            Set(ByVal Value As String)
                txtValue.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' The button handler assigns txtValue.Text directly, so a read-only box can still change
        ''' through the F4 button.
        ''' </summary>
        Public Property [ReadOnly]() As Boolean
            Get
                Return txtValue.ReadOnly
            End Get
            Set(ByVal Value As Boolean)
                txtValue.ReadOnly = Value
            End Set
        End Property

        Public Property MaxLength() As Integer
            Get
                Return txtValue.MaxLength
            End Get
            Set(ByVal Value As Integer)
                txtValue.MaxLength = Value
            End Set
        End Property

#End Region
#Region "BExBCRestriction"
        Public Property RestrictionMode() As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode
            Get
                Return txtValue.RestrictionMode
            End Get
            Set(ByVal Value As IBExBCRestriction.BExBCRestrictionMode)
                txtValue.RestrictionMode = Value
            End Set
        End Property
#End Region
#Region "BExBCRegSetGet"

        ''' <summary>
        ''' If loading changes the inner text, the TextChanged handler also writes that value into
        ''' the bound document.
        ''' </summary>
        Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
            txtValue.RegGetValue()
        End Sub

        Public Sub RegGetValue(ByVal iRegKeyAppKey As String, _
                                        ByVal iRegKeyValueKey As String, _
                                        Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.UserMachine _
            ) Implements IBExBCRegSetGet.RegGetValue
            txtValue.RegGetValue(iRegKeyAppKey, iRegKeyValueKey, iRegMode)
        End Sub

        Public Property RegKeyAppKey() As String Implements IBExBCRegSetGet.RegKeyAppKey
            Get
                Return txtValue.RegKeyAppKey
            End Get
            Set(ByVal Value As String)
                txtValue.RegKeyAppKey = Value
            End Set
        End Property

        Public Property RegKeyValueKey() As String Implements IBExBCRegSetGet.RegKeyValueKey
            Get
                Return txtValue.RegKeyValueKey
            End Get
            Set(ByVal Value As String)
                txtValue.RegKeyValueKey = Value
            End Set
        End Property

        Public Property RegMode() As BExControlsConst.EnumRegMode Implements IBExBCRegSetGet.RegMode
            Get
                Return txtValue.RegMode
            End Get
            Set(ByVal Value As BExControlsConst.EnumRegMode)
                txtValue.RegMode = Value
            End Set
        End Property

        Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
            txtValue.RegSetValue()
        End Sub
#End Region

        ''' <summary>
        ''' Made on the first HighLight call and kept, so each highlight of this control passes the
        ''' same identifier.
        ''' </summary>
        Private mGUID As String

        Sub HighLight(ByVal iHighLightMode As IBExBCHighlightControl.BExBCHighLightStyle) Implements IBExBCHighlightControl.Highlight
            If String.IsNullOrEmpty(mGUID) Then
                mGUID = BExGUID.GetGuid25
            End If
            ' The highlight is applied to the inner txtValue box, not to the whole composite
            ' control.
            BExBCHighLight.Highlight(txtValue, iHighLightMode, mGUID)
        End Sub
    End Class
End Namespace
