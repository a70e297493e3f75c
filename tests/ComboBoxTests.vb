Imports com.sap.bi.et.common.BExControls.BExBCXPath

Public Class ComboBoxTests
    ''' <summary>
    ''' Three entries with the keys DE, FR and US, in that order, and only FR carries DEFAULT='X'.
    ''' The tests select by position, so index 1 is always France.
    ''' </summary>
    Private Const cEntries As String = "<valuehelpentry VALUEKEY='DE' CAPTION='Germany'/><valuehelpentry VALUEKEY='FR' CAPTION='France' DEFAULT='X'/><valuehelpentry VALUEKEY='US' CAPTION='USA'/>"

    <Fact>
    Public Sub DropDownShowsCaptionsAndWritesKeys()
        Dim lLayout As New XmlDocument
        ' The dropdown's own DEFAULT='US' is expected to win over the FR entry's DEFAULT flag
        ' before any data is bound, so the box first shows the caption USA.
        lLayout.LoadXml("<layout><dropdown NAME='d' DEFAULT='US' XPATH='/doc/@country'>" & cEntries & "</dropdown></layout>")
        Dim lPanel As New BExConfigurableControl
        lPanel.CreateControls(lLayout.DocumentElement, Nothing)
        ' Find searches all child controls and answers an array, and the first hit is assigned to
        ' the typed variable by an implicit narrowing conversion.
        Dim lDropDown As BExBCXPathBoundDropDownBox2 = lPanel.Controls.Find("d", True)(0)
        Assert.Equal("USA", lDropDown.Text)

        Dim lData As New XmlDocument
        lData.LoadXml("<doc country='DE'/>")
        ' Binding replaces the default: country='DE' selects the entry whose key is DE, so Text
        ' shows its caption Germany while SelectedKey answers the key.
        lPanel.InitData(lData.DocumentElement, New XmlNamespaceManager(lData.NameTable))
        Assert.Equal("Germany", lDropDown.Text)
        Assert.Equal("DE", lDropDown.SelectedKey)

        ' Selecting France writes its key straight to the bound attribute, with no separate
        ' validation step.
        lDropDown.SelectedIndex = 1
        Assert.Equal("FR", lData.DocumentElement.GetAttribute("country"))
        ' The attribute is cleared behind the control's back. ValidateInput must then write the
        ' current selection FR again, so validation commits the control's value even over a
        ' changed document.
        lData.DocumentElement.SetAttribute("country", "")
        Assert.True(lPanel.ValidateInput())
        Assert.Equal("FR", lData.DocumentElement.GetAttribute("country"))
    End Sub

    <Fact>
    Public Sub HistoryComboBoxUsesDocumentRegistryAndHistory()
        ' A random prefix gives this test its own registry key, so values kept by earlier runs or
        ' other tests can't reach the history.
        BExTrace.APPPrefix = "BExTests" & BExGUID.GetGuid25
        Const cLayout As String = "<layout><historycombobox NAME='h' SETGETID='H1' XPATH='/doc/@cur'><valuehelpentry VALUEKEY='EUR'/><valuehelpentry VALUEKEY='USD'/></historycombobox></layout>"
        Dim lFirst As New Panel(cLayout, "<doc cur='USD'/>")
        Dim lCombo As ComboBox = lFirst.Find("h")
        Assert.Equal("USD", lCombo.Text)
        ' Only the DropDown style lets the box take the free text CHF, which is not one of its
        ' items.
        lCombo.DropDownStyle = ComboBoxStyle.DropDown
        lCombo.Text = "CHF"
        Assert.True(lFirst.Control.ValidateInput())
        Assert.Equal("CHF", lFirst.Value("/doc/@cur"))

        ' The second panel has the same SETGETID and an empty document. The value CHF kept by the
        ' first panel is expected to be shown, listed ahead of EUR and USD, and written into the
        ' new document without any validation.
        Dim lNext As New Panel(cLayout, "<doc/>")
        lCombo = lNext.Find("h")
        Assert.Equal("CHF", lCombo.Text)
        Assert.Equal(New Object() {"CHF", "EUR", "USD"}, lCombo.Items.Cast(Of Object).ToArray)
        Assert.Equal("CHF", lNext.Value("/doc/@cur"))

        ' On its own, the box takes a value that is not among its items.
        Dim lBox As New BExBCXPathBoundHistoryComboBox
        lBox.Items.Add("EUR")
        ' With a relative path and no namespace manager, the bare box, whose only item is EUR,
        ' still shows CHF read from the document.
        lBox.XPathSetXPathRetrieving("@cur", lNext.Data.DocumentElement, Nothing)
        Assert.Equal("CHF", lBox.Text)
    End Sub

    <Fact>
    Public Sub HistoryComboBoxWithNothingKeptStartsFromItsDefaultEntry()
        BExTrace.APPPrefix = "BExTests" & BExGUID.GetGuid25
        ' Cur is kept under a SETGETID with default EUR, Plain has neither a SETGETID nor a
        ' default, and List is a drop-down list whose default is b.
        Const cLayout As String = "<panel><historycombobox NAME='Cur' XPATH='/d/@cur' SETGETID='CUR'><valuehelpentry VALUEKEY='EUR' DEFAULT='X'/><valuehelpentry VALUEKEY='USD'/></historycombobox>" &
            "<historycombobox NAME='Plain' XPATH='/d/@plain'><valuehelpentry VALUEKEY='one'/><valuehelpentry VALUEKEY='two'/></historycombobox>" &
            "<historycombobox NAME='List' type='dropdownlist' XPATH='/d/@list' SETGETID='LIST'><valuehelpentry VALUEKEY='a'/><valuehelpentry VALUEKEY='b' DEFAULT='X'/></historycombobox></panel>"
        Dim lFirst As New Panel(cLayout, "<d/>")
        ' Nothing is kept yet under the fresh prefix, so each box starts from its DEFAULT entry,
        ' and Plain, which has none, starts empty.
        Assert.Equal("EUR", lFirst.Find("Cur").Text)
        Assert.Equal("", lFirst.Find("Plain").Text)
        Assert.Equal("b", lFirst.Find("List").Text)
        CType(lFirst.Find("Cur"), ComboBox).SelectedIndex = 1
        Assert.True(lFirst.Control.ValidateInput())
        ' Validation writes every box's text, so Plain yields an empty attribute and List yields
        ' its default b.
        Assert.Equal("<d cur=""USD"" plain="""" list=""b"" />", lFirst.Data.OuterXml)

        Dim lCur As ComboBox = New Panel(cLayout, "<d/>").Find("Cur")
        ' USD, kept when the first panel was validated, is shown, and the items stay EUR and USD
        ' without a duplicate.
        Assert.Equal("USD", lCur.Text)
        Assert.Equal(New Object() {"EUR", "USD"}, lCur.Items.Cast(Of Object).ToArray)
    End Sub

    <Fact>
    Public Sub FillComboBoxValuesSetsStyleDefaultAndKeepsText()
        Dim lNode As New XmlDocument
        lNode.LoadXml("<list type='DropDownList' reset='X'><valuehelpentry VALUEKEY='a'/><valuehelpentry VALUEKEY='b' DEFAULT='X'/></list>")
        Dim lCombo As New ComboBox
        lCombo.Text = "a"
        ' With reset='X' the DEFAULT entry b replaces the text a already in the box, and
        ' type='DropDownList' sets the style.
        BExConfigurableControl.FillComboBoxValues(lCombo, lNode.DocumentElement)
        Assert.Equal(ComboBoxStyle.DropDownList, lCombo.DropDownStyle)
        Assert.Equal("b", lCombo.Text)

        lNode.DocumentElement.RemoveAttribute("reset")
        lNode.DocumentElement.RemoveAttribute("type")
        lCombo = New ComboBox
        lCombo.Text = "free"
        ' Without reset or type, the style is DropDown and the free text survives, although both
        ' entries are still added.
        BExConfigurableControl.FillComboBoxValues(lCombo, lNode.DocumentElement)
        Assert.Equal(ComboBoxStyle.DropDown, lCombo.DropDownStyle)
        Assert.Equal("free", lCombo.Text)
        Assert.Equal(2, lCombo.Items.Count)
    End Sub

    <Fact>
    Public Sub DropDownBoxesBindTextOrKey()
        Dim lDoc As New XmlDocument
        lDoc.LoadXml("<doc text='two' key='k1'/>")
        Dim lText As New BExBCXPathBoundDropDownBox
        lText.Items.AddRange(New Object() {"one", "two"})
        ' The plain drop-down binds by item text, so the stored value 'two' selects index 1.
        lText.XPathSetXPathRetrieving("@text", lDoc.DocumentElement, Nothing)
        Assert.Equal(1, lText.SelectedIndex)
        lText.SelectedIndex = 0
        Assert.Equal("one", lDoc.DocumentElement.GetAttribute("text"))
        ' A stored value that is not in the list is shown and kept, not replaced by the last text.
        lDoc.DocumentElement.SetAttribute("text", "three")
        lText.XPathSetXPathData(lDoc.DocumentElement, Nothing, True)
        ' The commit is called through the interface. It must keep 'three' rather than write back
        ' the earlier text 'one'.
        CType(lText, IBExBCXPathBoundControl).XPathCommitValue()
        Assert.Equal("three", lText.Text)
        Assert.Equal("three", lDoc.DocumentElement.GetAttribute("text"))

        Dim lKey As New BExBCXPathBoundDropDownBox2
        Dim lEntries As New BExBCDTS.F4VALUEKEYCAPTIONDataTable
        lEntries.AddF4VALUEKEYCAPTIONRow(1, "k1", "First")
        lEntries.AddF4VALUEKEYCAPTIONRow(2, "k2", "Second")
        lKey.DataSource = lEntries
        lKey.ValueMember = "VALUEKEY"
        lKey.DisplayMember = "CAPTION"
        ' The keyed box binds through ValueMember, so the stored key k1 shows the caption First
        ' from the DisplayMember.
        lKey.XPathSetXPathRetrieving("@key", lDoc.DocumentElement, Nothing)
        Assert.Equal("First", lKey.Text)
        lKey.SelectedIndex = 1
        Assert.Equal("k2", lDoc.DocumentElement.GetAttribute("key"))
        ' An unknown key clears the selection to -1 instead of throwing.
        lKey.SelectedKey = "unknown"
        Assert.Equal(-1, lKey.SelectedIndex)
    End Sub
End Class
