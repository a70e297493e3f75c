Imports System.Xml

Namespace BExControls
''' <summary>
''' Column grid bound to the XML data: its rows are read from and written to the row paths of its
''' columns.
''' </summary>
Public Class BExBCXPathBoundColumnGrid
    Inherits BExColumnGrid
    Implements IBExBCXPathBoundControl

    Protected oRootNode As XmlElement
    Protected oNSMGR As XmlNamespaceManager
    Protected oXPATH As String = ""
    Private mMyNode As XmlNode

    Public Property XPathRootNode() As XmlElement
        Get
            Return oRootNode
        End Get
        Set(ByVal Value As XmlElement)
            oRootNode = Value
        End Set
    End Property

    Public Property XPathNSMgr() As XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
        Get
            Return oNSMGR
        End Get
        Set(ByVal Value As XmlNamespaceManager)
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

    Public Sub SetXPathWithFullNode(ByVal lMyNOde As XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
        mMyNode = lMyNOde
    End Sub

    Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
        XPathNSMgr = iNSMGR
        XPathRootNode = iRootNode
        XPath = iXPath
    End Sub

    Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
        XPathSetXPath(iXPath, iRootNode, iNSMGR)
        XPathRetrieveValue()
    End Sub

    Public Sub XPathSetXPathData(ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
        XPathRootNode = iRootNode
        XPathNSMgr = iNSMGR
        If iRetrieving Then XPathRetrieveValue()
    End Sub

    ''' <summary>
    ''' Fills the grid's table with the rows of the document.
    ''' </summary>
    Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
        If oRootNode Is Nothing Then Exit Sub
        BExDTA2XMLDoc.XMLDoc2DataTable(oRootNode, DataTable, oNSMGR)
        ' Bound anew, the grid shows the rows just loaded; Mono's DataGrid keeps the row count
        ' it had when it was bound.
        DataGrid1.DataSource = Nothing
        DataGrid1.DataSource = DataTable
    End Sub

    ''' <summary>
    ''' Writes the grid's rows back to the document.
    ''' </summary>
    Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
        If oRootNode Is Nothing Then Exit Sub
        BExDTA2XMLDoc.DataTable2XMLDoc(DataTable, oRootNode, oNSMGR)
    End Sub
End Class
End Namespace
