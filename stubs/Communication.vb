' STAND-IN: the connection to the back-end server and its text pool can't be had here. This small
' replacement is offline unless the environment variable BEX_TEXTPOOL_FILE names an XML file of
' text entries, <texts><text program="..." key="...">caption</text></texts>; then it answers from
' that file.
Imports System.Xml

Namespace Communication
    Public Class CommunicationFactory
        ''' <summary>
        ''' True while a text file is set, the stand-in's way of being connected.
        ''' </summary>
        Public Shared ReadOnly Property Connected() As Boolean
            Get
                Return Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable(BExTextPool.cTEXTFILEVARIABLE))
            End Get
        End Property
    End Class

    Public Class BExTextPool
        Public Const cTEXTFILEVARIABLE As String = "BEX_TEXTPOOL_FILE"

        ''' <summary>
        ''' The text the file holds for program and key, else the text given.
        ''' </summary>
        Public Shared Function BWTextReport(ByVal iProgram As String, ByVal iKey As String, ByVal iText As String) As String
            Dim lDoc As New XmlDocument
            lDoc.Load(Environment.GetEnvironmentVariable(cTEXTFILEVARIABLE))
            For Each lEntry As XmlElement In lDoc.DocumentElement.SelectNodes("text")
                If lEntry.GetAttribute("program") = iProgram AndAlso lEntry.GetAttribute("key") = iKey Then
                    Return lEntry.InnerText
                End If
            Next
            Return iText
        End Function
    End Class
End Namespace
