Imports com.sap.bi.et.common.BExXMLServices
Imports com.sap.bi.et.common.BExControls.BExBCXPath

Public Class XmlServicesTests
    ''' <summary>
    ''' Adds a string column whose remaining arguments are stored as key/value pairs in
    ''' ExtendedProperties, where the XPATH settings for the mapping are kept; the pairs must come
    ''' in even number.
    ''' </summary>
    Private Shared Function Column(ByVal iTable As DataTable, ByVal iName As String, ByVal ParamArray iProperties() As String) As DataColumn
        Dim lColumn As DataColumn = iTable.Columns.Add(iName, GetType(String))
        For i As Integer = 0 To iProperties.Length - 1 Step 2
            lColumn.ExtendedProperties.Add(iProperties(i), iProperties(i + 1))
        Next
        Return lColumn
    End Function

    <Fact>
    Public Sub TableRoundTripLoadsWritesRemovesAndAddsRows()
        Dim lDoc As New XmlDocument
        lDoc.LoadXml("<doc><row a='1'><x value='p'/><y value='ro'/><z value='q'/></row><row a='2'/><row a='3'/></doc>")
        Dim lTable As New DataTable
        Column(lTable, "a", "XPATH", "/doc/row[$ROWINDEX]/@a")
        ' A composite column joins XPATH1 to XPATH3 with the separator but leaves out the READONLY
        ' XPATH2, so row 1 reads p;q rather than p;ro;q.
        Column(lTable, "xz", "XPATHSEPARATOR", ";", "XPATH1", "/doc/row[$ROWINDEX]/x", "XPATH2", "/doc/row[$ROWINDEX]/y", "XPATH2TYPE", "READONLY", "XPATH3", "/doc/row[$ROWINDEX]/z")
        BExDTA2XMLDoc.XMLDoc2DataTable(lDoc.DocumentElement, lTable, Nothing)
        Assert.Equal(3, lTable.Rows.Count)
        Assert.Equal("p;q", lTable.Rows(0)("xz"))
        ' Row 2 has no x or z, and each missing part reads as the text NULL.
        Assert.Equal("NULL;NULL", lTable.Rows(1)("xz"))

        lTable.Rows(0)("a") = "one"
        lTable.Rows(0)("xz") = "P;Q"
        lTable.Rows(1).Delete()
        lTable.Rows.Add("new", "n1;n2")
        BExDTA2XMLDoc.DataTable2XMLDoc(lTable, lDoc.DocumentElement, Nothing)
        ' The deleted a=2 row is removed, row 3 moves up and gets its NULL parts written as x and
        ' z elements, the READONLY y is never created, and the added row becomes a new row
        ' element.
        Assert.Equal("<doc><row a=""one""><x value=""P"" /><y value=""ro"" /><z value=""Q"" /></row><row a=""3""><x value=""NULL"" /><z value=""NULL"" /></row><row a=""new""><x value=""n1"" /><z value=""n2"" /></row></doc>", lDoc.OuterXml)
    End Sub

    <Fact>
    Public Sub BoundTextBoxCreatesTheMissingNodesOfItsPath()
        Dim lDoc As New XmlDocument
        lDoc.LoadXml("<doc/>")
        Dim lTextBox As New BExBCXPathBoundTextBox
        lTextBox.Text = "kept"
        ' Binding to a path whose nodes are missing clears the text box.
        lTextBox.XPathSetXPathRetrieving("/doc/a/b/@c", lDoc.DocumentElement, Nothing)
        Assert.Equal("", lTextBox.Text)
        ' Setting the text then creates a, b and the c attribute in one go.
        lTextBox.Text = "new"
        Assert.Equal("<doc><a><b c=""new"" /></a></doc>", lDoc.OuterXml)
    End Sub

    <Fact>
    Public Sub PredicatesGiveTheCreatedElementsTheirAttributeAndPosition()
        Dim lDoc As New XmlDocument
        lDoc.LoadXml("<doc xmlns:bi='urn:bi'><cmd/></doc>")
        Dim lNSMgr As New XmlNamespaceManager(lDoc.NameTable)
        lNSMgr.AddNamespace("bi", "urn:bi")
        ' The path is relative to the doc element; the predicate [@name='QUERY'] becomes a name
        ' attribute on the created param.
        BExXMLShared.SetXPATHCreating(lDoc.DocumentElement, lNSMgr, "cmd/bi:param[@name='QUERY']/@value", "Q")
        ' Position 2 first creates an empty row so the new one lands second, and a value for an
        ' element path goes into its value attribute.
        BExXMLShared.SetXPATHCreating(lDoc.DocumentElement, lNSMgr, "/doc/row[2]", "second")
        Assert.Equal("<doc xmlns:bi=""urn:bi""><cmd><bi:param name=""QUERY"" value=""Q"" /></cmd><row /><row value=""second"" /></doc>", lDoc.OuterXml)
        Assert.Equal("Q", BExXMLShared.GetXPATHValueOrDBNULL(lDoc.DocumentElement, lNSMgr, "cmd/bi:param[@name='QUERY']/@value"))
        BExXMLShared.RemoveXPathNodes(lDoc.DocumentElement, lNSMgr, "row")
        Assert.Equal(0, lDoc.SelectNodes("//row").Count)
    End Sub

    <Fact>
    Public Sub ValueOfAnElementIsItsValueAttributeElseItsText()
        Dim lDoc As New XmlDocument
        lDoc.LoadXml("<doc><a value='v'>text</a><b>text</b></doc>")
        ' An element's value attribute wins over its text, and text is used only when there is no
        ' value attribute.
        Assert.Equal("v", BExXMLShared.GetXPATHValueOrDBNULL(lDoc.DocumentElement, Nothing, "a"))
        Assert.Equal("text", BExXMLShared.GetXPATHValueOrDBNULL(lDoc.DocumentElement, Nothing, "b"))
        ' A path with no match, or a null context node, gives DBNull.Value rather than Nothing.
        Assert.Same(DBNull.Value, BExXMLShared.GetXPATHValueOrDBNULL(lDoc.DocumentElement, Nothing, "c"))
        Assert.Same(DBNull.Value, BExXMLShared.GetXPATHValueOrDBNULL(Nothing, Nothing, "a"))
    End Sub

    <Fact>
    Public Sub EvalXPathReplacesOnlyTheGivenArguments()
        Dim lArgs As New Hashtable
        lArgs("ID") = "7"
        ' Only keys in the table are replaced, so $ROWINDEX and $OTHER stay as written; with no
        ' table the path comes back unchanged.
        Assert.Equal("/doc/item[@id='7']/row[$ROWINDEX]/$OTHER", BExXMLShared.EvalXPATH("/doc/item[@id='$ID']/row[$ROWINDEX]/$OTHER", lArgs))
        Assert.Equal("/doc/$ID", BExXMLShared.EvalXPATH("/doc/$ID", Nothing))
    End Sub

    <Fact>
    Public Sub AttributesAreReadWithOrWithoutTheirAtSign()
        Dim lDoc As New XmlDocument
        lDoc.LoadXml("<list type='text' reset='x'/>")
        ' A leading @ in the attribute name is accepted, and a null element returns the default.
        Assert.Equal("text", BExXMLShared.ParseAttrStringVal(lDoc.DocumentElement, "@type", "DropDown"))
        Assert.Equal("DropDown", BExXMLShared.ParseAttrStringVal(Nothing, "@type", "DropDown"))
        ' reset='x' parses as True and a missing attribute gives the default, while StringToBool
        ' reads yes as False and TRUE as True.
        Assert.True(BExXMLShared.ParseAttrBoolVal(lDoc.DocumentElement, "reset", False))
        Assert.True(BExXMLShared.ParseAttrBoolVal(lDoc.DocumentElement, "missing", True))
        Assert.False(BExTypeConversions.StringToBool("yes"))
        Assert.True(BExTypeConversions.StringToBool("TRUE"))
    End Sub
End Class
