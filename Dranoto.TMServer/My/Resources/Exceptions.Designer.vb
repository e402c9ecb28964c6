Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Exceptions
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Dranoto.TMServer.Exceptions", GetType(Exceptions).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Terminology tokens are only valid for use in conjunction with a Terminology search attribute..
        '''</summary>
        Friend Shared ReadOnly Property AttributeTokensValidOnlyForTerminologyAttribute() As String
            Get
                Return ResourceManager.GetString("AttributeTokensValidOnlyForTerminologyAttribute", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The value must use the MatchValueCarrier structure..
        '''</summary>
        Friend Shared ReadOnly Property BadDataType() As String
            Get
                Return ResourceManager.GetString("BadDataType", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot add a search criterion that is identical to one that is already present..
        '''</summary>
        Friend Shared ReadOnly Property CannotAddIdenticalCriterion() As String
            Get
                Return ResourceManager.GetString("CannotAddIdenticalCriterion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot add a criterion node to itself..
        '''</summary>
        Friend Shared ReadOnly Property CannotAddToSelf() As String
            Get
                Return ResourceManager.GetString("CannotAddToSelf", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot move a search criterion that is first to the top..
        '''</summary>
        Friend Shared ReadOnly Property CannotMoveFirstUp() As String
            Get
                Return ResourceManager.GetString("CannotMoveFirstUp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot move a search criterion that is last to the bottom..
        '''</summary>
        Friend Shared ReadOnly Property CannotMoveLastCriterionDown() As String
            Get
                Return ResourceManager.GetString("CannotMoveLastCriterionDown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Criterion is read only..
        '''</summary>
        Friend Shared ReadOnly Property CriterionReadOnly() As String
            Get
                Return ResourceManager.GetString("CriterionReadOnly", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to resultStriped returned with an invalid string type..
        '''</summary>
        Friend Shared ReadOnly Property GetStringTypeExError() As String
            Get
                Return ResourceManager.GetString("GetStringTypeExError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Index out of range!.
        '''</summary>
        Friend Shared ReadOnly Property IndexOutOfRange() As String
            Get
                Return ResourceManager.GetString("IndexOutOfRange", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The protocol prefix &apos;{0}&apos; is invalid. Must be one of: &apos;http://&apos;, &apos;https://&apos;, &apos;tcp://&apos;, &apos;soap.tcp://&apos;, etc.
        '''</summary>
        Friend Shared ReadOnly Property InvalidProtocolPrefix() As String
            Get
                Return ResourceManager.GetString("InvalidProtocolPrefix", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Language does not have sub-language..
        '''</summary>
        Friend Shared ReadOnly Property InvalidSubLang() As String
            Get
                Return ResourceManager.GetString("InvalidSubLang", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Key type unsupported!.
        '''</summary>
        Friend Shared ReadOnly Property KeyTypeNotSupported() As String
            Get
                Return ResourceManager.GetString("KeyTypeNotSupported", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The extraction requires two or more search criteria..
        '''</summary>
        Friend Shared ReadOnly Property MustHave2OrMoreCriteria() As String
            Get
                Return ResourceManager.GetString("MustHave2OrMoreCriteria", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You must specify an operator for search criterion (1)..
        '''</summary>
        Friend Shared ReadOnly Property MustSpecifyOperatorForCriterion1() As String
            Get
                Return ResourceManager.GetString("MustSpecifyOperatorForCriterion1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The standard protocol separator &apos;//&apos; could not be found in the URI argument &apos;{0}&apos;.
        '''</summary>
        Friend Shared ReadOnly Property NoProtocolSeparatorInUri() As String
            Get
                Return ResourceManager.GetString("NoProtocolSeparatorInUri", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to They aren&apos;t LookupMatch instances..
        '''</summary>
        Friend Shared ReadOnly Property NotALookupMatchInstance() As String
            Get
                Return ResourceManager.GetString("NotALookupMatchInstance", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to It isn&apos;t a ScanMatch instance..
        '''</summary>
        Friend Shared ReadOnly Property NotAScanMatchInstance() As String
            Get
                Return ResourceManager.GetString("NotAScanMatchInstance", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to They aren&apos;t match instances..
        '''</summary>
        Friend Shared ReadOnly Property NotMatchInstances() As String
            Get
                Return ResourceManager.GetString("NotMatchInstances", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Values are not in instances of CriterionString..
        '''</summary>
        Friend Shared ReadOnly Property NotStringInstances() As String
            Get
                Return ResourceManager.GetString("NotStringInstances", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The password length must be at least eight characters, contain at least one upper-case letter, one lower-case letter, and one digit; it must allow at most three (3) characters that are the same..
        '''</summary>
        Friend Shared ReadOnly Property PasswordLengthInvalid() As String
            Get
                Return ResourceManager.GetString("PasswordLengthInvalid", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
