' Event data holding a TMLogicEventType code and a free-form string value. It is marked for
' runtime serialization and also maps to XML under the root TMLogicRemoteEventArgs, with fixed
' element names for both values.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization

Namespace Base

    <Serializable(), XmlRoot(ElementName:="TMLogicRemoteEventArgs", IsNullable:=False, Namespace:="http://www.tmserver.example/schema/TMServer")>
    Public Class TMLogicRemoteEventArgs
        Inherits EventArgs

#Region "Member Variables"

        Protected m_EventType As TMLogicEventType
        ''' <summary>
        ''' Starts as an empty string, so an instance built without a value holds "" rather than
        ''' Nothing.
        ''' </summary>
        Protected m_EventValue As String = ""

#End Region

#Region "Properties"

        <XmlElement(ElementName:="eventType", IsNullable:=False)>
        Public Property EventType() As TMLogicEventType
            Get
                Return m_EventType
            End Get
            Set(ByVal Value As TMLogicEventType)
                m_EventType = Value
            End Set
        End Property

        <XmlElement(ElementName:="eventValue", IsNullable:=True)>
        Public Property EventValue() As String
            Get
                Return m_EventValue
            End Get
            Set(ByVal Value As String)
                m_EventValue = Value
            End Set
        End Property

        ''' <summary>
        ''' CShort parses the string: "42" gives 42, while "", non-numeric text or a number beyond
        ''' the Short range throws. Call it only when a numeric value was supplied.
        ''' </summary>
        Public Function GetEventValueAsShort() As Short
            Return CShort(Me.EventValue)
        End Function

#End Region

#Region "Constructors"

        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor to rebuild an instance.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal ThisEventType As TMLogicEventType)
            EventType = ThisEventType
        End Sub

        Public Sub New(ByVal ThisEventType As TMLogicEventType, ByVal ThisEventValue As String)
            EventType = ThisEventType
            EventValue = ThisEventValue
        End Sub

#End Region

        ''' <summary>
        ''' Starting is 0, so an instance made by the parameterless constructor reports Starting.
        ''' </summary>
        Public Enum TMLogicEventType
            Starting
            Progress
            Completed
        End Enum

    End Class

End Namespace
