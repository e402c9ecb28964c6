' Defines selection criteria: a named, typed field description with a display name, the entry type
' it applies to, the UI control to show, the allowed comparison operators and, for terminology
' attributes, an array of attribute tokens. The plain class and the generic one, which also holds
' a value retriever, work the same way. The setters of the descriptive fields throw once the
' object is read-only. The full constructor assigns everything through those setters and then
' locks the object. Clone copies the identity fields into a fresh, unlocked instance. Equality and
' hashing rest on name, type and display name, so a locked criterion and its clone compare equal.
Imports Dranoto.TMServer.Base

Namespace Selection
    Public Class Criterion
        Implements ICriterion

        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so a criterion from the parameterless
        ''' constructor hashes as the empty string.
        ''' </summary>
        Protected m_Name As String = ""
        Protected m_Type As DataType
        ''' <remarks>Optional field. If there is one or more Terminology Attribute
        ''' values, which are automatically prepended to the Term Attribute value,
        ''' specify them here. If there are N+1 attribute tokens, then there 
        ''' should be N Term Attribute values in the array</remarks>
        Protected m_AttributeTokens() As TerminologyAttributeType = New TerminologyAttributeType() {}
        Protected m_DisplayName As String
        Protected m_AppliesTo As EntryType
        ''' <summary>
        ''' In this class it is set True only by the full constructor and back to False by Clone;
        ''' while True, the guarded setters throw InvalidOperationException.
        ''' </summary>
        Protected m_IsReadOnly As Boolean
        ''' <summary>
        ''' TextBox matches what the shorter constructors pass, so a parameterless criterion and a
        ''' five-argument one show the same control.
        ''' </summary>
        Protected m_DisplayControl As UIControl = UIControl.TextBox
        Protected m_IsLanguageCriterion As Boolean
        ''' <summary>
        ''' Defaults to an empty array, not Nothing.
        ''' </summary>
        Protected m_Operators() As Selection.ComparisonOperatorEnum = New ComparisonOperatorEnum() {}

        Public Property Name() As String Implements Selection.ICriterion.Name
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                ' Each guarded setter follows this pattern: write the value when unlocked,
                ' otherwise throw with the shared read-only message.
                If Not IsReadOnly Then
                    m_Name = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property ValueDataType() As DataType Implements Selection.ICriterion.ValueDataType
            Get
                Return m_Type
            End Get
            Set(ByVal value As DataType)
                If Not IsReadOnly Then
                    m_Type = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property AttributeTokens() As TerminologyAttributeType() Implements Selection.ICriterion.AttributeTokens
            Get
                Return m_AttributeTokens
            End Get
            Set(ByVal value As TerminologyAttributeType())
                ' Guarded by the data type rather than by IsReadOnly. Tokens can still be replaced
                ' on a locked criterion whose ValueDataType is TerminologyAttribute, and setting
                ' them before ValueDataType has that value throws.
                If ValueDataType = DataType.TerminologyAttribute Then
                    m_AttributeTokens = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.AttributeTokensValidOnlyForTerminologyAttribute)
                End If
            End Set
        End Property

        Public Property DisplayName() As String Implements Selection.ICriterion.DisplayName
            Get
                Return m_DisplayName
            End Get
            Set(ByVal value As String)
                If Not IsReadOnly Then
                    m_DisplayName = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property AppliesTo() As EntryType Implements Selection.ICriterion.AppliesTo
            Get
                Return m_AppliesTo
            End Get
            Set(ByVal value As EntryType)
                If Not IsReadOnly Then
                    m_AppliesTo = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Protected, so only this class and its subclasses can lock or unlock; outside callers see
        ''' the lock only as exceptions from setters.
        ''' </summary>
        Protected Property IsReadOnly() As Boolean
            Get
                Return m_IsReadOnly
            End Get
            Set(ByVal Value As Boolean)
                m_IsReadOnly = Value
            End Set
        End Property

        Public Property DisplayControl() As Selection.UIControl Implements Selection.ICriterion.DisplayControl
            Get
                Return m_DisplayControl
            End Get
            Set(ByVal value As Selection.UIControl)
                If Not IsReadOnly Then
                    m_DisplayControl = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property IsLanguageCriterion() As Boolean Implements Selection.ICriterion.IsLanguageCriterion
            Get
                Return m_IsLanguageCriterion
            End Get
            Set(ByVal value As Boolean)
                If Not IsReadOnly Then
                    m_IsLanguageCriterion = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set


        End Property

        ''' <summary>
        ''' The array is stored and returned as the same instance, so its elements stay changeable
        ''' even after the criterion is locked.
        ''' </summary>
        Public Property Operators() As ComparisonOperatorEnum() Implements Selection.ICriterion.Operators
            Get
                Return m_Operators
            End Get
            Set(ByVal value As ComparisonOperatorEnum())
                If Not IsReadOnly Then
                    m_Operators = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shadows Object.GetType so it can implement ICriterion.GetType; MyBase.GetType still
        ''' reports the runtime type, for example a subclass.
        ''' </summary>
        Public Shadows Function [GetType]() As Type Implements ICriterion.GetType
            Return MyBase.GetType()
        End Function

        Overrides Function ToString() As String Implements ICriterion.ToString
            ' Example: Name "Status" yields "Status As " followed by the member name of
            ' ValueDataType.
            Return Name & " As " & ValueDataType.ToString()
        End Function

        ''' <summary>
        ''' Uses only Name, which Equals also compares, so criteria that Equals accepts get equal
        ''' hash codes; a Nothing name hashes as 0.
        ''' </summary>
        Overrides Function GetHashCode() As Integer Implements ICriterion.GetHashCode
            Dim hc As Integer = 0
            If Not Me.Name Is Nothing Then hc = Me.Name.GetHashCode
            Return hc
        End Function

        ''' <summary>
        ''' Only Name, ValueDataType and DisplayName count; AppliesTo, operators, tokens and UI
        ''' settings are ignored. The type test is exact, so a subclass instance or a generic
        ''' Criterion never equals a plain Criterion.
        ''' </summary>
        Overrides Function Equals(ByVal obj As Object) As Boolean Implements ICriterion.Equals
            If obj Is Nothing Then Return False
            If obj.GetType Is GetType(Criterion) Then
                Dim other As Criterion = DirectCast(obj, Criterion)
                ' A Nothing name differs from an empty one, as their hash codes do.
                If Not String.Equals(other.Name, Me.Name) Then Return False
                If other.ValueDataType <> Me.ValueDataType Then Return False
                ' VB string <> treats Nothing and an empty string as equal, so here a Nothing
                ' DisplayName matches an empty one.
                If other.DisplayName <> Me.DisplayName Then Return False

                Return True
            Else
                Return False
            End If

        End Function

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal displayName As String, _
            ByVal type As DataType, ByVal appliesTo As EntryType, _
            ByVal operators() As ComparisonOperatorEnum)
            ' Fills in TextBox as the control and passes on to the longer constructors.
            Me.New(name, displayName, type, appliesTo, operators, UIControl.TextBox)
        End Sub

        Public Sub New(ByVal name As String, ByVal displayName As String, _
            ByVal type As DataType, ByVal appliesTo As EntryType, _
            ByVal operators() As ComparisonOperatorEnum, ByVal uiControl As UIControl)
            ' Fills in False for IsLanguageCriterion.
            Me.New(name, displayName, type, appliesTo, operators, uiControl, False)
        End Sub

        ''' <summary>
        ''' Assigns through the public setters while IsReadOnly is still False, then locks the
        ''' object last; locking any earlier would make the later setters throw. AttributeTokens is
        ''' not a parameter here.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal type As DataType, ByVal _
            appliesTo As EntryType, ByVal operators() As ComparisonOperatorEnum, _
            ByVal uiControl As UIControl, ByVal isLanguageCriterion As Boolean)
            Me.New()
            Me.Name = name
            Me.DisplayName = displayName
            Me.ValueDataType = type
            Me.AppliesTo = appliesTo
            Me.DisplayControl = uiControl
            Me.IsLanguageCriterion = isLanguageCriterion
            Me.Operators = operators
            Me.IsReadOnly = True
        End Sub

        ''' <summary>
        ''' Private implementation of ICloneable.Clone; the public Clone returns the same object
        ''' typed as ICriterion. The new instance starts unlocked, so its setters accept the copied
        ''' values. Only AppliesTo, DisplayName, Name, ValueDataType and AttributeTokens are carried
        ''' over, while DisplayControl, IsLanguageCriterion and Operators keep their field defaults.
        ''' </summary>
        Private Function CloneMe() As Object Implements System.ICloneable.Clone
            Dim newCrit As New Criterion
            newCrit.AppliesTo = Me.AppliesTo
            newCrit.DisplayName = Me.DisplayName
            newCrit.Name = Me.Name
            ' ValueDataType must be copied before AttributeTokens, because the tokens setter
            ' throws unless the type is already TerminologyAttribute.
            newCrit.ValueDataType = Me.ValueDataType
            If Me.AttributeTokens.Length > 0 Then
                ' The clone gets its own array, so later writes to one criterion's token elements
                ' do not show in the other. With no tokens, the clone keeps its own empty default.
                Dim arr(Me.AttributeTokens.Length - 1) As TerminologyAttributeType
                newCrit.AttributeTokens = arr
                Me.AttributeTokens.CopyTo(newCrit.AttributeTokens, 0)
            End If
            ' Already False from the parameterless constructor; set explicitly so the clone stays
            ' editable.
            newCrit.IsReadOnly = False
            Return newCrit
        End Function

        ''' <summary>
        ''' Casts the CloneMe copy so ICriterion callers get a criterion without a cast of their
        ''' own.
        ''' </summary>
        Public Shadows Function Clone() As ICriterion Implements ICriterion.Clone
            Return CType(Me.CloneMe, Criterion)
        End Function

    End Class

    ''' <summary>
    ''' Same contract as the plain Criterion, plus a ValueRetriever typed by TKey and TValue. Here
    ''' the AttributeTokens setter also honours IsReadOnly.
    ''' </summary>
    Public Class Criterion(Of TKey, TValue)
        Implements ICriterion

        Protected m_Name As String = ""
        Protected m_Type As DataType
        ''' <remarks>Optional field. If there is one or more Terminology Attribute
        ''' values, which are automatically prepended to the Term Attribute value,
        ''' specify them here. If there are N+1 attribute tokens, then there 
        ''' should be N Term Attribute values in the array</remarks>
        Protected m_AttributeTokens() As TerminologyAttributeType = New TerminologyAttributeType() {}
        Protected m_DisplayName As String
        Protected m_AppliesTo As EntryType
        Protected m_IsReadOnly As Boolean
        Protected m_DisplayControl As UIControl = UIControl.TextBox
        Protected m_IsLanguageCriterion As Boolean
        Protected m_Operators() As Selection.ComparisonOperatorEnum = New ComparisonOperatorEnum() {}
        ''' <summary>
        ''' Only stored; it is Nothing unless given to the eight-argument constructor or set before
        ''' locking.
        ''' </summary>
        Protected m_ValueRetriever As ISelectionCriterionValueRetriever(Of TKey, TValue)

        Public Property Name() As String Implements Selection.ICriterion.Name
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                If Not IsReadOnly Then
                    m_Name = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property ValueDataType() As DataType Implements Selection.ICriterion.ValueDataType
            Get
                Return m_Type
            End Get
            Set(ByVal value As DataType)
                If Not IsReadOnly Then
                    m_Type = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property AttributeTokens() As TerminologyAttributeType() Implements Selection.ICriterion.AttributeTokens
            Get
                Return m_AttributeTokens
            End Get
            Set(ByVal value As TerminologyAttributeType())
                ' Checks the lock first, so a locked criterion rejects tokens with the read-only
                ' message even when the type would allow them. On an unlocked criterion, any type
                ' other than TerminologyAttribute still throws.
                If Not IsReadOnly Then
                    If ValueDataType = DataType.TerminologyAttribute Then
                        m_AttributeTokens = value
                    Else
                        Throw New InvalidOperationException(My.Resources.Exceptions.AttributeTokensValidOnlyForTerminologyAttribute)
                    End If
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property DisplayName() As String Implements Selection.ICriterion.DisplayName
            Get
                Return m_DisplayName
            End Get
            Set(ByVal value As String)
                If Not IsReadOnly Then
                    m_DisplayName = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property AppliesTo() As EntryType Implements Selection.ICriterion.AppliesTo
            Get
                Return m_AppliesTo
            End Get
            Set(ByVal value As EntryType)
                If Not IsReadOnly Then
                    m_AppliesTo = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Protected Property IsReadOnly() As Boolean
            Get
                Return m_IsReadOnly
            End Get
            Set(ByVal Value As Boolean)
                m_IsReadOnly = Value
            End Set
        End Property

        Public Property DisplayControl() As Selection.UIControl Implements Selection.ICriterion.DisplayControl
            Get
                Return m_DisplayControl
            End Get
            Set(ByVal value As Selection.UIControl)
                If Not IsReadOnly Then
                    m_DisplayControl = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property IsLanguageCriterion() As Boolean Implements Selection.ICriterion.IsLanguageCriterion
            Get
                Return m_IsLanguageCriterion
            End Get
            Set(ByVal value As Boolean)
                If Not IsReadOnly Then
                    m_IsLanguageCriterion = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set


        End Property

        Public Property Operators() As ComparisonOperatorEnum() Implements Selection.ICriterion.Operators
            Get
                Return m_Operators
            End Get
            Set(ByVal value As ComparisonOperatorEnum())
                If Not IsReadOnly Then
                    m_Operators = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Property ValueRetriever() As ISelectionCriterionValueRetriever(Of TKey, TValue)
            Get
                Return m_ValueRetriever
            End Get
            Set(ByVal value As ISelectionCriterionValueRetriever(Of TKey, TValue))
                If Not IsReadOnly Then
                    m_ValueRetriever = value
                Else
                    Throw New InvalidOperationException(My.Resources.Exceptions.CriterionReadOnly)
                End If
            End Set
        End Property

        Public Shadows Function [GetType]() As Type Implements ICriterion.GetType
            Return MyBase.GetType()
        End Function

        Overrides Function ToString() As String Implements ICriterion.ToString
            Return Name & " As " & ValueDataType.ToString()
        End Function

        Overrides Function GetHashCode() As Integer Implements ICriterion.GetHashCode
            Dim hc As Integer = 0
            If Not Me.Name Is Nothing Then hc = Me.Name.GetHashCode
            Return hc
        End Function

        ''' <summary>
        ''' The type test includes the type arguments, so Criterion(Of String, Integer) never equals
        ''' Criterion(Of String, Object) or the plain Criterion.
        ''' </summary>
        Overrides Function Equals(ByVal obj As Object) As Boolean Implements ICriterion.Equals
            If obj Is Nothing Then Return False
            If obj.GetType Is GetType(Criterion(Of TKey, TValue)) Then
                Dim other As Criterion(Of TKey, TValue) = DirectCast(obj, Criterion(Of TKey, TValue))
                ' Unlike the plain class, this uses VB string <>, under which a Nothing Name and
                ' an empty Name compare equal.
                If other.Name <> Me.Name Then Return False
                If other.ValueDataType <> Me.ValueDataType Then Return False
                If other.DisplayName <> Me.DisplayName Then Return False

                Return True
            Else
                Return False
            End If

        End Function

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal displayName As String, _
            ByVal type As DataType, ByVal appliesTo As EntryType, _
            ByVal operators() As ComparisonOperatorEnum)
            Me.New(name, displayName, type, appliesTo, operators, UIControl.TextBox)
        End Sub

        Public Sub New(ByVal name As String, ByVal displayName As String, _
            ByVal type As DataType, ByVal appliesTo As EntryType, _
            ByVal operators() As ComparisonOperatorEnum, ByVal uiControl As UIControl)
            Me.New(name, displayName, type, appliesTo, operators, uiControl, False)
        End Sub

        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal type As DataType, ByVal _
            appliesTo As EntryType, ByVal operators() As ComparisonOperatorEnum, _
            ByVal uiControl As UIControl, ByVal isLanguageCriterion As Boolean)
            ' Passes Nothing as the retriever.
            Me.New(name, displayName, type, appliesTo, operators, uiControl, isLanguageCriterion, Nothing)
        End Sub

        ''' <summary>
        ''' Same lock-last order as the plain class: all setters run unlocked, and only then does
        ''' IsReadOnly become True.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal type As DataType, ByVal _
            appliesTo As EntryType, ByVal operators() As ComparisonOperatorEnum, _
            ByVal uiControl As UIControl, ByVal isLanguageCriterion As Boolean, _
            ByVal valueRetriever As ISelectionCriterionValueRetriever(Of TKey, TValue))
            Me.New()
            Me.Name = name
            Me.DisplayName = displayName
            Me.ValueDataType = type
            Me.AppliesTo = appliesTo
            Me.DisplayControl = uiControl
            Me.IsLanguageCriterion = isLanguageCriterion
            Me.Operators = operators
            Me.ValueRetriever = valueRetriever
            Me.IsReadOnly = True
        End Sub


        ''' <summary>
        ''' Copies the same fields as the plain Criterion. ValueRetriever, DisplayControl,
        ''' IsLanguageCriterion and Operators stay at their defaults in the unlocked copy.
        ''' </summary>
        Private Function CloneMe() As Object Implements System.ICloneable.Clone
            Dim newCrit As New Criterion(Of TKey, TValue)
            newCrit.AppliesTo = Me.AppliesTo
            newCrit.DisplayName = Me.DisplayName
            newCrit.Name = Me.Name
            newCrit.ValueDataType = Me.ValueDataType
            ' ValueDataType is set above, so the tokens setter accepts the copy; the clone is
            ' still unlocked here, so the lock check passes too.
            If Me.AttributeTokens.Length > 0 Then
                Dim arr(Me.AttributeTokens.Length - 1) As TerminologyAttributeType
                newCrit.AttributeTokens = arr
                Me.AttributeTokens.CopyTo(newCrit.AttributeTokens, 0)
            End If
            newCrit.IsReadOnly = False
            Return newCrit
        End Function

        Public Shadows Function Clone() As ICriterion Implements ICriterion.Clone
            Return CType(Me.CloneMe, Criterion(Of TKey, TValue))
        End Function

    End Class

End Namespace
