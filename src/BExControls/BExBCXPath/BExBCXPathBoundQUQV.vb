' A user control that lets the user pick either a query view, or a query together with an info
' cube. It binds that choice through XPath to parameter nodes under one element of an XML command
' document. XPathSetXPath or XPathSetXPathRetrieving store the root element, namespace manager and
' path. XPathRetrieveValue then loads the document into the radio buttons and text boxes, with
' mRetrieving raised so the change handlers do not write back. Afterwards, each valid edit calls
' XPathCommitValue, which rewrites the parameter nodes and saves the text boxes through their
' registry methods. The F4 buttons either invoke a delegate service or raise an event so the host
' can fill the boxes.
Imports System.Xml
Imports com.sap.bi.et.common.BExXMLServices
Imports com.sap.bi.et.common.BExCommon
Imports com.sap.bi.et.common.F4Service
Imports com.sap.bi.et.common.BExCommunication
Imports com.sap.bi.et.common.BExControls
Imports BExControlsConst = com.sap.bi.et.common.BExControls.BExControlsConst

Namespace BExControls.BExBCXPath
Public Class BExBCXPathBoundQUQV

    Inherits System.Windows.Forms.UserControl
    Implements Global.IBExBCXPathBoundControl, BExControls.IBExBCRegSetGet, BExControls.IBExBCValidateInput

    Private Const cCHOICEVALUE As String = "/@value"
    Private Const cQUERYVALUE As String = "/bi:param[@name='QUERY']/@value"
    Private Const cINFOCUBEVALUE As String = "/bi:param[@name='INFOCUBE']/@value"
    Private Const cQUERYVIEWVALUE As String = "/bi:param[@name='QUERY_VIEW']/@value"

    ''' <summary>
    ''' The restriction modes are set after InitializeComponent, because the text boxes exist only
    ''' once it has run.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Configure restrictions

        Me.txtCubeName.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN
        Me.txtQueryName.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN
        Me.txtViewName.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN

    End Sub
    ''' <summary>
    ''' Reapplies the same restriction modes the constructor sets.
    ''' </summary>
    Public Sub Init(ByVal iNode As System.Xml.XmlNode)
        Me.txtCubeName.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN
        Me.txtQueryName.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN
        Me.txtViewName.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN
    End Sub
    ''' <summary>
    ''' Runs whenever rbtView changes state, checked or unchecked. rbtQuery_CheckedChanged never
    ''' commits, so a change of mode reaches the XML only through the validation and commit at the
    ''' end of this handler.
    ''' </summary>
    Private Sub rbtView_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbtView.CheckedChanged

        If rbtView.Checked = True Then
            Me.txtViewName.Enabled = True
            Me.txtViewName.BackColor = Color.White
            ' An empty required box is shown in the Info color to mark missing input. The same
            ' rule is kept by the TextChanged handlers.
            If Me.txtViewName.Text Is Nothing OrElse Me.txtViewName.Text = "" Then
                Me.txtViewName.BackColor = SystemColors.Info
            End If

            Me.txtQueryName.Enabled = False
            Me.txtQueryName.BackColor = Color.Gray
            Me.txtCubeName.Enabled = False
            Me.txtCubeName.BackColor = Color.Gray

            Me.txtViewName.Focus()

        End If


        ' ValidateInput still runs while retrieving and may move focus. Only the commit is skipped
        ' then.
        If Me.ValidateInput = True Then
            If Not mRetrieving Then Me.XPathCommitValue()
        End If

    End Sub
    Private Sub rbtQuery_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbtQuery.CheckedChanged
        If rbtQuery.Checked = True Then
            Me.txtViewName.Enabled = False
            Me.txtViewName.BackColor = Color.Gray

            Me.txtQueryName.Enabled = True
            Me.txtQueryName.BackColor = Color.White
            If Me.txtQueryName.Text Is Nothing OrElse Me.txtQueryName.Text = "" Then
                Me.txtQueryName.BackColor = SystemColors.Info
            End If


            ' The cube box is enabled but never tinted as missing, although ValidateInput still
            ' rejects an empty cube in query mode.
            Me.txtCubeName.Enabled = True
            Me.txtCubeName.BackColor = Color.White

            Me.txtQueryName.Focus()

        End If


    End Sub
    Private Sub txtViewName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtViewName.TextChanged
        If Me.txtViewName.Text Is Nothing OrElse Me.txtViewName.Text = "" Then
            Me.txtViewName.BackColor = SystemColors.Info
        Else
            Me.txtViewName.BackColor = Color.White
        End If

        ' The nested If skips both validation (which moves focus) and the commit during a
        ' retrieve. Otherwise each keystroke in a valid state rewrites the XML immediately.
        If Not mRetrieving Then If Me.ValidateInput = True Then Me.XPathCommitValue()

    End Sub
    Private Sub txtQueryName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtQueryName.TextChanged

        If Me.txtQueryName.Text Is Nothing OrElse Me.txtQueryName.Text = "" Then
            Me.txtQueryName.BackColor = SystemColors.Info
        Else
            Me.txtQueryName.BackColor = Color.White

        End If

        If Not mRetrieving Then If Me.ValidateInput = True Then Me.XPathCommitValue()

    End Sub
    Private Sub txtCubeName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCubeName.TextChanged

        ' The cube name has no tinting rule; it only triggers validation and commit.
        If Not mRetrieving Then If Me.ValidateInput = True Then Me.XPathCommitValue()

    End Sub
    ''' <summary>
    ''' Switches to query mode first. With no delegate service assigned, the host receives the two
    ''' text boxes through StartF4QU and fills them itself. Otherwise the service gets the current
    ''' query and cube, and its array result is copied back: element 0 is the query, element 1 the
    ''' cube.
    ''' </summary>
    Private Sub btnOpenBWQuery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenBWQuery.Click

        Me.rbtQuery.Checked = True

        'Open Object Chooser
        Dim oRef As Object()

        If Me.F4DialogRequestQU Is Nothing Then
            RaiseEvent StartF4QU(Me, Me.txtQueryName, Me.txtCubeName)
        Else
            oRef = Me.F4DialogRequestQU.Invoke(New Object() {Me.txtQueryName.Text, Me.txtCubeName.Text}, Me.ParentForm)
        End If

        ' In the event path oRef stays Nothing, so nothing is copied here. Assigning the boxes
        ' raises TextChanged, which validates and commits.
        If oRef IsNot Nothing AndAlso TypeOf oRef Is Array AndAlso oRef.Length >= 2 Then
            Me.txtQueryName.Text = CStr(oRef(0))
            Me.txtCubeName.Text = CStr(oRef(1))
        End If

    End Sub
    Public Event StartF4QV(ByVal eSender As Object, ByVal txtView As TextBox)
    Public Event StartF4QU(ByVal eSender As Object, ByVal txtQuery As TextBox, ByVal txtCube As TextBox)

    ''' <summary>
    ''' Switches to view mode and clears the view box to a single space before asking for a new
    ''' view.
    ''' </summary>
    Private Sub btnOpenBWView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenBWView.Click
        Me.rbtView.Checked = True

        'Open Object Chooser
        ' The field is set to a single space, so the dialog or event receives " " rather than the
        ' previous view name.
        Me.txtViewName.Text = " "

        If Me.F4DialogRequestQV Is Nothing Then
            RaiseEvent StartF4QV(Me, Me.txtViewName)
        Else
            ' The service result replaces the view name directly, which raises TextChanged and
            ' commits if the input validates.
            Me.txtViewName.Text = Me.F4DialogRequestQV.Invoke(Me.txtViewName.Text, Me.ParentForm)
        End If

        ' Persists the view name whether it came from the service or was set by an event handler.
        Me.txtViewName.RegSetValue()

    End Sub
#Region "      F4ServiceInterfaces"

    ''' <summary>
    ''' When these delegates are Nothing, the F4 buttons raise StartF4QV or StartF4QU instead.
    ''' </summary>
    Public F4DialogRequestQV As IF_F4StandardInterfaces.F4DialogReturnValueService
    Public F4DialogRequestQU As IF_F4StandardInterfaces.F4DialogReturnValuesService

