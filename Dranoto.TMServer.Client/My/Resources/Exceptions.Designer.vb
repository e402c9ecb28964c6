Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class Exceptions
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New()
    End Sub
    
    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Dranoto.TMServer.Client.Exceptions", GetType(Exceptions).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
    
    '<summary>
    '  Looks up a localized string similar to Cannot create proxy. The binary proxy factory has not been created..
    '</summary>
    Friend Shared ReadOnly Property BinaryProxyFactoryNotCreated() As String
        Get
            Return ResourceManager.GetString("BinaryProxyFactoryNotCreated", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The binary proxy has not been created. Call CreateBinaryProxy first..
    '</summary>
    Friend Shared ReadOnly Property BinaryProxyNotCreated() As String
        Get
            Return ResourceManager.GetString("BinaryProxyNotCreated", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to Cannot create proxy of the requested type..
    '</summary>
    Friend Shared ReadOnly Property BinaryTcpUnknownType() As String
        Get
            Return ResourceManager.GetString("BinaryTcpUnknownType", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The client receiver has already been configured..
    '</summary>
    Friend Shared ReadOnly Property EventReceiverAlreadyConfigured() As String
        Get
            Return ResourceManager.GetString("EventReceiverAlreadyConfigured", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The proxy configuration information is invalid..
    '</summary>
    Friend Shared ReadOnly Property InvalidProxyConfig() As String
        Get
            Return ResourceManager.GetString("InvalidProxyConfig", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The proxy configuration information is invalid or does not match the specified proxy type..
    '</summary>
    Friend Shared ReadOnly Property InvalidProxyConfigForType() As String
        Get
            Return ResourceManager.GetString("InvalidProxyConfigForType", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to Cannot update the proxy configuration for the specified proxy type..
    '</summary>
    Friend Shared ReadOnly Property InvalidProxyConfigUpdate() As String
        Get
            Return ResourceManager.GetString("InvalidProxyConfigUpdate", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The specified id is invalid..
    '</summary>
    Friend Shared ReadOnly Property InvalidProxyID() As String
        Get
            Return ResourceManager.GetString("InvalidProxyID", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The Security Context security token response is not valid..
    '</summary>
    Friend Shared ReadOnly Property InvalidSctResponse() As String
        Get
            Return ResourceManager.GetString("InvalidSctResponse", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The signature of the Security Context security token response could not be verified..
    '</summary>
    Friend Shared ReadOnly Property InvalidSctResponseSignature() As String
        Get
            Return ResourceManager.GetString("InvalidSctResponseSignature", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The Dispose method cannot be called during an asynchronous operation..
    '</summary>
    Friend Shared ReadOnly Property NoDisposeInAsyncCall() As String
        Get
            Return ResourceManager.GetString("NoDisposeInAsyncCall", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to No Soap Envelope.
    '</summary>
    Friend Shared ReadOnly Property NoEnvelope() As String
        Get
            Return ResourceManager.GetString("NoEnvelope", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The Tmserver Result is not valid..
    '</summary>
    Friend Shared ReadOnly Property NotAValidResult() As String
        Get
            Return ResourceManager.GetString("NotAValidResult", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to A proxy configuration object with the same proxy key has already been added to the collection..
    '</summary>
    Friend Shared ReadOnly Property ProxyConfigExists() As String
        Get
            Return ResourceManager.GetString("ProxyConfigExists", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to A call into the service has already been issued. No other calls can be initiated until the current call has completed..
    '</summary>
    Friend Shared ReadOnly Property ProxyInAsyncCall() As String
        Get
            Return ResourceManager.GetString("ProxyInAsyncCall", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The client proxy has to be configured. Call ICientSetup before getting or setting a proxy..
    '</summary>
    Friend Shared ReadOnly Property ProxyMustBeConfigured() As String
        Get
            Return ResourceManager.GetString("ProxyMustBeConfigured", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to The client proxy has not been configured, or is not valid for the specified request type..
    '</summary>
    Friend Shared ReadOnly Property ProxyNotConfigured() As String
        Get
            Return ResourceManager.GetString("ProxyNotConfigured", resourceCulture)
        End Get
    End Property
End Class
End Namespace
