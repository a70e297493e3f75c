' Declares the members a control implements to be bound through an XPath string and an
' XmlNamespaceManager to an XML data root, with separate steps for setting the path, setting the
' data, retrieving a value and committing it.
Imports System
Imports System.Xml

Namespace Global
''' <exclude />
Public Interface IBExBCXPathBoundControl
   Sub SetXPathWithFullNode(ByVal lMyNode As XmlNode)

   Property XPathNSMgr() As XmlNamespaceManager
   Property XPath() As String
   Sub XPathSetXPath(ByVal iXPath As String, ByVal iDataRootNode As XmlElement, ByVal iDataNSMgr As XmlNamespaceManager)
   Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iDataRootNode As XmlElement, ByVal iDataNSMgr As XmlNamespaceManager)
   ''' <summary>
   ''' Both flags default to False, so callers may pass only the root element and the namespace
   ''' manager.
   ''' </summary>
   Sub XPathSetXPathData(ByVal iDataRootNode As XmlElement, ByVal iDataNSMgr As XmlNamespaceManager, Optional ByVal iRetrieve As Boolean = False, Optional ByVal iRegistryGet As Boolean = False)
   Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False)
   Sub XPathCommitValue()

End Interface
End Namespace