#End Region
    ''' <summary>
    ''' Loads each text box from its own registry key.
    ''' </summary>
    Private Sub SetValues()
        Me.txtQueryName.RegGetValue()
        Me.txtCubeName.RegGetValue()
        Me.txtViewName.RegGetValue()
    End Sub
    ''' <summary>
    ''' The mode must have its required fields. Example: in query mode with query "Q1" and an empty
    ''' cube, focus moves to the cube box and False is returned. The first test is untrimmed, but
    ''' the query tests trim, so a query of " " is rejected in query mode. In view mode, a view name
    ''' of " " passes.
    ''' </summary>
    Public Function ValidateInput() As Boolean Implements BExControls.IBExBCValidateInput.ValidateInput

        If Me.txtViewName.Text = String.Empty And Me.txtQueryName.Text = String.Empty Then
            If Me.rbtQuery.Checked Then Me.txtQueryName.Focus() Else Me.txtViewName.Focus()
            Return False
        End If

        If Me.rbtQuery.Checked And Me.txtQueryName.Text.Trim = "" Then Me.txtQueryName.Focus() : Return False
        If Me.rbtQuery.Checked And Me.txtQueryName.Text.Trim <> "" AndAlso Me.txtCubeName.Text = "" Then Me.txtCubeName.Focus() : Return False

        If Me.rbtView.Checked And Me.txtViewName.Text = "" Then Me.txtViewName.Focus() : Return False
        Return True

    End Function


    Public Property XPathRootNode() As System.Xml.XmlElement
        Get
            Return Me.oRootNode
        End Get
        Set(ByVal Value As System.Xml.XmlElement)
            Me.oRootNode = Value
        End Set
    End Property

    ''' <summary>
    ''' The namespace manager used to resolve the "bi:" prefix in every path this control builds.
    ''' </summary>
    Public Property XPathNSMgr() As XmlNamespaceManager Implements Global.IBExBCXPathBoundControl.XPathNSMgr
        Get
            Return Me.oNSMGR
        End Get
        Set(ByVal Value As XmlNamespaceManager)
            Me.oNSMGR = Value
        End Set
    End Property

    Public Property XPath() As String Implements Global.IBExBCXPathBoundControl.XPath
        Get
            Return Me.oXPATH
        End Get
        Set(ByVal Value As String)
            Me.oXPATH = Value
        End Set
    End Property

    Public Sub SetXPathWithFullNode(ByVal lMyNOde As XmlNode) Implements Global.IBExBCXPathBoundControl.SetXPathWithFullNode
        Me.mMyNode = lMyNOde
    End Sub

    ''' <summary>
    ''' Only stores the binding; it neither reads nor writes the document.
    ''' </summary>
    Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements Global.IBExBCXPathBoundControl.XPathSetXPath
        Me.XPathNSMgr = iNSMGR
        Me.XPathRootNode = iRootNode
        Me.XPath = iXPath
    End Sub

    ''' <summary>Sets the XPath expression and data for the Control and retrieves the data from the Querystring</summary>
    '''<param name="iXPath">XPath statement for the control</param>
    '''<param name="iRootNode">Command Node for restriction data</param>
    ''' <param name="iNSMGR">Manager of Namespaces</param>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements Global.IBExBCXPathBoundControl.XPathSetXPathRetrieving


        ' The binding must be stored before XPathRetrieveValue, because that method reads
        ' oRootNode, oNSMGR and oXPATH.
        Me.XPathSetXPath(iXPath, iRootNode, iNSMGR)
        Me.XPathRetrieveValue()
    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Sets the command node which is the source of all data</summary>
    '''<param name="iRootNode">Command Node for restriction data</param>
    ''' <param name="iNSMGR">Manager of Namespaces</param>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub XPathSetXPathData(ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements Global.IBExBCXPathBoundControl.XPathSetXPathData

        'iRegistryGet: No interface for this control-> only defaults
        Me.XPathRootNode = iRootNode
        Me.XPathNSMgr = iNSMGR
        ' Without iRetrieving the controls keep their current values. iRegistryGet is not
        ' consulted.
        If iRetrieving Then Me.XPathRetrieveValue()

    End Sub

    ''' <summary>
    ''' Commits with no validation step. XPathCommitValue itself still returns early while
    ''' retrieving.
    ''' </summary>
    Protected Sub OnEvent_TextChanged(ByVal iSender As System.Object, ByVal e As EventArgs)
        Me.XPathCommitValue()
    End Sub


    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Retrieves the XPathValue</summary>
    ''' <remarks>Works on the Command Node</remarks>
    ''' -------------------------------------------------------------------------------------------------
    Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements Global.IBExBCXPathBoundControl.XPathRetrieveValue
        ' Reads from the command node. A query view takes priority: if a QUERY_VIEW parameter
        ' exists, view mode is chosen whatever QUERY holds.
        Dim oTempValue As Object

        ' While this flag is set, the text and radio assignments below raise change events that do
        ' not write back to the XML.
        Me.mRetrieving = True

        oTempValue = BExXMLShared.GetXPATHValueOrDBNULL(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cQUERYVIEWVALUE)
        If oTempValue Is System.DBNull.Value Then
            ' Query?

            oTempValue = BExXMLShared.GetXPATHValueOrDBNULL(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cQUERYVALUE)
            If oTempValue Is System.DBNull.Value Then
                ' Nothing
                Me.rbtView.Checked = True
            Else

                Me.rbtQuery.Checked = True
                Me.rbtView.Checked = False
                Me.txtQueryName.Text = CStr(oTempValue)
                ' The cube is cleared first, so a missing INFOCUBE parameter does not leave the
                ' previous cube name in place.
                Me.txtCubeName.Text = ""
                ' Read Infocube
                oTempValue = BExXMLShared.GetXPATHValueOrDBNULL(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cINFOCUBEVALUE)
                If oTempValue IsNot System.DBNull.Value Then
                    Me.txtCubeName.Text = CStr(oTempValue)
                End If
            End If
        Else
            Me.rbtView.Checked = True
            Me.rbtQuery.Checked = False
            Me.txtViewName.Text = CStr(oTempValue)
        End If


        ' call event manually
        Me.rbtQuery_CheckedChanged(Nothing, Nothing)
        ' Both handlers are called directly, because setting Checked to its current value raises
        ' no event, and colors and enabled states must still be refreshed. The view handler runs
        ' last, so its layout applies when view mode is checked.
        Me.rbtView_CheckedChanged(Nothing, Nothing)


        Me.mRetrieving = False
    End Sub
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Writes the XPathValue</summary>
    ''' <remarks>Works on the Command Node</remarks>
    ''' -------------------------------------------------------------------------------------------------
    Private Sub XPathCommitValue() Implements Global.IBExBCXPathBoundControl.XPathCommitValue

        ' This guard also covers OnEvent_TextChanged, which calls here without the handlers' own
        ' check.
        If mRetrieving Then Return

        If Me.oRootNode Is Nothing Then Exit Sub
        ' Without a root element and a path there is no target, so nothing is written.
        If Me.oXPATH = String.Empty Then Exit Sub

        ' Query mode with an empty query name falls through to the view branch.
        If Me.rbtQuery.Checked AndAlso Me.txtQueryName.Text <> String.Empty Then

            ' Write Query

            BExXMLServices.BExXMLShared.RemoveXPathNodes(Me.oRootNode, Me.oNSMGR, Me.oXPATH & "/bi:param")

            ' Every bi:param child is removed first, so parameters from the other mode do not
            ' linger. Example: query mode leaves value="QUERY" plus exactly the QUERY and INFOCUBE
            ' parameters.
            BExXMLServices.BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cCHOICEVALUE, "QUERY")

            'set values for query and cube

            BExXMLServices.BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cQUERYVALUE, Me.txtQueryName.Text)
            ' The cube is written even when empty. The handler paths only reach this point after
            ' ValidateInput has required a cube.
            BExXMLServices.BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cINFOCUBEVALUE, Me.txtCubeName.Text)

            'write registry

            Me.txtQueryName.RegSetValue()
            Me.txtCubeName.RegSetValue()

        Else

            ' Write Queryview
            BExXMLServices.BExXMLShared.RemoveXPathNodes(Me.oRootNode, Me.oNSMGR, Me.oXPATH & "/bi:param")

            ' View mode leaves value="QUERY_VIEW" with a single QUERY_VIEW parameter, even when
            ' the view name is empty.
            BExXMLServices.BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cCHOICEVALUE, "QUERY_VIEW")

            'set values for queryview

            BExXMLServices.BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, Me.oXPATH & cQUERYVIEWVALUE, Me.txtViewName.Text)
            'write registry
            Me.txtViewName.RegSetValue()

        End If

    End Sub

    ''' <summary>
    ''' Set only for the span of XPathRetrieveValue.
    ''' </summary>
    Dim mRetrieving As Boolean = False
    ''' <summary>
    ''' Holds the unsuffixed base key. Each text box gets its own suffixed key.
    ''' </summary>
    Private mRegKeyValueKey As String

    ''' <summary>
    ''' Reads with whatever keys the text boxes already hold.
    ''' </summary>
    Public Sub RegGetValue() Implements Common.BExControls.IBExBCRegSetGet.RegGetValue

        Me.txtViewName.RegGetValue()
        Me.txtCubeName.RegGetValue()
        Me.txtQueryName.RegGetValue()

    End Sub
    ''' <summary>
    ''' Example: a value key of "QS" gives the view, cube and query boxes the keys "QS_QV", "QS_IC"
    ''' and "QS_QU".
    ''' </summary>
    Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.INITREGMODE) Implements Common.BExControls.IBExBCRegSetGet.RegGetValue
        Me.mRegKeyValueKey = iRegKeyValueKey
        Me.txtViewName.RegGetValue(iRegKeyAppKey, iRegKeyValueKey & "_QV", iRegMode)
        Me.txtCubeName.RegGetValue(iRegKeyAppKey, iRegKeyValueKey & "_IC", iRegMode)
        Me.txtQueryName.RegGetValue(iRegKeyAppKey, iRegKeyValueKey & "_QU", iRegMode)

    End Sub

    ''' <summary>
    ''' The getter reports the view box's key, and the setter gives the same key to all three boxes.
    ''' </summary>
    Public Property RegKeyAppKey() As String Implements Common.BExControls.IBExBCRegSetGet.RegKeyAppKey
        Get
            Return Me.txtViewName.RegKeyAppKey
        End Get
        Set(ByVal Value As String)
            Me.txtViewName.RegKeyAppKey = Value
            Me.txtCubeName.RegKeyAppKey = Value
            Me.txtQueryName.RegKeyAppKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same suffix scheme as RegGetValue, so keys set here and keys passed there address
    ''' the same registry values.
    ''' </summary>
    Public Property RegKeyValueKey() As String Implements Common.BExControls.IBExBCRegSetGet.RegKeyValueKey
        Get
            Return Me.mRegKeyValueKey
        End Get
        Set(ByVal Value As String)
            Me.mRegKeyValueKey = Value
            Me.txtViewName.RegKeyValueKey = Value & "_QV"
            Me.txtQueryName.RegKeyValueKey = Value & "_QU"
            Me.txtCubeName.RegKeyValueKey = Value & "_IC"

        End Set
    End Property

    ''' <summary>
    ''' Reports the view box's mode. The setter applies one mode to all three boxes.
    ''' </summary>
    Public Property RegMode() As BExControlsConst.EnumRegMode Implements Common.BExControls.IBExBCRegSetGet.RegMode
        Get
            Return Me.txtViewName.RegMode
        End Get
        Set(ByVal Value As BExControlsConst.EnumRegMode)
            Me.txtViewName.RegMode = Value
            Me.txtCubeName.RegMode = Value
            Me.txtQueryName.RegMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Saves all three boxes regardless of the selected mode.
    ''' </summary>
    Public Sub RegSetValue() Implements Common.BExControls.IBExBCRegSetGet.RegSetValue
        Me.txtCubeName.RegSetValue()
        Me.txtQueryName.RegSetValue()
        Me.txtViewName.RegSetValue()
    End Sub

    ''' <summary>
    ''' Stays Nothing until a binding method runs, and XPathCommitValue exits while it is Nothing.
    ''' </summary>
    Protected oRootNode As XmlElement
    Protected oNSMGR As XmlNamespaceManager
    ''' <summary>
    ''' Starts empty, so XPathCommitValue writes nothing until a path is set.
    ''' </summary>
    Protected oXPATH As String = ""
    Private mMyNode As XmlNode
End Class
End Namespace
