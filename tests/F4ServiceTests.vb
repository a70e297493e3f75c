Imports com.sap.bi.et.common.F4Service
Imports com.sap.bi.et.common.BExControls.BExBCXPath

Public Class F4ServiceTests
    ''' <summary>
    ''' Find answers an empty array when no control has that name, and indexing it then throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Shared Sub Click(ByVal iControl As Control, ByVal iButton As String)
        CType(iControl.Controls.Find(iButton, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub TextF4ButtonTakesTheServicesAnswerOrRaisesStartF4()
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:TEST", New IF_F4StandardInterfaces.F4DialogReturnValueService(Function(iValue, iOwner) iValue & "+help"))
        Dim lPanel As New Panel("<layout><textf4 NAME='f' F4='F4:TEST' XPATH='/doc/@f'/><textf4 NAME='n' F4='F4:NONE' XPATH='/doc/@n'/></layout>", "<doc f='a' n='b'/>")
        ' The service is unregistered right after the panel is built. ObtainF4Service answers
        ' Nothing for a Nothing entry, so the a+help answer below shows that the control holds the
        ' delegate it obtained while it was being built. Clearing the entry also keeps this shared
        ' provider from leaking into other tests.
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:TEST", Nothing)
        Click(lPanel.Find("f"), "btnMore")
        Assert.Equal("a+help", lPanel.Find("f").Text)
        Assert.Equal("a+help", lPanel.Value("/doc/@f"))

        ' F4:NONE has no registered service, so clicking is expected to raise StartF4 with the
        ' inner TextBox, which still holds the current value b.
        Dim lRaisedWith As TextBox = Nothing
        AddHandler CType(lPanel.Find("n"), BExBCXPathBoundTextBoxF4).StartF4, Sub(iSender, iBox) lRaisedWith = iBox
        Click(lPanel.Find("n"), "btnMore")
        Assert.Equal("b", lRaisedWith.Text)
    End Sub

    <Fact>
    Public Sub TextF4WithNoValueStartsEmptyOrFromItsDefault()
        Dim lPanel As New Panel("<layout><textf4 NAME='u' XPATH='/d/unset/@v'/><textf4 NAME='f' DEFAULT='x' XPATH='/d/@f'/></layout>", "<d/>")
        Assert.Equal("", lPanel.Find("u").Text)
        Assert.Equal("x", lPanel.Find("f").Text)
        ' Validation creates the missing unset element with an empty v attribute, one step at a
        ' time along the path, and writes the default x to @f.
        Assert.True(lPanel.Control.ValidateInput())
        Assert.Equal("<d f=""x""><unset v="""" /></d>", lPanel.Data.OuterXml)

        ' Bound anew, the box reads the document's value before it writes anything.
        Dim lF4 As BExBCXPathBoundTextBoxF4 = lPanel.Find("f")
        ' Rebound to the now existing empty attribute, the box shows "" and writes nothing, so its
        ' DEFAULT x does not spill into that path.
        lF4.XPathSetXPathRetrieving("/d/unset/@v", lPanel.Data.DocumentElement, Nothing)
        Assert.Equal("", lF4.Text)
        Assert.Equal("<d f=""x""><unset v="""" /></d>", lPanel.Data.OuterXml)
    End Sub

    <Fact>
    Public Sub TextF4JoinsAndSplitsItsWritablePaths()
        ' XPATH2TYPE='READONLY' leaves path 2 out of the joined text, and XPATHSEPARATOR is the
        ' two-character "; ".
        Dim lPanel As New Panel("<layout><textf4 NAME='s' XPATHSEPARATOR='; ' XPATH1='/doc/a/@v' XPATH2='/doc/b/@v' XPATH2TYPE='READONLY' XPATH3='/doc/c/@v'/></layout>",
                                "<doc><a v='1'/><b v='2'/><c v='3'/></doc>")
        Assert.Equal("1; 3", lPanel.Find("s").Text)
        ' Setting the text splits it at the separator and writes x and y to the two writable
        ' paths, a and c. The read-only b keeps 2.
        lPanel.Find("s").Text = "x; y"
        Assert.Equal("<doc><a v=""x"" /><b v=""2"" /><c v=""y"" /></doc>", lPanel.Data.OuterXml)
    End Sub

    <Fact>
    Public Sub QueryAndViewButtonsAskTheirServices()
        ' The multi-value service appends "2" to the first value it receives. The expected Q2
        ' therefore shows that the query value Q is passed first, and C2 replaces the cube.
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:OD:QUCU", New IF_F4StandardInterfaces.F4DialogReturnValuesService(Function(iValues, iOwner) New Object() {iValues(0) & "2", "C2"}))
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:OD:QV", New IF_F4StandardInterfaces.F4DialogReturnValueService(Function(iValue, iOwner) "V2"))
        Dim lPanel As New Panel("<layout><queryviewxorquery NAME='q' XPATH='/doc/cmd'/></layout>",
                                "<doc xmlns:bi='urn:bi'><cmd value='QUERY'><bi:param name='QUERY' value='Q'/><bi:param name='INFOCUBE' value='C'/></cmd></doc>")
        ' Both services are unregistered before the clicks, so they are expected to be obtained
        ' while the panel is built.
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:OD:QUCU", Nothing)
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:OD:QV", Nothing)

        Click(lPanel.Find("q"), "btnOpenBWQuery")
        Assert.Equal("Q2", lPanel.Value("/doc/cmd/bi:param[@name='QUERY']/@value"))
        Assert.Equal("C2", lPanel.Value("/doc/cmd/bi:param[@name='INFOCUBE']/@value"))

        ' The view button switches cmd to QUERY_VIEW and writes the view parameter. The QUERY and
        ' INFOCUBE parameters are removed, which leaves exactly one bi:param.
        Click(lPanel.Find("q"), "btnOpenBWView")
        Assert.Equal("QUERY_VIEW", lPanel.Value("/doc/cmd/@value"))
        Assert.Equal("V2", lPanel.Value("/doc/cmd/bi:param[@name='QUERY_VIEW']/@value"))
        Assert.Equal(1, lPanel.Data.SelectNodes("/doc/cmd/bi:param", lPanel.NSMgr).Count)
    End Sub

    <Fact>
    Public Sub CaptionsComeFromTheBackEndTextsWhenConnected()
        Const cLayout As String = "<layout><label NAME='l' CAPTION='Own' TEXTPROGRAM='P' TEXTKEY='K'/><label NAME='o' CAPTION='Other' TEXTPROGRAM='P' TEXTKEY='X'/></layout>"
        Dim lFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(lFile, "<texts><text program='P' key='K'>From back-end</text></texts>")
        ' A non-empty BEX_TEXTPOOL_FILE makes CommunicationFactory.Connected true, and
        ' BWTextReport then reads captions from that file.
        Environment.SetEnvironmentVariable("BEX_TEXTPOOL_FILE", lFile)
        Dim lConnected As New Panel(cLayout, "<doc/>")
        ' The variable is cleared right after building, so the captions must be fetched during
        ' construction. Label o has key X, which the file lacks, so it falls back to its own
        ' CAPTION.
        Environment.SetEnvironmentVariable("BEX_TEXTPOOL_FILE", Nothing)
        Assert.Equal("From back-end", lConnected.Find("l").Text)
        Assert.Equal("Other", lConnected.Find("o").Text)
        ' With no variable set, the label keeps its own CAPTION.
        Assert.Equal("Own", New Panel(cLayout, "<doc/>").Find("l").Text)
    End Sub

    <Fact>
    Public Sub XMLBrowserShowsTheDocumentThroughALocalFile()
        Dim lDoc As New BExXMLServices.BExXMLDoc
        lDoc.LoadXml("<doc><a/></doc>")
        ' Mono's WebBrowser has no page engine here, so what is left to see is the file navigated to.
        Dim lBefore As String() = IO.Directory.GetFiles(IO.Path.GetTempPath(), "*.xml")
        Dim lBrowser As New BExXMLBrowser.XMLBrowser
        lBrowser.SetXMLDoc(lDoc)
        ' Except removes the temp .xml files that existed before, and Single requires exactly one
        ' new file, the one that SetXMLDoc saved.
        Dim lFile As String = IO.Directory.GetFiles(IO.Path.GetTempPath(), "*.xml").Except(lBefore).Single
        Dim lSaved As New XmlDocument
        lSaved.Load(lFile)
        Assert.Equal(lDoc.OuterXml, lSaved.OuterXml)

        ' AsLocalURL saves to a new GUID-named temp file, and Uri.LocalPath turns the file URL
        ' back into a path that can be loaded.
        Dim lURL As New Uri(lDoc.AsLocalURL)
        Assert.Equal("file", lURL.Scheme)
        lSaved.Load(lURL.LocalPath)
        Assert.Equal(lDoc.OuterXml, lSaved.OuterXml)
    End Sub
End Class
