<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds a BExConfigurableControl the way a host does: Init with a layout and a data document.
''' </summary>
Public Class Panel
    Public ReadOnly Data As New XmlDocument
    Public ReadOnly NSMgr As XmlNamespaceManager
    Public ReadOnly Control As New BExConfigurableControl

    Public Sub New(ByVal iLayout As String, ByVal iData As String, Optional ByVal iArgs As Hashtable = Nothing)
        Data.LoadXml(iData)
        NSMgr = New XmlNamespaceManager(Data.NameTable)
        ' Tests use the bi prefix in their XPaths, so any data document must declare the same
        ' urn:bi URI.
        NSMgr.AddNamespace("bi", "urn:bi")
        Dim lLayout As New XmlDocument
        lLayout.LoadXml(iLayout)
        Control.Init(lLayout.DocumentElement, Data.DocumentElement, False, NSMgr, Nothing, iArgs)
    End Sub

    Public Function Find(ByVal iName As String) As Control
        ' Searches all descendants and takes the first match; a name that is not found throws
        ' IndexOutOfRangeException.
        Return Control.Controls.Find(iName, True)(0)
    End Function

    Public Function Value(ByVal iXPath As String) As String
        ' Throws NullReferenceException when the path selects no node.
        Return Data.SelectSingleNode(iXPath, NSMgr).Value
    End Function
End Class
