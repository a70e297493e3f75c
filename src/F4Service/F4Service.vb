Imports System.Xml

Namespace F4Service
Public Interface IF_F4StandardInterfaces
    ''' <summary>Value help for one value: given the current value, answers the chosen one.</summary>
    Delegate Function F4DialogReturnValueService(ByVal iValue As String, ByVal iOwner As Form) As String
    ''' <summary>Value help for several values, such as {query, cube}.</summary>
    Delegate Function F4DialogReturnValuesService(ByVal iValues As Object(), ByVal iOwner As Form) As Object()
End Interface

''' <summary>
''' Hands the value help services that the library's caller registers to the controls.
''' </summary>
Public Class F4DefaultServiceProvider
    Public Shared ReadOnly DefInstance As New F4DefaultServiceProvider
    Private mServices As New Hashtable

    Public Sub RegisterF4Service(ByVal iKey As String, ByVal iService As [Delegate])
        mServices(iKey) = iService
    End Sub

    ''' <summary>
    ''' The service registered under the key where it is of the asked type, else Nothing.
    ''' </summary>
    Public Function ObtainF4Service(ByVal iKey As String, ByVal iType As Type) As Object
        Dim lService As Object = mServices(iKey)
        If iType.IsInstanceOfType(lService) Then Return lService
        Return Nothing
    End Function

    ''' <summary>
    ''' The service registered under the node's F4 attribute.
    ''' </summary>
    Public Function ObtainF4Service(ByVal iNode As XmlElement, ByVal iType As Type) As Object
        Return ObtainF4Service(iNode.GetAttribute("F4"), iType)
    End Function
End Class
End Namespace
