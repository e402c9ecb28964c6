Imports Dranoto.TMServer.Selection

Namespace Selection
    ''' <summary>
    ''' Represents a condition on a ICriterion type. So we can know: 'Criterion =, <>, >, <, >=, <= to value'
    ''' </summary>
    Public Class SelectedCriterion
        Implements Dranoto.TMServer.Selection.IGroupableCriteria

#Region "Attributes"

        ''' <summary>
        ''' The criteria this object stores condition for. It implements ICriterion
        ''' </summary>
        Protected m_Criterion As ICriterion

        ''' <summary>
        ''' The comparing operator (=, <>, >, <, >=, <=)
        ''' </summary>
        Protected m_Operator As ComparisonOperatorEnum

        ''' <summary>
        ''' The value to compare with.
        ''' </summary>
        Protected m_Value As Object

        ''' <summary>
        ''' The terminology attribute token.
        ''' </summary>
        Protected m_TerminologyAttributeToken As String = String.Empty

        ''' <summary>
        ''' Value to get displayed (if it's empty, then m_Value.ToString is returned.
        ''' </summary>
        Protected m_DisplayValue As String = String.Empty
#End Region

#Region "Properties"
        Public ReadOnly Property Criterion() As ICriterion
            Get
                Return m_Criterion
            End Get
        End Property
        Public Property [Operator]() As ComparisonOperatorEnum
            Get
                Return m_Operator
            End Get
            Set(ByVal value As ComparisonOperatorEnum)
                m_Operator = value
            End Set
        End Property
        Public Property Value() As [Object]
            Get
                Return m_Value
            End Get
            Set(ByVal value As [Object])
                ' The check depends on Criterion, which the constructor sets. Data types not
                ' listed here accept any value, including Nothing. For the listed types Nothing is
                ' rejected, because TypeOf Nothing is never true.
                Select Case Me.Criterion.ValueDataType
                    Case DataType.Date
                        If TypeOf value Is Date = False AndAlso TypeOf value Is Date = False Then
                            Throw New ArgumentException("value")
                        End If
                    Case DataType.Integer
                        ' Only a boxed Integer passes. A Short holding the same number is rejected
                        ' here, and the ShortInteger case likewise rejects an Integer.
                        If TypeOf value Is Integer = False Then
                            Throw New ArgumentException("value")
                        End If
                    Case DataType.ShortInteger
                        If TypeOf value Is Int16 = False Then
                            Throw New ArgumentException("value")
                        End If
                    Case DataType.String
                        If TypeOf value Is String = False Then
                            Throw New ArgumentException(My.Resources.Exceptions.BadDataType, "value")
                        End If
                End Select
                m_Value = value
            End Set
        End Property

        ''' <summary>
        ''' For cases like Address:Line4, this will be Line4
        ''' </summary>
        Public Property TerminologyAttributeToken() As String
            Get
                Return Me.m_TerminologyAttributeToken
            End Get
            Set(ByVal value As String)
                Me.m_TerminologyAttributeToken = value
            End Set
        End Property

        Public Property DisplayValue() As String
            Get
                ' With no display text set, the text comes from Value, so Value must be set first.
                If m_DisplayValue = String.Empty Then Return m_Value.ToString
                Return m_DisplayValue
            End Get
            Set(ByVal value As String)
                m_DisplayValue = value
            End Set
        End Property

        Public Function GetValueAsString() As String
            ' Non-string criteria give an empty string, not a conversion of Value.
            If Me.Criterion.ValueDataType = DataType.String Then
                Return CType(Value, String)
            Else
                Return String.Empty
            End If
        End Function

#End Region

#Region "Methods"

        ''' <summary>
        ''' Contstructor. It must specify the criterion for the condition
        ''' </summary>
        Public Sub New(ByVal newCriterion As ICriterion)
            ' The criterion is fixed here for the object's life, since Criterion is read-only. The
            ' Value setter, Equals and ToString all dereference it.
            m_Criterion = newCriterion
        End Sub

        ''' <summary>
        ''' Returns a string with the information of the condition.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Criterion.ToString & " " & Me.[Operator].ToString & " " & If(m_Value Is Nothing, "", m_Value.ToString)
        End Function

        ''' <summary>
        ''' Determines whether the specified System.Object is equal to the current System.Object.
        ''' </summary>
        ''' <param name="obj">The System.Object to compare with the current System.Object.</param>
        Public Overrides Function Equals(ByVal obj As [Object]) As Boolean Implements Dranoto.TMServer.Selection.IGroupableCriteria.Equals
            If obj Is Nothing Then
                Return False
            End If
            ' The type must match exactly, so an instance of a derived class is never equal to a
            ' SelectedCriterion.
            If Not (obj.GetType() Is GetType(SelectedCriterion)) Then
                Return False
            End If

            Dim ret As Boolean

            Dim condObj As SelectedCriterion = CType(obj, SelectedCriterion)
            ' Only Criterion, Operator and Value take part. TerminologyAttributeToken and
            ' DisplayValue don't. Value uses boxed Equals, so an Integer 5 and a Short 5 differ, and
            ' two Nothing values are equal.
            If Me.Criterion.Equals(condObj.Criterion) AndAlso Me.[Operator] = condObj.[Operator] AndAlso Object.Equals(Me.Value, condObj.Value) Then
                ret = True
            Else
                ret = False
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Serves as a hash function for a particular type.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer Implements Dranoto.TMServer.Selection.IGroupableCriteria.GetHashCode
            Dim hash As Integer = 0

            ' Built from the same three members as Equals, so equal conditions hash alike. Members
            ' that are Nothing are left out of the XOR.
            hash = Me.[Operator].GetHashCode()
            If Not Me.Criterion Is Nothing Then hash = hash Xor Me.Criterion.GetHashCode()
            If Not Me.Value Is Nothing Then hash = hash Xor Me.Value.GetHashCode()

            Return hash
        End Function
#End Region
    End Class
End Namespace
