Imports Dranoto.TMServer.Client.My.Resources
Imports System.Globalization
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None)>  _
Public Class ProxyDictionary
    Inherits DictionaryBase

    ''' <summary>
    ''' The key is NewProxy.Id. A duplicate Id throws TMServerEnablerException and leaves the
    ''' collection unchanged.
    ''' </summary>
    Public Overloads Function Add(ByVal NewProxy As IClientProxy) As String
        If NewProxy Is Nothing Then
            Throw New ArgumentNullException("NewProxy")
        End If
        Dim key As String = NewProxy.Id
        If Not KeyExists(key) Then
            Dictionary.Add(key, NewProxy)
            Add = key
        Else
            Throw New TMServerEnablerException(ExHandler.GetString("ProxyConfigExists"))
        End If

    End Function

    Public Sub Remove(ByVal Key As String)
        Dictionary.Remove(Key)
    End Sub

    Default Public Property Item(ByVal Key As String) As IClientProxy
        Get
            Return CType(Dictionary(Key), IClientProxy)
        End Get
        Set(ByVal Value As IClientProxy)
            ' The setter adds or replaces an entry without the duplicate check that Add performs.
            Dictionary.Item(Key) = Value
        End Set
    End Property

    Public Function KeyExists(ByVal Key As String) As Boolean
        Return Dictionary.Contains(Key)
    End Function

    ''' <summary>
    ''' Get the first proxy configuration in a collection
    ''' </summary>
    ''' <value>The first proxy.</value>
    ''' <remarks>
    ''' Can be extended by adding a parameter ProxyOperations, so we
    ''' can select based on a complete dictionary instead of selecting
    ''' first and then iterate.
    ''' </remarks>
    Public ReadOnly Property FirstProxy() As IClientProxy
        Get
            ' On an empty dictionary MoveNext returns False, and reading Current throws
            ' InvalidOperationException. "First" follows the underlying Hashtable's order, not
            ' insertion order.
            Dim dictEnum As IDictionaryEnumerator = Me.GetEnumerator
            dictEnum.Reset()
            dictEnum.MoveNext()
            Dim config As DictionaryEntry = CType(dictEnum.Current, DictionaryEntry)
            Return CType(config.Value, IClientProxy)
        End Get
    End Property

    ''' <summary>
    ''' Gets the values in a collection
    ''' </summary>
    ''' <value>The values.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Values() As ICollection
        Get
            Return Dictionary.Values
        End Get
    End Property

    ''' <summary>
    ''' Convenience method for returning a key for a particular proxy
    ''' </summary>
    ''' <param name="Proxy">The proxy.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Key(ByVal Proxy As IClientProxy) As String
        Get
            If Proxy Is Nothing Then
                Throw New ArgumentNullException("Proxy")
            End If
            ' This is the proxy's Id, the key that Add uses.
            Return Proxy.Id
        End Get
    End Property

    Public Sub CopyTo(ByVal Array() As IClientProxy, ByVal Index As Integer)
        Dictionary.Values.CopyTo(Array, Index)
    End Sub

End Class
