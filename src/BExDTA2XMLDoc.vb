' Copies rows between a DataTable and an XML document, driven by XPath strings kept in each
' column's ExtendedProperties: "XPATH", or numbered "XPATH1" to "XPATH100" with an optional
' matching "TYPE" entry of "READONLY", plus an "XPATHSEPARATOR" for values spread over several
' nodes. Each path contains the token "[$ROWINDEX]"; the part before it selects the repeated row
' nodes and the part after it locates the value inside one row. DataTable2XMLDoc writes each
' non-null cell through BExXMLShared.SetXPATHCreating with the token replaced by the 1-based row
' number, then deletes surplus row nodes. XMLDoc2DataTable clears the table and rebuilds one row
' per matched node, converting text with ParseType.
Imports System
Imports System.Xml
Imports System.Collections
Imports System.Data

Public Class BExDTA2XMLDoc

    ''' <summary>
    ''' When writing, this placeholder is replaced by the 1-based row position; when reading, it is
    ''' the point where the row path is split from the cell path.
    ''' </summary>
    Const cROWINDEX As String = "$ROWINDEX"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Removes one detached row per call and then recurses, because removing a row inside For Each
    ''' invalidates the enumerator; the recursion ends on the first pass that finds no such row.
    ''' </summary>
    Private Shared Sub RemoveDetached(ByVal iDTA As DataTable)
        Dim lRow As DataRow
        Dim removed As Boolean = False
        For Each lRow In iDTA.Rows
            If lRow.RowState = DataRowState.Detached Then
                iDTA.Rows.Remove(lRow)
                removed = True
                Exit For
            End If
        Next
        If removed Then
            RemoveDetached(iDTA)
        End If
    End Sub

    Public Shared Sub DataTable2XMLDoc(ByVal iDTA As DataTable, ByVal cXML As XmlNode, _
                                     ByVal iNSMgr As XmlNamespaceManager)
        Dim lXPATH As String

        Dim lStrXPATH As String
        Dim lRowCounter As Integer = 0

        ' Detached rows are dropped and changes accepted first, so the row loop below sees only
        ' rows that belong to the table.
        RemoveDetached(iDTA)
        iDTA.AcceptChanges()

        Trace.Assert(iDTA.Columns.Count > 0)
        lXPATH = String.Empty
        Dim lDC As DataColumn
        ' Finds the first column with a usable path: its plain XPATH, or else its first
        ' non-READONLY numbered XPATHn, with the search over n stopping at the first empty entry.
        ' This path is used later to find and delete surplus row nodes.
        For Each lDC In iDTA.Columns
            lXPATH = lDC.ExtendedProperties("XPATH")
            If lXPATH <> String.Empty Then
                Exit For
            Else
                Dim i As Integer
                For i = 1 To 100
                    lStrXPATH = lDC.ExtendedProperties("XPATH" & i.ToString)
                    If lStrXPATH = String.Empty Then
                        Exit For
                    Else
                        Dim lTypeXPATH As String = lDC.ExtendedProperties("XPATH" & i.ToString & "TYPE")
                        If lTypeXPATH Is Nothing OrElse lTypeXPATH <> "READONLY" Then
                            lXPATH = lDC.ExtendedProperties("XPATH" & i)
                            Exit For
                        End If
                    End If
                Next
                If lXPATH <> String.Empty Then Exit For
            End If
        Next
        Dim lRow As DataRow
        For Each lRow In iDTA.Rows
            Dim lColCounter As Integer = 0

            lRowCounter = lRowCounter + 1

            For Each lDC In iDTA.Columns

                ' Null cells are skipped, so any value the document already holds at that path
                ' stays as it is.
                If lRow.RowState <> DataRowState.Detached AndAlso Not lRow.IsNull(lColCounter) Then
                    Dim lStringValueToSet As String
                    If lDC.DataType Is GetType(Boolean) Then
                        ' Boolean cells pass through HelperFunctions.IIfString with "X" for True
                        ' and an empty string for False; other types go through CStr.
                        lStringValueToSet = HelperFunctions.IIfString(CBool(lRow(lColCounter)), "X", "")
                    Else
                        lStringValueToSet = CStr(lRow(lColCounter))
                    End If

                    If CStr(lDC.ExtendedProperties("XPATHSEPARATOR")) <> String.Empty Then
                        ' With a separator, the cell holds several parts. For example, "10;20;30"
                        ' split on ";", with XPATH1 and XPATH3 writable and XPATH2 READONLY,
                        ' writes "10" to XPATH1 and "20" to XPATH3; "30" is dropped because only
                        ' Math.Min(2, 3) = 2 parts are assigned.
                        Dim lStrArray As String() = lStringValueToSet.Split(New String() {lDC.ExtendedProperties("XPATHSEPARATOR")}, StringSplitOptions.None)
                        Dim lArrXPATH As New ArrayList
                        Dim lCntAssignedXPATHS As Integer = 0
                        For i As Integer = 1 To 100
                            Dim lStrXPATHItem As String = lDC.ExtendedProperties("XPATH" & i.ToString)
                            If lStrXPATHItem = String.Empty Then
                                Exit For
                            Else
                                Dim lTypeXPATH As String = lDC.ExtendedProperties("XPATH" & i.ToString & "TYPE")
                                If lTypeXPATH <> "READONLY" Then
                                    lCntAssignedXPATHS += 1
                                    lArrXPATH.Add(lStrXPATHItem)
                                End If
                            End If
                        Next
                        Dim lCntAssigned As Integer = 0
                        lCntAssigned = Math.Min(lCntAssignedXPATHS, lStrArray.Length)
                        For lIdxValue As Integer = 0 To lCntAssigned - 1
                            Dim lStrXPATHInner As String = lArrXPATH.Item(lIdxValue)
                            Dim lValueToSet As String = lStrArray.GetValue(lIdxValue)
                            lStrXPATHInner = lStrXPATHInner.Replace(cROWINDEX, lRowCounter.ToString)
                            BExXMLServices.BExXMLShared.SetXPATHCreating(cXML, iNSMgr, lStrXPATHInner, lValueToSet)
                        Next
                    Else
                        lStrXPATH = lDC.ExtendedProperties("XPATH")
                        If lStrXPATH <> String.Empty Then
                            ' For the second row, "xd:rows/xd:row[$ROWINDEX]/xd:qty" becomes
                            ' "xd:rows/xd:row[2]/xd:qty".
                            lStrXPATH = lStrXPATH.Replace(cROWINDEX, lRowCounter.ToString)
                            BExXMLServices.BExXMLShared.SetXPATHCreating(cXML, iNSMgr, lStrXPATH, lStringValueToSet)
                        End If
                    End If
                End If
                lColCounter += 1
            Next
        Next lRow
        'delete remaining rows (if any)
        lRowCounter += 1
        ' The path found above must contain "[$ROWINDEX]", since IndexOf returning -1 makes
        ' Substring throw. lRowCounter is now one past the last row written, so with three rows
        ' the probe is "xd:rows/xd:row[4]". Each removal moves the next sibling into position 4,
        ' and the loop keeps deleting until no fourth row node remains.
        Dim lXPathFirstValue As String = lXPATH.Substring(0, lXPATH.IndexOf("[" & cROWINDEX & "]"))
        lXPathFirstValue = lXPathFirstValue & "[" & lRowCounter.ToString & "]"
        Do While Not (cXML.SelectSingleNode(lXPathFirstValue, iNSMgr) Is Nothing)
            Dim lNode As XmlNode = cXML.SelectSingleNode(lXPathFirstValue, iNSMgr)
            lNode.ParentNode.RemoveChild(lNode)
        Loop
    End Sub


    Public Shared Sub XMLDoc2DataTable(ByVal iXML As XmlNode, ByVal iDta As DataTable, _
                                     ByVal iNSMgr As XmlNamespaceManager)
        Dim lDC As DataColumn
        For Each lDC In iDta.Columns
            ' Each BExDataColumn is given the XML node and namespace manager before any rows are
            ' loaded.
            If TypeOf (lDC) Is BExDataColumn Then
                CType(lDC, BExDataColumn).XmlNode = iXML
                CType(lDC, BExDataColumn).NSMgr = iNSMgr
            End If
        Next
        ' Clearing and accepting first makes the rebuilt rows the table's only content;
        ' BeginLoadData suspends notifications and constraint checks until EndLoadData.
        iDta.Clear()
        iDta.AcceptChanges()
        iDta.BeginInit()
        iDta.BeginLoadData()
        Dim lXPathFirstValue As String
        Dim lXPATH As String = Nothing
        Dim lXPathDC As DataColumn
        For Each lXPathDC In iDta.Columns
            lXPATH = lXPathDC.ExtendedProperties("XPATH")
            If lXPATH <> String.Empty Then
                Exit For
            Else
                Dim i As Integer
                For i = 1 To 100
                    Dim lStrXPATH As String = lXPathDC.ExtendedProperties("XPATH" & i.ToString)
                    If lStrXPATH = String.Empty Then
                        Exit For
                    Else
                        Dim lTypeXPATH As String = lXPathDC.ExtendedProperties("XPATH" & i.ToString & "TYPE")
                        If lTypeXPATH Is Nothing OrElse lTypeXPATH <> "READONLY" Then
                            lXPATH = lXPathDC.ExtendedProperties("XPATH" & i)
                            Exit For
                        End If
                    End If
                Next
                If lXPATH <> String.Empty Then Exit For
            End If
        Next
        ' Together, the two assertions require that a path was found and that it contains
        ' "[$ROWINDEX]" after its first character.
        Trace.Assert(lXPATH <> String.Empty, "$ no xpath column in grid")
        Trace.Assert(lXPATH.IndexOf("[" & cROWINDEX & "]") > 0)
        lXPathFirstValue = lXPATH.Substring(0, lXPATH.IndexOf("[" & cROWINDEX & "]"))
        ' For example, "xd:rows/xd:row[$ROWINDEX]/xd:qty" selects every "xd:rows/xd:row" node, and
        ' each of them becomes one DataRow in document order.
        Dim lNodeL As XmlNodeList = iXML.SelectNodes(lXPathFirstValue, iNSMgr)
        Dim lRowCounter As Integer = 1

        For Each lXMLElement As XmlElement In lNodeL
            Dim lRowToAdd As DataRow = iDta.NewRow
            For Each lDC In iDta.Columns

                ' The number column receives the 1-based row position rather than an XML value.
                If lDC.ColumnName = BExColumnGrid.cNumberColName Then
                    lRowToAdd(lDC.Ordinal) = lRowCounter
                Else
                    ' A separated column is read back as one joined string. Each non-READONLY
                    ' XPATHn, up to the first empty one, is evaluated relative to the row node,
                    ' and a missing node contributes the literal "NULL". The parts are then joined
                    ' with the separator, giving for example "10;NULL" when only the first of two
                    ' nodes exists.
                    Dim lXPATHSep As String = lDC.ExtendedProperties("XPATHSEPARATOR")
                    Dim lValue As String
                    If lXPATHSep <> String.Empty Then
                        Dim lArrXPATH As New ArrayList()
                        Dim lStrArray As New ArrayList
                        Dim lCntAssignedXPATHS As Integer = 0
                        For i As Integer = 1 To 100
                            Dim lStrXPATH As String = lDC.ExtendedProperties("XPATH" & i.ToString)
                            Dim lTypeXPATH As String = lDC.ExtendedProperties("XPATH" & i.ToString & "TYPE")
                            If lTypeXPATH Is Nothing OrElse lTypeXPATH <> "READONLY" Then
                                Dim lValue2AddInit As String = "NULL"
                                If lStrXPATH = String.Empty Then
                                    Exit For
                                End If
                                Trace.Assert(lStrXPATH.IndexOf("[" & cROWINDEX & "]") > 0)
                                ' Cuts past "[$ROWINDEX]/" to get the path relative to the row
                                ' node; for "xd:rows/xd:row[$ROWINDEX]/xd:price" this yields
                                ' "xd:price".
                                Dim lRowRelativeXPath As String = lStrXPATH.Substring(lStrXPATH.IndexOf("[" & cROWINDEX & "]") + ("[" & cROWINDEX & "]" & "/").Length)
                                Dim lFoundNode2 As XmlNode = lXMLElement.SelectSingleNode(lRowRelativeXPath, iNSMgr)
                                If lFoundNode2 Is Nothing Then
                                Else
                                    If (TypeOf lFoundNode2 Is XmlAttribute) Then
                                        Dim lAttr As XmlAttribute = CType(lFoundNode2, XmlAttribute)
                                        lValue2AddInit = lAttr.Value
                                    Else
                                        Dim lElement As XmlElement = CType(lFoundNode2, XmlElement)
                                        ' An element's value comes from its "value" attribute
                                        ' rather than its text, while an attribute node supplies
                                        ' its own value.
                                        lValue2AddInit = lElement.GetAttribute("value")
                                    End If
                                End If
                                lCntAssignedXPATHS = i
                                lArrXPATH.Add(lRowRelativeXPath)
                                lStrArray.Add(lValue2AddInit)
                            End If
                        Next

                        lValue = ""
                        For lIdxValue As Integer = 0 To lArrXPATH.Count - 1
                            Dim lCurrentValue As String = CType(lStrArray.Item(lIdxValue), String)
                            lValue = lValue & lCurrentValue & lXPATHSep
                        Next
                        ' The loop appends a separator after every part, so the final one is
                        ' trimmed here.
                        If lValue.EndsWith(lXPATHSep) Then
                            lValue = lValue.Substring(0, lValue.Length - lXPATHSep.Length)
                        End If
                        lRowToAdd(lDC.Ordinal) = ParseType(lDC.DataType, lValue)
                    Else
                        Dim lColXPath As String = lDC.ExtendedProperties("XPATH")

                        If lColXPath = String.Empty Then
                            lRowToAdd(lDC.Ordinal) = Convert.DBNull
                        Else
                            Dim lRowRelativeXPath As String
                            ' this is sample xpathfirstvalue
                            ' xd>grid_view[$ROWINDEX]/articles[$ROWINDEX]
                            ' we will look up the article xpath
                            Trace.Assert(lColXPath.IndexOf("[" & cROWINDEX & "]") > 0)
                            lRowRelativeXPath = lColXPath.Substring(lColXPath.IndexOf("[" & cROWINDEX & "]") + ("[" & cROWINDEX & "]" & "/").Length)
                            Dim lFoundNode As XmlNode = lXMLElement.SelectSingleNode(lRowRelativeXPath, iNSMgr)
                            ' Continue For moves on to the next column, leaving this column at the
                            ' new row's default when the row node lacks the value.
                            If lFoundNode Is Nothing Then
                                Continue For
                            End If

                            If (TypeOf lFoundNode Is XmlAttribute) Then
                                Dim lAttr As XmlAttribute = CType(lFoundNode, XmlAttribute)
                                lValue = lAttr.Value
                            Else
                                Dim lElement As XmlElement = CType(lFoundNode, XmlElement)
                                lValue = lElement.GetAttribute("value")
                            End If

                            lRowToAdd(lDC.Ordinal) = ParseType(lDC.DataType, lValue)
                        End If
                    End If

                End If
            Next
            ' This counter feeds the number column, so it advances once per matched node.
            lRowCounter += 1
            iDta.Rows.Add(lRowToAdd)
        Next
        iDta.EndLoadData()
        iDta.EndInit()
        ' Any exception from AcceptChanges is caught and ignored, and the method returns normally.
        Try
            iDta.AcceptChanges()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Converts text to Int32, to Boolean through BExTypeConversions.StringToBool, or to String.
    ''' Null input and any conversion exception give DBNull, so "NULL" or "abc" in an Int32 column
    ''' becomes DBNull. A type that matches no branch makes the function return Nothing.
    ''' </summary>
    Public Shared Function ParseType(ByVal iType As Type, ByVal iVal As String) As Object
        Try
            If iVal Is Nothing Then
                Return Convert.DBNull
            End If
            If iType Is GetType(Int32) Then
                Return Int32.Parse(iVal)
            End If

            If iType Is GetType(Boolean) Then
                Return BExTypeConversions.StringToBool(iVal)
            End If

            If iType Is GetType(String) Then
                Return iVal
            End If
        Catch ex As Exception
            Return Convert.DBNull
        End Try

    End Function
End Class
