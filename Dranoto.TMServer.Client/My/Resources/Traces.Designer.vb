Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class Traces
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Dranoto.TMServer.Client.Traces", GetType(Traces).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to Checking whether any proxy is still in an asynchronous call..
    '</summary>
    Friend Shared ReadOnly Property AreProxiesInAsyncCallIn() As String
        Get
            Return ResourceManager.GetString("AreProxiesInAsyncCallIn")
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to A callback was received for a proxy that no longer exists..
    '</summary>
    Friend Shared ReadOnly Property ProxyDoesNotExist() As String
        Get
            Return ResourceManager.GetString("ProxyDoesNotExist")
        End Get
    End Property
End Class

End Namespace
