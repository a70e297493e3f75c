' Builds a Windows Forms layout from an XML configuration element and binds the controls it
' creates to an XML data document. CreateControls reads size, picture and background attributes
' for the container, then walks the child elements, creating input controls, grids, labels,
' pictures and group boxes, and recurses into groups. Each new control is positioned, given a name
' and added either to the PictureBox1 panel or to its group. InitData stores the data root and
' walks the control tree, handing the data to each XPath-bound control and committing its value;
' ValidateInput walks the tree again and commits. Init runs CreateControls before InitData because
' the data walk only reaches controls already added. FillDropDownValues and FillComboBoxValues are
' shared helpers that fill list controls from valuehelpentry children.
Imports System.ComponentModel
Namespace BExControls
Public Class BExConfigurableControl

    ''' <summary>
    ''' Element and attribute names read from the configuration. GetAttribute matches attribute
    ''' names case-sensitively, so CAPTION, DEFAULT and VALUEKEY must be uppercase. The fill helpers
    ''' also compare the element Name case-sensitively, unlike the lowercased LocalName dispatch in
    ''' CreateControls.
    ''' </summary>
    Public Const cELEMENT_valuehelpentry As String = "valuehelpentry"
    Public Const cATTR_valuekey As String = "VALUEKEY"
    Public Const cATTR_DEFAULT As String = "DEFAULT"
    Public Const cATTR_caption As String = "CAPTION"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds first and binds second: InitData walks PictureBox1, so controls must already exist.
    ''' With iParentControl left as Nothing, the previous layout is disposed and the new one goes
    ''' into this control's panel.
    ''' </summary>
    Public Sub Init(ByVal iConfigXMLNode As System.Xml.XmlElement, ByVal iDataParentNode As System.Xml.XmlElement, ByVal iClearNonpresent As Boolean, ByVal iDataNSMgr As System.Xml.XmlNamespaceManager, Optional ByVal iParentControl As System.Windows.Forms.Control = Nothing, Optional ByVal iArgs As Hashtable = Nothing)
        Me.CreateControls(iConfigXMLNode, iArgs, iParentControl)
        Me.InitData(iDataParentNode, iDataNSMgr)

    End Sub

    ''' <summary>
    ''' Holds the element given to the last InitData call. It is Nothing before InitData has run and
    ''' after ClearDataRootNodeClear.
    ''' </summary>
    Public ReadOnly Property DataRootNode() As System.Xml.XmlElement
        Get
            Return mDataRootNode
        End Get
    End Property
    ''' <summary>
    ''' Drops only the stored reference; no control is touched, so bound controls keep the data they
    ''' were given.
    ''' </summary>
    Public Sub ClearDataRootNodeClear()
        mDataRootNode = Nothing
    End Sub

    Public Sub CreateControls(ByVal iConfigXMLNode As System.Xml.XmlElement, ByVal iArgs As Hashtable, Optional ByVal iParentControl As System.Windows.Forms.Control = Nothing)
        Dim lXMLNode As System.Xml.XmlElement
        Dim lNewControl As System.Windows.Forms.Control
        ' Removes and disposes the existing content so that a repeated call rebuilds the layout
        ' instead of appending to it. A group's own call leaves what stands already.
        While iParentControl Is Nothing AndAlso Me.PictureBox1.Controls.Count > 0
            ' Disposing a child removes it from its parent's Controls collection, so index 0 moves
            ' on to the next child on each pass and the loop ends once the panel is empty.
            Me.PictureBox1.Controls(0).Dispose()
        End While
        ' From here on, the top-level call has iParentControl set to Me. The Is Me checks below
        ' use this to tell the top level from a group's recursive call.
        If iParentControl Is Nothing Then
            iParentControl = Me
        End If

        ' A missing attribute reads as an empty string and is skipped. A non-numeric value makes
        ' Integer.Parse throw out of CreateControls, unlike the per-control sizes, which swallow
        ' parse errors.
        If (Not (iConfigXMLNode.GetAttribute("WIDTH") = String.Empty)) Then iParentControl.Width = Integer.Parse(iConfigXMLNode.GetAttribute("WIDTH"))

        If (Not (iConfigXMLNode.GetAttribute("HEIGHT") = String.Empty)) Then iParentControl.Height = Integer.Parse(iConfigXMLNode.GetAttribute("HEIGHT"))

        If iConfigXMLNode.HasAttribute("PICTURE") Then
            Try
                ' If the picture fails to load, the image is cleared, the error is traced and
                ' building continues. A group's picture goes to the group box, not to the panel.
                Dim lPicture As New System.Drawing.Bitmap(BExFileServices.ResolveBWURNSafe(iConfigXMLNode.GetAttribute("PICTURE")))
                If iParentControl Is Me Then Me.PictureBox1.Image = lPicture Else iParentControl.BackgroundImage = lPicture
            Catch ex As Exception
                If iParentControl Is Me Then Me.PictureBox1.Image = Nothing Else iParentControl.BackgroundImage = Nothing
                BExTrace.WriteException("$ Attempt to load : " & iConfigXMLNode.GetAttribute("PICTURE") & " failed!", ex, System.Diagnostics.TraceLevel.Error)
            End Try
        End If

        Try
            ' Transparent is matched anywhere in the value, ignoring case, so both Transparent and
            ' semitransparent give Color.Transparent. Any other value goes to ParseColor, and a
            ' failure there is traced and the colour is left unchanged.
            If iConfigXMLNode.HasAttribute("BACKGROUNDCOLOR") Then
                'typealigned conversion
                If iConfigXMLNode.GetAttribute("BACKGROUNDCOLOR").ToLower.IndexOf("transparent") <> -1 Then
                    iParentControl.BackColor = Color.Transparent
                Else
                    iParentControl.BackColor = BExTypeConversions.ColorConversion.ParseColor(iConfigXMLNode.GetAttribute("BACKGROUNDCOLOR"))
                End If
            End If
        Catch ex As Exception
            BExTrace.WriteException("$ Bad BAckColor: " & iConfigXMLNode.OuterXml, ex)
        End Try

        'run through XML
        For Each lXMLChildNode As System.Xml.XmlNode In iConfigXMLNode.ChildNodes
            ' Only element children create controls; text, comment and whitespace nodes are passed
            ' over.
            If TypeOf lXMLChildNode Is System.Xml.XmlElement Then
                lXMLNode = CType(lXMLChildNode, System.Xml.XmlElement)
                lNewControl = Nothing
                ' The tag is lowercased and its namespace prefix is dropped, so CheckBox and
                ' x:checkbox both reach the checkbox case.
                Select Case lXMLNode.LocalName.ToLower
                    ' Names listed here but without a case in MakeInputControl, such as control
                    ' and input, get Nothing back, so nothing is added for them.
                    Case "control", "input", "textbox", "checkbox", "text", "textfield", "historycombobox", "queryviewxorquery", "dropdown", "radiobutton", "textf4", "integer"
                        lNewControl = MakeInputControl(lXMLNode, iArgs)
                    Case "grid"
                        lNewControl = MakeGridControl(lXMLNode, iArgs)
                    Case "label"
                        Dim lLabel As New System.Windows.Forms.Label
                        lNewControl = lLabel
                        lLabel.Text = lXMLNode.GetAttribute(cATTR_caption)
                    Case "picture"
                        Dim lPictureBox As New System.Windows.Forms.PictureBox
                        lNewControl = lPictureBox
                        Try
                            lPictureBox.Image = New System.Drawing.Bitmap(BExFileServices.ResolveBWURNSafe(lXMLNode.GetAttribute("SRC")))
                        Catch ex As Exception
                            BExTrace.WriteExceptionADMIN("$ Unable to find Picture Src: " & lXMLNode.OuterXml, ex)
                        End Try
                    ' The GROUP attribute is shown as the group's caption. The group's own WIDTH,
                    ' HEIGHT, PICTURE and BACKGROUNDCOLOR are then applied again by the recursive
                    ' call.
                    Case "group"
                        Dim lGroupBox As New System.Windows.Forms.GroupBox
                        lGroupBox.Text = lXMLNode.GetAttribute("GROUP")
                        lNewControl = lGroupBox
                        SetControlPositionAndColor(lNewControl, lXMLNode)
                        ' Passing the group as parent skips the disposal loop and sends the
                        ' children into the group's Controls. Nested groups recurse further down
                        ' in the same way.
                        CreateControls(lXMLNode, iArgs, lGroupBox)
                    ' An unknown element leaves lNewControl as Nothing, so nothing is added for it
                    ' and the loop goes on with the next sibling.
                    Case Else : Diagnostics.Trace.Fail("Unknown control type: " & lXMLNode.LocalName.ToLower)
                End Select
                If Not lNewControl Is Nothing Then
                    Me.SetControlPositionAndColor(lNewControl, lXMLNode)
                    Me.SetTextFromBackend(lNewControl, lXMLNode)

                    ' Controls without a NAME attribute get ABC followed by the value of
                    ' BExGUID.GetGuid25, so every added control ends up with a non-empty Name.
                    If String.IsNullOrEmpty(lNewControl.Name) Then
                        lNewControl.Name = "ABC" & BExGUID.GetGuid25
                    End If
                    ' Top-level controls go into PictureBox1, which SetData and AcceptChanges
                    ' start from. Group children are reached through the group by recursion.
                    If iParentControl Is Me Then
                        Me.PictureBox1.Controls.Add(lNewControl)
                    Else
                        iParentControl.Controls.Add(lNewControl)
                    End If

                    lNewControl.Invalidate()
                End If
            End If

        Next ' each XMLNode

    End Sub 'END CreateControls

    Private mDataRootNode As System.Xml.XmlElement

    ''' <summary>
    ''' iInitReg defaults to False. When True, registry-backed controls also reload their stored
    ''' values during the walk.
    ''' </summary>
    Public Sub InitData(ByVal iXMLDataRootNode As System.Xml.XmlElement, ByVal iDataNSMgr As System.Xml.XmlNamespaceManager, Optional ByVal iInitReg As Boolean = False)
        mDataRootNode = iXMLDataRootNode
        Me.SetData(Me.PictureBox1, iXMLDataRootNode, iDataNSMgr, iInitReg)
    End Sub


    ''' <summary>
    ''' For each control the steps run in this order: registry read when iInitReg is set, XPath
    ''' binding, recursion into children, then commit. A group's children are therefore bound and
    ''' committed before the group's own commit. Controls implementing neither interface are only
    ''' recursed into.
    ''' </summary>
    Private Sub SetData(ByVal iControl As Windows.Forms.Control, ByVal iXMLDataRootNode As System.Xml.XmlElement, ByVal iNSMGr As System.Xml.XmlNamespaceManager, Optional ByVal iInitReg As Boolean = False)
        ' handle current control
        For Each lControl As Windows.Forms.Control In iControl.Controls
            If TypeOf lControl Is IBExBCRegSetGet Then
                If iInitReg Then
                    CType(lControl, IBExBCRegSetGet).RegGetValue()
                End If
            End If
            If TypeOf lControl Is IBExBCXPathBoundControl Then
                ' iInitReg is handed on, so a bound control also knows whether its registry value
                ' was just reloaded.
                CType(lControl, IBExBCXPathBoundControl).XPathSetXPathData(iXMLDataRootNode, iNSMGr, True, iInitReg)
            End If
            ' handle contained controls
            If (lControl.Controls.Count > 0) Then
                SetData(lControl, iXMLDataRootNode, iNSMGr, iInitReg)
            End If
            If TypeOf lControl Is IBExBCXPathBoundControl Then
                CType(lControl, IBExBCXPathBoundControl).XPathCommitValue()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The work here is the commit pass over the whole tree. The result is True whatever the
    ''' controls contain.
    ''' </summary>
    Public Function ValidateInput() As Boolean
        Me.AcceptChanges(Me.PictureBox1)
        Return True
    End Function

    Public Sub BeginInit()
    End Sub

    Public Sub EndInit()
    End Sub

    'Commits the input of all bound controls
    Private Sub AcceptChanges(ByVal iControl As Windows.Forms.Control)
        ' This is a depth-first walk in which a parent commits before its children, the reverse of
        ' SetData, where the parent commits after them.
        For Each lControl As Windows.Forms.Control In iControl.Controls
            ' handle contained controls
            If (TypeOf lControl Is IBExBCXPathBoundControl) Then
                CType(lControl, IBExBCXPathBoundControl).XPathCommitValue()
            End If
            If lControl.Controls.Count > 0 Then
                AcceptChanges(lControl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The grid gets the whole grid element and the argument table before ExecLoad is called. Data
    ''' comes later through SetData, like any other bound control in the tree.
    ''' </summary>
    Private Function MakeGridControl(ByVal iNode As System.Xml.XmlElement, ByVal iArgs As Hashtable) As Windows.Forms.Control
        Dim lGrid As New BExBCXPathBoundColumnGrid

        lGrid.ConfigNode = iNode
        lGrid.Args = iArgs
        lGrid.ExecLoad()

        Return lGrid
    End Function

    ''' <summary>
    ''' A concrete bound control is built for each type name, its type-specific attributes are
    ''' applied, and then the common XPATH and SETGETID handling follows. Unknown names are traced
    ''' and give Nothing.
    ''' </summary>
    Private Function MakeInputControl(ByVal iNode As System.Xml.XmlElement, ByVal iArgs As Hashtable) As System.Windows.Forms.Control
        Dim lCC As IBExBCXPathBoundControl
        Select Case iNode.LocalName.ToLower
            Case "checkbox"
                Dim lCheckBox As New BExControls.BExBCXPath.BExBCXPathBoundCheckBox
                lCheckBox.Text = iNode.GetAttribute(cATTR_caption)
                ' An absent DEFAULT leaves the box unchecked. When present, the value is converted
                ' by StringToBool.
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lCheckBox.Checked = BExTypeConversions.StringToBool(iNode.GetAttribute(cATTR_DEFAULT))
                End If
                lCC = lCheckBox
            Case "radiobutton"
                Dim lRadioButton As New BExControls.BExBCXPath.BExBCXPathBoundRadioButton
                lRadioButton.Text = iNode.GetAttribute(cATTR_caption)
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lRadioButton.Checked = BExTypeConversions.StringToBool(iNode.GetAttribute(cATTR_DEFAULT))
                End If
                If iNode.HasAttribute("GROUP") Then
                    lRadioButton.Group = iNode.GetAttribute("GROUP")
                End If
                lCC = lRadioButton
            Case "text", "textfield"
                Dim lTextBox As New BExBCXPath.BExBCXPathBoundTextBox
                ' A non-numeric MAXLENGTH throws out of this method, while a bad RESTRICTIONMODE
                ' is only traced and leaves the mode unchanged.
                If (Not (iNode.GetAttribute("MAXLENGTH") = String.Empty)) Then lTextBox.MaxLength = Integer.Parse(iNode.GetAttribute("MAXLENGTH"))
                If (Not (iNode.GetAttribute("RESTRICTIONMODE") = String.Empty)) Then
                    Try
                        ' Parsing ignores case, so eintegeronly matches eIntegerOnly. Enum.Parse
                        ' also accepts a numeric string. The enum value is stored as an integer.
                        lTextBox.RestrictionMode = CInt([Enum].Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), iNode.GetAttribute("RESTRICTIONMODE"), True))
                    Catch ex As Exception
                        BExTrace.WriteException("Bad RestrictionMode " & iNode.OuterXml, ex)
                    End Try
                End If
                ' textfield differs from text only in being multiline with both scroll bars.
                If iNode.LocalName.ToLower = "textfield" Then
                    lTextBox.Multiline = True
                    lTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
                End If
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lTextBox.Text = iNode.GetAttribute(cATTR_DEFAULT)
                End If
                lCC = lTextBox
            Case "textf4"
                Dim lBoundTextBoxF4 As New BExBCXPath.BExBCXPathBoundTextBoxF4
                lBoundTextBoxF4.btnMore.BackColor = Color.LightGray
                '-OD-uses standard attributes maxlength and restrictiomode; other standard attributes are ignored
                If (Not (iNode.GetAttribute("MAXLENGTH") = String.Empty)) Then lBoundTextBoxF4.MaxLength = Integer.Parse(iNode.GetAttribute("MAXLENGTH"))
                If (Not (iNode.GetAttribute("RESTRICTIONMODE") = String.Empty)) Then
                    Try
                        lBoundTextBoxF4.RestrictionMode = CInt([Enum].Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), iNode.GetAttribute("RESTRICTIONMODE"), True))
                    Catch ex As Exception
                        BExTrace.WriteException("Bad RestrictionMode " & iNode.OuterXml, ex)
                    End Try
                End If
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lBoundTextBoxF4.Text = iNode.GetAttribute(cATTR_DEFAULT)
                End If
                ' Boolean.Parse accepts only true or false, ignoring case and surrounding spaces.
                ' A value such as 1 throws, is traced, and ReadOnly keeps its default.
                If (Not (iNode.GetAttribute("READONLY") = String.Empty)) Then
                    Try
                        lBoundTextBoxF4.ReadOnly = Boolean.Parse(iNode.GetAttribute("READONLY"))
                    Catch ex As Exception
                        BExTrace.WriteException("$ ", ex)
                    End Try
                End If
                lCC = lBoundTextBoxF4
                ' The F4 service is looked up from the configuration element itself, whereas the
                ' query case below uses fixed keys.
                lBoundTextBoxF4.F4DialogRequest = CType(F4Service.F4DefaultServiceProvider.DefInstance.ObtainF4Service(iNode, GetType(F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService)), F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService)
            Case "queryviewxorquery"
                Dim lBoundQUQV As New BExBCXPath.BExBCXPathBoundQUQV
                lCC = lBoundQUQV
                ' Two services are attached: a multi-value one for QUCU and a single-value one for
                ' QV. No caption or DEFAULT is applied to this type.
                lBoundQUQV.F4DialogRequestQU = CType(F4Service.F4DefaultServiceProvider.DefInstance.ObtainF4Service("F4:OD:QUCU", GetType(F4Service.IF_F4StandardInterfaces.F4DialogReturnValuesService)), F4Service.IF_F4StandardInterfaces.F4DialogReturnValuesService)
                lBoundQUQV.F4DialogRequestQV = CType(F4Service.F4DefaultServiceProvider.DefInstance.ObtainF4Service("F4:OD:QV", GetType(F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService)), F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService)
            Case "integer"
                Dim lInteger As New BExControls.BExBCXPath.BExBCXPathBoundTextBox
                ' The restriction is fixed to integers; MAXLENGTH and RESTRICTIONMODE attributes
                ' are not read for this type.
                lInteger.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.eIntegerOnly
                If iNode.HasAttribute(cATTR_DEFAULT) Then lInteger.Text = iNode.GetAttribute(cATTR_DEFAULT)
                lCC = lInteger
            Case "dropdown"
                Dim lDROPDOWN As New BExControls.BExBCXPath.BExBCXPathBoundDropDownBox2
                ' The entries are loaded first, so they exist when DEFAULT is applied as the
                ' selected key.
                FillDropDownValues(lDROPDOWN, iNode)
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lDROPDOWN.SelectedKey = iNode.GetAttribute(cATTR_DEFAULT)
                End If
                lCC = lDROPDOWN
            Case "historycombobox", "combobox"
                Dim lBCXPathBoundHistoryComboBox As New BExBCXPath.BExBCXPathBoundHistoryComboBox
                With lBCXPathBoundHistoryComboBox
                    .BorderStyle = System.Windows.Forms.BorderStyle.None
                    .Charlist = ""
                    .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                    ' A zero TimeSpan for aging, 15 entries, no filtering and no sorting, with
                    ' registry entries merged at the top of the list.
                    .HistoryAging = TimeSpan.Parse("00:00:00")
                    .HistoryAutoFilter = BExBCHistTextBox.EnumHistoryAutoFilter.eHistAutoFilterNone
                    .HistoryLength = 15
                    .HistoryRegistryMergeOrder = BExBCHistTextBox.EnumHistoryRegistryMergeOrder.eHistRegMergeOrderAtTop
                    .HistorySortOrder = BExBCHistTextBox.EnumHistorySortOrder.eHistSortNo
                    'hier nie lesen
                    .InitReg = ""
                    .RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.eUnRestricted
                    ' InitReg ends as %INIT, the marker that FillComboBoxValues checks when
                    ' deciding whether to select the DEFAULT entry.
                    .InitReg = "%INIT"
                End With
                If TypeOf lBCXPathBoundHistoryComboBox Is IBExBCRegSetGet Then
                    ' The registry value is read here, before the list is filled, and read again
                    ' with the same SETGETID in the common block further down.
                    If Not (iNode.GetAttribute("SETGETID") = String.Empty) Then
                        CType(lBCXPathBoundHistoryComboBox, IBExBCRegSetGet).RegGetValue(BExTrace.APPPrefix, iNode.GetAttribute("SETGETID"), BExControlsConst.EnumRegMode.eModeCharData)
                    End If
                End If

                ' FillComboBoxValues applies the element's lowercase type attribute as the
                ' drop-down style. Without one the style becomes DropDown, replacing the
                ' DropDownList set above.
                FillComboBoxValues(lBCXPathBoundHistoryComboBox, iNode)
                lCC = lBCXPathBoundHistoryComboBox
            Case Else
                BExTrace.WriteExceptionADMIN("$ Unknown Type: " & iNode.OuterXml, New Exception("Unknown type"))
                lCC = Nothing
        End Select
        If Not lCC Is Nothing Then
            ' The XPATH attribute is run through EvalXPATH with the caller's argument table before
            ' being assigned. A missing XPATH is passed in as an empty string.
            lCC.XPath = BExXMLServices.BExXMLShared.EvalXPATH(iNode.GetAttribute("XPATH"), iArgs)
            If Not (iNode.GetAttribute("XPATHSEPARATOR") = String.Empty) Then
                ' When XPATHSEPARATOR is present, the whole element is also handed to the control
                ' after the plain XPath has been set.
                lCC.SetXPathWithFullNode(iNode)
            End If
            If TypeOf lCC Is IBExBCRegSetGet Then
                If Not (iNode.GetAttribute("SETGETID") = String.Empty) Then
                    CType(lCC, IBExBCRegSetGet).RegGetValue(BExTrace.APPPrefix, iNode.GetAttribute("SETGETID"), BExControlsConst.EnumRegMode.eModeCharData)
                End If

            End If
            Return lCC
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Offline, or without both TEXTPROGRAM and TEXTKEY, the configured caption stays. Otherwise
    ''' the control's current text is passed to BWTextReport together with both keys, and the
    ''' returned string replaces it.
    ''' </summary>
    Private Sub SetTextFromBackend(ByVal iControl As System.Windows.Forms.Control, ByVal iEl As System.Xml.XmlElement)
        'connectionbased text retrieval 
        If Not Communication.CommunicationFactory.Connected Then  'except in offline mode
            Exit Sub
        End If
        If iEl.HasAttribute("TEXTPROGRAM") AndAlso iEl.HasAttribute("TEXTKEY") Then
            Dim lTextString As String = Communication.BExTextPool.BWTextReport(iEl.GetAttribute("TEXTPROGRAM"), iEl.GetAttribute("TEXTKEY"), iControl.Text)
            iControl.Text = lTextString
        End If
    End Sub
    ''' <summary>
    ''' Each attribute is applied on its own, so a bad colour does not stop sizing or positioning.
    ''' </summary>
    Private Sub SetControlPositionAndColor(ByVal iControl As System.Windows.Forms.Control, ByVal iEl As System.Xml.XmlElement)
        If iEl.HasAttribute("NAME") Then
            iControl.Name = iEl.GetAttribute("NAME")
        End If
        Try
            If iEl.HasAttribute("BACKGROUNDCOLOR") Then
                If iEl.GetAttribute("BACKGROUNDCOLOR").ToLower.IndexOf("transparent") <> -1 Then
                    iControl.BackColor = Color.Transparent
                Else
                    iControl.BackColor = BExTypeConversions.ColorConversion.ParseColor(iEl.GetAttribute("BACKGROUNDCOLOR"))
                End If
            End If
        Catch ex As Exception
            BExTrace.WriteException("$ Bad BAckColor: " & iEl.OuterXml, ex)
        End Try
        Try
            If iEl.HasAttribute("COLOR") Then
                If iEl.GetAttribute("COLOR").ToLower.IndexOf("transparent") <> -1 Then
                    iControl.ForeColor = Color.Transparent
                Else
                    iControl.ForeColor = BExTypeConversions.ColorConversion.ParseColor(iEl.GetAttribute("COLOR"))
                End If
            End If
        Catch ex As Exception
            BExTrace.WriteException("$ Bad Color: " & iEl.OuterXml, ex)
        End Try
        Try
            ' A missing attribute reads as an empty string, which makes Integer.Parse throw, so
            ' the control keeps its current width. HEIGHT, LEFT and TOP below work the same way.
            iControl.Width = Integer.Parse(iEl.GetAttribute("WIDTH"))
        Catch ex As Exception
            'ignore bad width
        End Try
        Try
            iControl.Height = Integer.Parse(iEl.GetAttribute("HEIGHT"))
        Catch ex As Exception
            'ignore bad height
        End Try
        Try
            iControl.Left = Integer.Parse(iEl.GetAttribute("LEFT"))
        Catch ex As Exception
            'ignore bad as left
        End Try
        Try
            iControl.Top = Integer.Parse(iEl.GetAttribute("TOP"))
        Catch ex As Exception
            'ignore any bad data as top
        End Try
        'anchor control set up
        Dim lAnchorString As String = iEl.GetAttribute("ANCHOR")
        ' Only uppercase T, L, B and R count, and other characters are ignored. For example, TR
        ' gives Top or Right, while tr gives None. An absent or empty ANCHOR gives Left and Top.
        If Not lAnchorString = String.Empty Then
            Dim lStyle As System.Windows.Forms.AnchorStyles = System.Windows.Forms.AnchorStyles.None
            If lAnchorString.IndexOf("T") >= 0 Then lStyle = lStyle Or System.Windows.Forms.AnchorStyles.Top
            If lAnchorString.IndexOf("L") >= 0 Then lStyle = lStyle Or System.Windows.Forms.AnchorStyles.Left
            If lAnchorString.IndexOf("B") >= 0 Then lStyle = lStyle Or System.Windows.Forms.AnchorStyles.Bottom
            If lAnchorString.IndexOf("R") >= 0 Then lStyle = lStyle Or System.Windows.Forms.AnchorStyles.Right
            iControl.Anchor = lStyle
        Else
            iControl.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        End If
    End Sub

    ''' <summary>
    ''' The mode is chosen from the first valuehelpentry alone. If it has a CAPTION, the box is
    ''' bound to a key and caption table; otherwise the VALUEKEYs are added as plain strings.
    ''' </summary>
    Friend Shared Sub FillDropDownValues(ByVal iComboBox As ComboBox, ByVal iNode As System.Xml.XmlElement)
        Dim lHelpEntryAttributes As System.Xml.XmlElement = Nothing
        For Each lChildNode As System.Xml.XmlNode In iNode.ChildNodes
            If TypeOf lChildNode Is System.Xml.XmlElement Then
                Dim lChildNodeAsElement As System.Xml.XmlElement = CType(lChildNode, System.Xml.XmlElement)
                If lChildNodeAsElement.Name = cELEMENT_valuehelpentry Then
                    lHelpEntryAttributes = lChildNodeAsElement
                    Exit For
                End If
            End If
        Next
        If (Not (lHelpEntryAttributes Is Nothing)) AndAlso lHelpEntryAttributes.HasAttribute(cATTR_caption) Then
            'Helpentries found; GUI with captions
            Dim lF4VALUEKEYCAPTION As New BExBCDTS.F4VALUEKEYCAPTIONDataTable()
            ' The counter also counts entries skipped for an empty key, so row numbers can have
            ' gaps. For example, keys A, empty and B get rows 1 and 3.
            Dim lCount As Integer = 0
            For Each lChildNode As System.Xml.XmlNode In iNode.ChildNodes
                If TypeOf lChildNode Is System.Xml.XmlElement Then
                    Dim lChildNodeAsElement As System.Xml.XmlElement = CType(lChildNode, System.Xml.XmlElement)
                    If lChildNodeAsElement.Name = cELEMENT_valuehelpentry Then
                        Dim lValueKey As String
                        Dim lCaption As String
                        lValueKey = lChildNodeAsElement.GetAttribute(cATTR_valuekey)
                        lCount = lCount + 1
                        lCaption = lChildNodeAsElement.GetAttribute(cATTR_caption)
                        ' An entry without a caption shows its key instead.
                        If lCaption = String.Empty Then
                            lCaption = lValueKey
                        End If
                        If lValueKey <> String.Empty Then
                            lF4VALUEKEYCAPTION.AddF4VALUEKEYCAPTIONRow(lCount, lValueKey, lCaption)
                        End If
                    End If
                End If
            Next
            lF4VALUEKEYCAPTION.AcceptChanges()
            ' Items must be cleared before DataSource is set, because a bound ComboBox rejects
            ' changes to Items.
            iComboBox.Items.Clear()   'shouldn't be needed but to be on the save side...
            iComboBox.BeginUpdate()
            Dim lDataView As New System.Data.DataView(lF4VALUEKEYCAPTION)
            iComboBox.DataSource = lDataView
            ' The list shows the CAPTION column while the selected value comes from the VALUEKEY
            ' column.
            iComboBox.ValueMember = lF4VALUEKEYCAPTION.VALUEKEYColumn.ColumnName
            iComboBox.DisplayMember = lF4VALUEKEYCAPTION.CAPTIONColumn.ColumnName
            iComboBox.DataSource = lDataView
            iComboBox.EndUpdate()
            Return
        End If

        'pure string valued combobox
        For Each lChildNode As System.Xml.XmlNode In iNode.ChildNodes
            If TypeOf lChildNode Is System.Xml.XmlElement Then
                Dim lChildNodeAsElement As System.Xml.XmlElement = CType(lChildNode, System.Xml.XmlElement)
                If lChildNodeAsElement.Name = cELEMENT_valuehelpentry Then
                    iComboBox.Items.Add(lChildNodeAsElement.GetAttribute(cATTR_valuekey))
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' The current text is captured before the items are cleared so it can be restored afterwards.
    ''' A Nothing node returns with the box untouched.
    ''' </summary>
    Public Shared Sub FillComboBoxValues(ByVal icmb As System.Windows.Forms.ComboBox, ByVal iNode As System.Xml.XmlNode)
        Dim lReset As Boolean
        Dim lTextValue As String = icmb.Text
        Dim lTextIndex As Integer = -1
        Dim lTextDefaultIndex As Integer = -1

        If iNode Is Nothing Then
            Return
        End If

        'fill values
        icmb.Items.Clear()
        Dim lValueHelpEntryAttributes As System.Xml.XmlElement
        Dim lValueKey As String

        ' The type attribute is read in lowercase with a DropDown default. Unrecognised values
        ' also give DropDown, and text gives the Simple style.
        Dim lType As String = BExXMLServices.BExXMLShared.ParseAttrStringVal(iNode, "@type", "DropDown")
        Select Case lType.ToLower
            Case "dropdown", "combo"
                icmb.DropDownStyle = ComboBoxStyle.DropDown
            Case "dropdownlist", "listbox"
                icmb.DropDownStyle = ComboBoxStyle.DropDownList
            Case "text"
                icmb.DropDownStyle = ComboBoxStyle.Simple
            Case Else
                icmb.DropDownStyle = ComboBoxStyle.DropDown
        End Select

        For Each lChildNode As System.Xml.XmlNode In iNode.ChildNodes
            If TypeOf lChildNode Is System.Xml.XmlElement Then
                lValueHelpEntryAttributes = CType(lChildNode, System.Xml.XmlElement)
                If lValueHelpEntryAttributes.Name = cELEMENT_valuehelpentry Then
                    lValueKey = lValueHelpEntryAttributes.GetAttribute(cATTR_valuekey)
                    icmb.Items.Add(lValueKey)
                    ' Items.IndexOf returns the first equal string, so when keys repeat, the index
                    ' points to their first occurrence.
                    If lValueKey = lTextValue Then
                        lTextIndex = icmb.Items.IndexOf(lValueKey)
                    End If
                    ' Each entry whose DEFAULT parses as true overwrites the index, so the last
                    ' such entry wins.
                    If BExXMLServices.BExXMLShared.ParseAttrBoolVal(lValueHelpEntryAttributes, cATTR_DEFAULT, False) Then
                        lTextDefaultIndex = icmb.Items.IndexOf(lValueKey)
                    End If
                End If
            End If
        Next
        lReset = BExXMLServices.BExXMLShared.ParseAttrBoolVal(iNode, "@reset", False)
        Try
            ' "%INIT" is the marker set as InitReg on history combo boxes. Whether the list was
            ' asked to reset or the text taken before is that marker, the DEFAULT entry is
            ' selected, but only if one exists.
            If (lReset Or lTextValue = "%INIT") And Not (lTextDefaultIndex = -1) Then
                icmb.Text = CStr(icmb.Items(lTextDefaultIndex))
                icmb.SelectedIndex = lTextDefaultIndex
            End If
            ' For example, with old text X and entries A and B: DropDown keeps X even though it is
            ' not in the list, DropDownList selects nothing, and Simple style gets no text at all.
            ' Exceptions from setting the text or index are discarded.
            If Not lReset And Not lTextValue = "%INIT" Then
                If icmb.DropDownStyle = ComboBoxStyle.DropDown Then
                    icmb.Text = lTextValue
                ElseIf icmb.DropDownStyle = ComboBoxStyle.DropDownList And Not lTextIndex = -1 Then
                    icmb.Text = CStr(icmb.Items(lTextIndex))
                    icmb.SelectedIndex = lTextIndex
                End If
            End If
        Catch exc As Exception
        End Try
        Try
            CType(icmb, BExBCHistTextBox).HistoryMergeFromRegistry()
        Catch ex As Exception
            'cast errors are ok - we only load the history when the control is an BExBCHistTextBox
            BExTrace.WriteException("$ cast errors are ok ?", ex)
        End Try
    End Sub
End Class
End Namespace
