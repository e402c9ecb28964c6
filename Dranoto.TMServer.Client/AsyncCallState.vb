''' <summary>
''' This class is used to pass the state information to callback methods when
''' a client makes an asynchronous call. This class is not intended for 
''' general use.
''' </summary>
''' <remarks>
''' This class allow the client and the proxy to identify the application object that started the operation.
''' When a BeginXXXX method is called, the arguments are used to create an instance of this class and
''' are passed to the respective proxy.
''' When an operation ends a result object is created that includes information about the operation and
''' auxiliary objects.
''' The result of a call to the BeginXXXX method is an Async Result object managed by the proxy which
''' contains one instance of an AsyncCallState object. Thus, at a given moment, the number of instances
''' of this class is equal to the number of pending asynchronous operations.
''' The code to get the AsyncCallState from de Async Result is:
'''         Dim ourResult As AsyncCallState
'''         ourResult = CType(ar.AsyncState, _Test.AsyncCallState)
''' (It's a modification of the code in the samples for this interface in the MSDN.)
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
 System.Runtime.InteropServices.ComVisible(False)> _
Public Class AsyncCallState
#Region " Member variables "
    Protected m_ProxyId As String
    ''' <summary>
    ''' ArrayIndex stays 0 when the single-argument constructor is used, which cannot be told apart
    ''' from the first element of an array.
    ''' </summary>
    Protected m_ArrayIndex As Integer
#End Region
#Region " Properties "
    ''' <summary>
    ''' Gets or sets the proxy Id so the proxy can be identified when the call finishes.
    ''' </summary>
    Property ProxyId() As String
        Get
            Return m_ProxyId
        End Get
        Set(ByVal Value As String)
            m_ProxyId = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the index of the corresponding TranslationPair within the call's argument array.
    ''' </summary>
    Property ArrayIndex() As Integer
        Get
            Return m_ArrayIndex
        End Get
        Set(ByVal Value As Integer)
            m_ArrayIndex = Value
        End Set
    End Property
#End Region
#Region " Constructors "
    Public Sub New(ByVal NewProxyId As String, ByVal ArrayIndex As Integer)
        MyBase.New()
        ProxyId = NewProxyId
        ' Me. is needed because the parameter shares the property's name; without it the parameter
        ' would be assigned to itself and the property would keep 0.
        Me.ArrayIndex = ArrayIndex
    End Sub
    ''' <summary>
    ''' Use this form for calls that take a single item; ArrayIndex keeps its default of 0.
    ''' </summary>
    Public Sub New(ByVal NewProxyId As String)
        MyBase.New()
        ProxyId = NewProxyId
    End Sub
#End Region
End Class
