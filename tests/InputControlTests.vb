Imports System.Reflection
Imports com.sap.bi.et.common.BExControls.BExBCXPath

''' <summary>
''' Each test builds controls from a layout string through Panel, or creates one directly, then
''' checks what the control shows and what it writes back into the data document.
''' </summary>
Public Class InputControlTests
    ''' <summary>Types one character into the control as a key press would.</summary>
    Private Shared Function TypeRefused(ByVal iControl As Control, ByVal iChar As Char) As Boolean
        ' KeyPressEventArgs starts with Handled False and the control sets it True when it rejects
        ' the character, so the result is True for a refused key and False for an accepted one.
        Dim lArgs As New KeyPressEventArgs(iChar)
        ' OnKeyPress is protected, so it is reached by reflection on the runtime type; this runs
        ' the control's own key filter without a window or message loop.
        iControl.GetType.GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(iControl, New Object() {lArgs})
        Return lArgs.Handled
    End Function

    <Fact>
    Public Sub TextFieldsShowWriteAndRestrictTheirValues()
        ' The layout attributes MAXLENGTH and RESTRICTIONMODE become the TextBox's MaxLength and
        ' key filter, and the textfield element becomes a multiline box.
        Dim lPanel As New Panel("<layout><text NAME='t' XPATH='/doc/name/@v' MAXLENGTH='5' RESTRICTIONMODE='numeric'/>" &
                                "<textfield NAME='f' XPATH='/doc/note'/><integer NAME='i' XPATH='/doc/count/@v' DEFAULT='3'/></layout>",
                                "<doc><name v='12'/><note>line</note></doc>")
        Dim lText As TextBox = lPanel.Find("t")
        Assert.Equal("12", lText.Text)
        Assert.Equal(5, lText.MaxLength)
        Assert.True(TypeRefused(lText, "a"c))
        Assert.False(TypeRefused(lText, "4"c))
        Assert.True(CType(lPanel.Find("f"), TextBox).Multiline)
        Assert.Equal("line", lPanel.Find("f").Text)
        ' The integer field's node is missing, so the retrieve clears its DEFAULT.
        Assert.Equal("", lPanel.Find("i").Text)
        Assert.True(TypeRefused(lPanel.Find("i"), "x"c))

        lText.Text = "345"
        lPanel.Find("f").Text = "other"
        lPanel.Find("i").Text = "9"
        Assert.True(lPanel.Control.ValidateInput())
        ' Attribute paths replace the attribute, the note element keeps its text and gains a value
        ' attribute, and the missing count element is created with its v attribute; single-quoted
        ' input is serialized with double quotes.
        Assert.Equal("<doc><name v=""345"" /><note value=""other"">line</note><count v=""9"" /></doc>", lPanel.Data.OuterXml)
    End Sub

    <Fact>
    Public Sub RestrictionModesFilterTypedCharacters()
        Dim lBox As New BExBCTextBox
        ' ONLY_ENGLISHNUMBER_SIGN accepts the sign '#' and refuses the non-English letter 'ä',
        ' while backspace (ChrW(8)) still passes.
        lBox.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.ONLY_ENGLISHNUMBER_SIGN
        Assert.False(TypeRefused(lBox, "#"c))
        Assert.True(TypeRefused(lBox, "ä"c))
        Assert.False(TypeRefused(lBox, ChrW(8)))
        ' Setting Charlist narrows input to the listed characters, so C is refused and B accepted.
        lBox.Charlist = "AB"
        Assert.True(TypeRefused(lBox, "C"c))
        Assert.False(TypeRefused(lBox, "B"c))
    End Sub

    <Fact>
    Public Sub CheckBoxesAndRadioButtonsKeepXAndTheirGroups()
        ' c has no data attribute, so its DEFAULT X applies; d and b2 are checked from the data,
        ' a1 by its DEFAULT. Clicking a2 later unchecks a1 but leaves b2, so radio buttons exclude
        ' each other only within one GROUP.
        Dim lPanel As New Panel("<layout><checkbox NAME='c' XPATH='/doc/@c' DEFAULT='X'/><checkbox NAME='d' XPATH='/doc/@d'/>" &
                                "<group><radiobutton NAME='a1' GROUP='a' XPATH='/doc/@a1' DEFAULT='X'/><radiobutton NAME='a2' GROUP='a' XPATH='/doc/@a2'/>" &
                                "<radiobutton NAME='b1' GROUP='b' XPATH='/doc/@b1'/><radiobutton NAME='b2' GROUP='b' XPATH='/doc/@b2'/></group></layout>",
                                "<doc d='X' b2='X'/>")
        Assert.True(CType(lPanel.Find("c"), CheckBox).Checked)
        Assert.True(CType(lPanel.Find("d"), CheckBox).Checked)
        Assert.True(CType(lPanel.Find("a1"), RadioButton).Checked)
        Assert.True(CType(lPanel.Find("b2"), RadioButton).Checked)

        CType(lPanel.Find("d"), CheckBox).Checked = False
        ' PerformClick acts only on a control that can be selected, which needs it to be on a
        ' shown form.
        Using lForm As New Form
            lForm.Controls.Add(lPanel.Control)
            lForm.Show()
            CType(lPanel.Find("a2"), RadioButton).PerformClick()
        End Using
        Assert.True(lPanel.Control.ValidateInput())
        ' Unchecked boxes write an empty string and checked ones X; the existing d and b2 keep
        ' their places while c, a1, a2 and b1 are appended in layout order.
        Assert.Equal("<doc d="""" b2=""X"" c=""X"" a1="""" a2=""X"" b1="""" />", lPanel.Data.OuterXml)
    End Sub

    <Fact>
    Public Sub RegistryValuesFillMissingNodesAndPassToTheNextPanel()
        ' The prefix differs on every run; both panels use the same layout and so share SETGETID
        ' ID1.
        BExTrace.APPPrefix = "BExTests" & BExGUID.GetGuid25
        Const cLayout As String = "<layout><text NAME='t' SETGETID='ID1' XPATH='/doc/@t'/></layout>"
        Dim lFirst As New Panel(cLayout, "<doc/>")
        lFirst.Find("t").Text = "remembered"
        CType(lFirst.Find("t"), IBExBCRegSetGet).RegSetValue()

        Dim lNext As New Panel(cLayout, "<doc/>")
        Assert.Equal("", lNext.Find("t").Text)
        ' Constructing the panel leaves the field empty; InitData with True as its third argument
        ' fills it from the value stored by RegSetValue and also writes it into the data node.
        lNext.Control.InitData(lNext.Data.DocumentElement, lNext.NSMgr, True)
        Assert.Equal("remembered", lNext.Find("t").Text)
        Assert.Equal("remembered", lNext.Value("/doc/@t"))
    End Sub

    <Fact>
    Public Sub LayoutPlacesSizesAnchorsAndColoursTheControls()
        ' Bitmaps of different sizes, 4x3 and 2x5, let the asserts tell which image went to the
        ' panel and which to the group.
        Dim lPicture As String = IO.Path.GetTempFileName
        Dim lGroupPicture As String = IO.Path.GetTempFileName
        Using lBitmap As New Bitmap(4, 3)
            lBitmap.Save(lPicture)
        End Using
        Using lBitmap As New Bitmap(2, 5)
            lBitmap.Save(lGroupPicture)
        End Using
        Dim lPanel As New Panel("<panel WIDTH='300' HEIGHT='200' BACKGROUNDCOLOR='#203040' PICTURE='" & lPicture & "'>" &
                                "<group NAME='g' GROUP='Address' LEFT='10' TOP='60' WIDTH='200' HEIGHT='100' BACKGROUNDCOLOR='#00FF00' PICTURE='" & lGroupPicture & "'>" &
                                "<label NAME='l' CAPTION='inner' LEFT='5' TOP='20' COLOR='Red' ANCHOR='TR'/></group></panel>", "<d/>")
        Assert.Equal(ColorTranslator.FromHtml("#203040").ToArgb, lPanel.Control.BackColor.ToArgb)
        Assert.Equal(New Size(300, 200), lPanel.Control.Size)
        ' The panel's PICTURE becomes a PictureBox as its first child, while the group's PICTURE
        ' becomes its BackgroundImage.
        Assert.Equal(New Size(4, 3), CType(lPanel.Control.Controls(0), PictureBox).Image.Size)
        Dim lGroup As Control = lPanel.Find("g")
        Assert.Equal(New Rectangle(10, 60, 200, 100), lGroup.Bounds)
        ' ToArgb is compared because Color equality also compares names, and #00FF00 read from the
        ' layout matches Color.Lime only in ARGB.
        Assert.Equal(Color.Lime.ToArgb, lGroup.BackColor.ToArgb)
        Assert.Equal(New Size(2, 5), lGroup.BackgroundImage.Size)
        Dim lLabel As Control = lPanel.Find("l")
        Assert.Same(lGroup, lLabel.Parent)
        ' LEFT and TOP inside a group are relative to that group, and ANCHOR TR becomes Top Or
        ' Right.
        Assert.Equal(New Point(5, 20), lLabel.Location)
        Assert.Equal(AnchorStyles.Top Or AnchorStyles.Right, lLabel.Anchor)
        Assert.Equal(Color.Red.ToArgb, lLabel.ForeColor.ToArgb)
    End Sub

    <Fact>
    Public Sub UnnamedControlsGetAGeneratedName()
        Dim lPanel As New Panel("<layout><label CAPTION='x'/></layout>", "<doc/>")
        ' With no name to search by, the label is reached as the first child of the panel
        ' control's first child.
        Dim lLabel As Control = lPanel.Control.Controls(0).Controls(0)
        Assert.StartsWith("ABC", lLabel.Name)
        Assert.Equal(28, lLabel.Name.Length)
    End Sub

    <Fact>
    Public Sub QueryViewControlSwitchesBetweenQueryAndView()
        ' The cmd value attribute QUERY selects query mode, and its bi:param children carry the
        ' query and cube names.
        Dim lPanel As New Panel("<layout><queryviewxorquery NAME='q' XPATH='/doc/cmd'/></layout>",
                                "<doc xmlns:bi='urn:bi'><cmd value='QUERY'><bi:param name='QUERY' value='Q1'/><bi:param name='INFOCUBE' value='C1'/></cmd></doc>")
        Dim lQUQV As BExBCXPathBoundQUQV = lPanel.Find("q")
        Assert.True(lQUQV.rbtQuery.Checked)
        Assert.Equal("Q1", lQUQV.txtQueryName.Text)
        Assert.Equal("C1", lQUQV.txtCubeName.Text)

        lQUQV.txtQueryName.Text = "Q2"
        ' Editing the query name writes into the document at once, before any validation.
        Assert.Equal("Q2", lPanel.Value("/doc/cmd/bi:param[@name='QUERY']/@value"))
        lQUQV.txtQueryName.Text = " "
        Assert.False(lQUQV.ValidateInput())

        lQUQV.rbtView.Checked = True
        lQUQV.txtViewName.Text = "V1"
        Assert.True(lPanel.Control.ValidateInput())
        ' Switching to view sets cmd's value to QUERY_VIEW and leaves one QUERY_VIEW param,
        ' dropping QUERY and INFOCUBE. InnerXml omits the doc element's own attributes, so the bi
        ' declaration is repeated on the param.
        Assert.Equal("<cmd value=""QUERY_VIEW""><bi:param name=""QUERY_VIEW"" value=""V1"" xmlns:bi=""urn:bi"" /></cmd>", lPanel.Data.DocumentElement.InnerXml)
    End Sub

    <Fact>
    Public Sub HighlightMarksAndRestoresTheColour()
        Dim lDropDown As New BExBCXPathBoundDropDownBox
        lDropDown.BackColor = Color.Azure
        ' Highlighting changes BackColor, and eNone restores the colour set before it, Azure here.
        lDropDown.HighLight(IBExBCHighlightControl.BExBCHighLightStyle.eHighLight)
        Assert.NotEqual(Color.Azure, lDropDown.BackColor)
        lDropDown.HighLight(IBExBCHighlightControl.BExBCHighLightStyle.eNone)
        Assert.Equal(Color.Azure, lDropDown.BackColor)

        Dim lF4 As New BExBCXPathBoundTextBoxF4
        ' The F4 box is a composite; highlighting colours its inner txtValue box rather than the
        ' outer control.
        Dim lInner As Control = lF4.Controls.Find("txtValue", False)(0)
        Dim lBefore As Color = lInner.BackColor
        CType(lF4, IBExBCHighlightControl).Highlight(IBExBCHighlightControl.BExBCHighLightStyle.eHighLight)
        Assert.NotEqual(lBefore, lInner.BackColor)
        CType(lF4, IBExBCHighlightControl).Highlight(IBExBCHighlightControl.BExBCHighLightStyle.eNone)
        Assert.Equal(lBefore, lInner.BackColor)
    End Sub
End Class
