Imports System.Xml
Imports System.Text.RegularExpressions

Namespace BExXMLServices
''' <summary>
''' XPath services shared by every bound control: reading a value, writing one while creating the
''' missing nodes on the way, and reading layout attributes.
''' </summary>
Public Class BExXMLShared

    ''' <summary>
    ''' Replaces each $NAME whose NAME is a key of iArgs by that key's value. Other placeholders,
    ''' such as $ROWINDEX, pass through untouched.
    ''' </summary>
    Public Shared Function EvalXPATH(ByVal iXPath As String, ByVal iArgs As Hashtable) As String
        If iArgs Is Nothing OrElse String.IsNullOrEmpty(iXPath) Then Return iXPath
        Return Regex.Replace(iXPath, "\$(\w+)", Function(m As Match) If(iArgs.ContainsKey(m.Groups(1).Value), CStr(iArgs(m.Groups(1).Value)), m.Value))
    End Function

    ''' <summary>
    ''' An attribute gives its value, an element its "value" attribute or, without one, its inner
    ''' text. DBNull where nothing is selected.
    ''' </summary>
    Public Shared Function GetXPATHValueOrDBNULL(ByVal iRoot As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iXPath As String) As Object
        If iRoot Is Nothing OrElse String.IsNullOrEmpty(iXPath) Then Return DBNull.Value
        Dim lNode As XmlNode = iRoot.SelectSingleNode(iXPath, iNSMgr)
        If lNode Is Nothing Then Return DBNull.Value
        If TypeOf lNode Is XmlElement Then
            Dim lElement As XmlElement = CType(lNode, XmlElement)
            If lElement.HasAttribute("value") Then Return lElement.GetAttribute("value")
            Return lElement.InnerText
        End If
        Return lNode.Value
    End Function

    ''' <summary>
    ''' Sets the value at the path; each missing step is created on the way. An element as target
    ''' takes the value in its "value" attribute.
    ''' </summary>
    Public Shared Sub SetXPATHCreating(ByVal iRoot As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iXPath As String, ByVal iValue As String)
        Dim lNode As XmlNode = iRoot.SelectSingleNode(iXPath, iNSMgr)
        If lNode Is Nothing Then
            lNode = iRoot
            If iXPath.StartsWith("/") AndAlso Not TypeOf iRoot Is XmlDocument Then lNode = iRoot.OwnerDocument
            For Each lStep As String In SplitSteps(iXPath)
                Dim lNext As XmlNode = lNode.SelectSingleNode(lStep, iNSMgr)
                If lNext Is Nothing Then lNext = CreateStep(lNode, iNSMgr, lStep)
                lNode = lNext
            Next
        End If
        If TypeOf lNode Is XmlElement Then
            CType(lNode, XmlElement).SetAttribute("value", iValue)
        Else
            lNode.Value = iValue
        End If
    End Sub

    ''' <summary>
    ''' Removes every node the path selects.
    ''' </summary>
    Public Shared Sub RemoveXPathNodes(ByVal iRoot As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iXPath As String)
        Dim lNodes As New ArrayList
        For Each lNode As XmlNode In iRoot.SelectNodes(iXPath, iNSMgr)
            lNodes.Add(lNode)
        Next
        For Each lNode As XmlNode In lNodes
            If TypeOf lNode Is XmlAttribute Then
                CType(lNode, XmlAttribute).OwnerElement.Attributes.Remove(CType(lNode, XmlAttribute))
            Else
                lNode.ParentNode.RemoveChild(lNode)
            End If
        Next
    End Sub

    Public Shared Function ParseAttrStringVal(ByVal iNode As XmlNode, ByVal iName As String, ByVal iDefault As String) As String
        If iNode Is Nothing OrElse iNode.Attributes Is Nothing Then Return iDefault
        Dim lAttr As XmlNode = iNode.Attributes.GetNamedItem(iName.TrimStart("@"c))
        If lAttr Is Nothing Then Return iDefault
        Return lAttr.Value
    End Function

    Public Shared Function ParseAttrBoolVal(ByVal iNode As XmlNode, ByVal iName As String, ByVal iDefault As Boolean) As Boolean
        Dim lValue As String = ParseAttrStringVal(iNode, iName, Nothing)
        If lValue Is Nothing Then Return iDefault
        Return BExTypeConversions.StringToBool(lValue)
    End Function

    ''' <summary>
    ''' Splits a path at the slashes that stand outside predicates and quotes.
    ''' </summary>
    Private Shared Function SplitSteps(ByVal iXPath As String) As ArrayList
        Dim lSteps As New ArrayList
        Dim lStep As String = ""
        Dim lDepth As Integer = 0
        Dim lQuote As Char = Nothing
        For Each lChar As Char In iXPath
            If lQuote <> Nothing Then
                If lChar = lQuote Then lQuote = Nothing
            ElseIf lChar = "'"c OrElse lChar = """"c Then
                lQuote = lChar
            ElseIf lChar = "["c Then
                lDepth += 1
            ElseIf lChar = "]"c Then
                lDepth -= 1
            ElseIf lChar = "/"c AndAlso lDepth = 0 Then
                If lStep <> "" Then lSteps.Add(lStep)
                lStep = ""
                Continue For
            End If
            lStep &= lChar
        Next
        If lStep <> "" Then lSteps.Add(lStep)
        Return lSteps
    End Function

    ''' <summary>
    ''' Creates one step under iParent: an attribute for "@a", else an element, which takes the
    ''' attributes of its [@name='v'] predicates. A positional [n] creates siblings until the n-th
    ''' exists.
    ''' </summary>
    Private Shared Function CreateStep(ByVal iParent As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iStep As String) As XmlNode
        Dim lDoc As XmlDocument = If(TypeOf iParent Is XmlDocument, CType(iParent, XmlDocument), iParent.OwnerDocument)
        Dim lName As String = iStep
        Dim lPosition As Integer = 1
        Dim lAttributes As New ArrayList
        Dim lSelect As String
        If iStep.IndexOf("["c) > 0 Then lName = iStep.Substring(0, iStep.IndexOf("["c))
        lSelect = lName
        For Each lPredicate As Match In Regex.Matches(iStep.Substring(lName.Length), "\[\s*(?:(\d+)|@([\w:.-]+)\s*=\s*(?:'([^']*)'|""([^""]*)""))\s*\]")
            If lPredicate.Groups(1).Success Then
                lPosition = Integer.Parse(lPredicate.Groups(1).Value)
            Else
                lAttributes.Add(lPredicate)
                lSelect &= lPredicate.Value
            End If
        Next
        If lName.StartsWith("@") Then
            Dim lAttribute As XmlAttribute = lDoc.CreateAttribute(Prefix(lName.Substring(1)), LocalName(lName.Substring(1)), NamespaceOf(lName.Substring(1), iNSMgr))
            Return CType(iParent, XmlElement).Attributes.Append(lAttribute)
        End If
        Dim lElement As XmlElement = Nothing
        Dim lCount As Integer = iParent.SelectNodes(lSelect, iNSMgr).Count
        Do While lCount < lPosition
            lElement = lDoc.CreateElement(Prefix(lName), LocalName(lName), NamespaceOf(lName, iNSMgr))
            For Each lPredicate As Match In lAttributes
                Dim lAttrName As String = lPredicate.Groups(2).Value
                Dim lAttribute As XmlAttribute = lDoc.CreateAttribute(Prefix(lAttrName), LocalName(lAttrName), NamespaceOf(lAttrName, iNSMgr))
                lAttribute.Value = lPredicate.Groups(3).Value & lPredicate.Groups(4).Value
                lElement.Attributes.Append(lAttribute)
            Next
            iParent.AppendChild(lElement)
            lCount += 1
        Loop
        Return lElement
    End Function

    Private Shared Function Prefix(ByVal iName As String) As String
        If iName.IndexOf(":"c) < 0 Then Return ""
        Return iName.Substring(0, iName.IndexOf(":"c))
    End Function

    Private Shared Function LocalName(ByVal iName As String) As String
        Return iName.Substring(iName.IndexOf(":"c) + 1)
    End Function

    Private Shared Function NamespaceOf(ByVal iName As String, ByVal iNSMgr As XmlNamespaceManager) As String
        If Prefix(iName) = "" OrElse iNSMgr Is Nothing Then Return ""
        Return iNSMgr.LookupNamespace(Prefix(iName))
    End Function
End Class

''' <summary>
''' An XML document that can show itself through a local file.
''' </summary>
Public Class BExXMLDoc
    Inherits XmlDocument

    ''' <summary>
    ''' Saves the document to a new local file and answers that file's file:// URL.
    ''' </summary>
    Public Function AsLocalURL() As String
        Dim lFile As String = IO.Path.Combine(IO.Path.GetTempPath(), BExGUID.GetGuid25 & ".xml")
        Save(lFile)
        Return New Uri(lFile).AbsoluteUri
    End Function
End Class
End Namespace
