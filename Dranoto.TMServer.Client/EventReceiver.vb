Option Explicit On
Option Strict On

Imports Microsoft.Web.Services3
Imports Microsoft.Web.Services3.Messaging

Imports System
Imports System.Runtime.InteropServices

Imports Dranoto.TMServer.Base
Imports Zendaren.Components.Tracing


''' <summary>
''' ClassInterfaceType.None exposes no class interface to COM clients.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>  _
Public Class EventReceiver
    Inherits SoapReceiver

    ''' <summary>
    ''' The definition of a ProgressEvent that handles the reception of 
    ''' progress notifications from the TMLogicServer.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' 
    Public Delegate Sub ProcessProgressEventHandler(ByVal sender As Object,  _
     ByVal e As ProgressEventArgs)

    ''' <summary>
    ''' The definition of a ProcessCompletedEvent that handles the reception of 
    ''' completion notifications from the TMLogicServer.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Delegate Sub ProcessCompletedEventHandler(ByVal sender As Object,  _
        ByVal e As EventArgs)


    Public Event Progress As ProcessProgressEventHandler
    Public Event Completed As ProcessCompletedEventHandler

    ''' <summary>
    ''' A null envelope throws before anything is traced. Every later failure is only traced.
    ''' </summary>
    Protected Overrides Sub Receive(ByVal envelope As Microsoft.Web.Services3.SoapEnvelope)
        If envelope Is Nothing Then
            Throw New ArgumentNullException("envelope")
        End If
        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Received event message")
        ' The Try also wraps the RaiseEvent calls. An exception thrown by a Progress or Completed
        ' subscriber is traced and swallowed, so it never reaches the sender.
        Try
            Dim ea As TMLogicRemoteEventArgs = _
            DirectCast(envelope.GetBodyObject(GetType(TMLogicRemoteEventArgs)), TMLogicRemoteEventArgs)
            ' A null body object, or an event type other than Completed or Progress, is ignored
            ' without a trace.
            If Not ea Is Nothing Then
                Select Case ea.EventType
                    Case TMLogicRemoteEventArgs.TMLogicEventType.Completed
                        CompletedServerEvent()
                    Case TMLogicRemoteEventArgs.TMLogicEventType.Progress
                        ProgressServerEvent(ea.GetEventValueAsShort)
                End Select
            End If
        Catch ex As Exception
            Tracing.Instance.Trace(Tracing.ts.TraceError, ex)
        End Try
        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Done processing event message")
    End Sub

    ''' <summary>
    ''' Received events of type Progress
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Private Sub ProgressServerEvent(ByVal PercentComplete As Short)
        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "EventReceiver.ProgressServerEvent called")
        ' Subscribers run synchronously on the thread that delivered the message.
        RaiseEvent Progress(Me, New ProgressEventArgs(PercentComplete))
    End Sub

    ''' <summary>
    ''' Received events of type Completed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CompletedServerEvent()
        RaiseEvent Completed(Me, New EventArgs())
    End Sub

End Class
