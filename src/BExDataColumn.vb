Imports System.Xml

''' <summary>
''' A data column that knows the XML data it was loaded from.
''' </summary>
Public Class BExDataColumn
    Inherits DataColumn

    Public Sub New(ByVal iColumnName As String, ByVal iDataType As Type)
        MyBase.New(iColumnName, iDataType)
    End Sub

    Public Property XmlNode() As XmlNode
    Public Property NSMgr() As XmlNamespaceManager
End Class
