Option Strict On
Option Explicit On

Imports Dranoto.TMServer.Client.My.Resources
Imports System.Resources

''' <summary>
''' Handles the retrieval of resources which contain descriptions of exceptions and error messages.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class ExHandler

    ''' <summary>
    ''' Lookups use the current thread's UI culture, because GetString below passes no culture.
    ''' </summary>
    Private Shared RM As ResourceManager = _
        Exceptions.ResourceManager

    ''' <summary>
    ''' Gets the string.
    ''' </summary>
    ''' <param name="Name">The name.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetString(ByVal Name As String) As String
        ' A missing key returns the key and a note instead of throwing, so error paths always get
        ' some text. A Nothing name is not caught here.
        Try
            GetString = RM.GetString(Name)
            If GetString Is Nothing Then
                GetString = Name & Environment.NewLine & "(The description of the error message could not be found.)"
            End If
        Catch ex As MissingManifestResourceException
            GetString = Name & Environment.NewLine & "(The description of the error message could not be found.)"
        End Try

    End Function

    ''' <summary>
    ''' Prevents a default instance of the <see cref="ExHandler" /> class from being created.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()

    End Sub
End Class

''' <summary>
''' Contains the exceptions resource key
''' </summary>
''' <remarks></remarks>
Module GlobalEx
    ''' <summary>
    ''' This matches the base name that the resource class passes to ResourceManager.
    ''' </summary>
    Public Const c_ExceptionResources As String = "Dranoto.TMServer.Client.Exceptions"
End Module
