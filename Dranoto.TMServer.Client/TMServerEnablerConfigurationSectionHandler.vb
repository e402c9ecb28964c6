Imports System.Xml
Imports System.Xml.Serialization
Imports System.Configuration
Imports System.IO

''' <summary>
''' This class handles the parsing of the custom configuration 
''' information provided for the TMServerEnabler. It inherits from the  
''' IConfigurationSectionHandler interface, and is responsible for  
''' implementing the Create method, by parsing an XML fragment containing 
''' server configuration information.
''' </summary>
''' <remarks></remarks>

Public Class TMServerEnablerConfigurationSectionHandler
    Implements System.Configuration.IConfigurationSectionHandler

    ''' <summary>
    ''' The parent and configContext arguments are ignored, so each section is read on its own and
    ''' inherits nothing from parent configuration files.
    ''' </summary>
    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements  _
    System.Configuration.IConfigurationSectionHandler.Create

        ' The section element must be named Dranoto.TMServer.Client to match the XmlRoot below,
        ' otherwise Deserialize throws InvalidOperationException.
        Dim aSerializer As XmlSerializer = New XmlSerializer(GetType(TMServerEnablerInfo))

        'Deserialize into a TMServerEnablerInfoObject

        Return aSerializer.Deserialize(New XmlNodeReader(section))

    End Function


End Class

''' <summary>
''' This class represents the schema of the Dranoto.TMServerEnablerInfo type, 
''' which contains the information necessary to implement event handling.
''' </summary>
''' <remarks></remarks>

<Serializable(),  _
 XmlRoot(ElementName:="Dranoto.TMServer.Client", IsNullable:=True)>  _
Public Class TMServerEnablerInfo

    ''' <summary>
    ''' This stays 0 when the section has no eventReceiverPort element.
    ''' </summary>
    Protected m_EventReceiverPort As Integer

    ''' <summary>
    ''' Port that TMServerEnabler will open to listen for event notifications
    ''' </summary>
    ''' <remarks></remarks>

    <XmlElement(ElementName:="eventReceiverPort", IsNullable:=False, Type:=GetType(Integer))>  _
    Public Property EventReceiverPort() As Integer
        Get
            Return Me.m_EventReceiverPort
        End Get
        Set(ByVal value As Integer)
            Me.m_EventReceiverPort = value
        End Set
    End Property

End Class
