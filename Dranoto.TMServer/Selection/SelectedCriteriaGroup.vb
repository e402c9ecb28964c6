' Keeps an ordered group of criteria joined by boolean operators. Two SortedLists share integer
' keys from a rising counter: one holds the criteria, the other holds the operator in front of
' each criterion after the first. With n criteria there are n-1 operators, and operator i sits
' between criteria i and i+1. Add, RemoveAt and the move methods keep both lists aligned by
' position, and enumeration, ToString and Equals read them in that positional order.
Namespace Selection
    Public Class SelectedCriteriaGroup
        Implements IGroupableCriteria, IEnumerable

        Protected m_Criteria As New SortedList
        Protected m_Operators As New SortedList
        Protected m_EntryType As EntryType
        ''' <summary>
        ''' Only grows, so keys never repeat and SortedList order is insertion order. Removals leave
        ''' gaps, which is why all access goes by position rather than by key.
        ''' </summary>
        Protected m_HighKey As Integer

        Public Property EntryType() As EntryType
            Get
                Return m_EntryType
            End Get
            Set(ByVal value As EntryType)
                m_EntryType = value
            End Set
        End Property

        ''' <summary>
        ''' Only for the first criterion: a non-empty group throws, since each later criterion needs
        ''' an operator.
        ''' </summary>
        Public Sub Add(ByVal criterion As IGroupableCriteria)
            If Count > 0 Then
                Throw New InvalidOperationException()
            End If
            Add(criterion, BooleanOperator.None)
        End Sub

        Public Sub Add(ByVal criterion As IGroupableCriteria, ByVal [operator] As BooleanOperator)
            If criterion Is Nothing Then
                Throw New ArgumentNullException("criterion")
            End If
            If m_Criteria.Count > 0 AndAlso [operator] = BooleanOperator.None Then
                Throw New InvalidOperationException(My.Resources.Exceptions.MustSpecifyOperatorForCriterion1)
            End If
            If criterion Is Me Then
                Throw New ArgumentException(My.Resources.Exceptions.CannotAddToSelf)
            End If
            Dim existing As IGroupableCriteria
            For Each existing In m_Criteria.Values
                ' Also rejects a criterion that merely shares a hash code with an existing one.
                ' For example, a group A then B and a group B then A hash alike under XOR, so the
                ' second is refused even though Equals tells them apart.
                If existing.Equals(criterion) OrElse existing.GetHashCode() = criterion.GetHashCode() Then
                    Throw New ArgumentException(My.Resources.Exceptions.CannotAddIdenticalCriterion)
                End If
            Next
            m_HighKey += 1
            m_Criteria.Add(m_HighKey, criterion)
            ' The first criterion gets no operator entry, even if one was passed. Each later
            ' criterion stores its operator under its own key, so the operator sits in front of
            ' that criterion.
            If m_Criteria.Count > 1 Then
                m_Operators.Add(m_HighKey, [operator])
            End If
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            If index < 0 OrElse index >= m_Criteria.Count Then
                Throw New IndexOutOfRangeException(My.Resources.Exceptions.IndexOutOfRange)
            End If
            ' Removing criterion i drops the operator in front of it (i-1); for the first
            ' criterion it drops operator 0, the one in front of the criterion that becomes first.
            ' Example: from A op1 B op2 C, RemoveAt(0) leaves B op2 C, and RemoveAt(2) leaves A
            ' op1 B.
            If m_Criteria.Count > 1 Then
                If index > 0 Then
                    m_Operators.RemoveAt(index - 1)
                Else
                    m_Operators.RemoveAt(0)
                End If
            End If
            If index >= 0 AndAlso index < m_Criteria.Count Then
                m_Criteria.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Exchanges values in place by position while keys stay put. Operators move with their
        ''' criteria only when neither index is 0. Swapping 0 and 1 in A op1 B op2 C gives B op1 A
        ''' op2 C, while swapping 1 and 2 gives A op2 C op1 B.
        ''' </summary>
        Private Sub SwapCriteria(ByVal index1 As Integer, ByVal index2 As Integer)
            If index1 = index2 Then Return
            Dim crit1 As IGroupableCriteria = GetByIndex(index1)
            Dim crit2 As IGroupableCriteria = GetByIndex(index2)
            m_Criteria.SetByIndex(index2, crit1)
            m_Criteria.SetByIndex(index1, crit2)
            If index1 >= 1 AndAlso index2 >= 1 Then
                Dim op1 As BooleanOperator = DirectCast(m_Operators.GetByIndex(index1 - 1), BooleanOperator)
                Dim op2 As BooleanOperator = DirectCast(m_Operators.GetByIndex(index2 - 1), BooleanOperator)
                m_Operators.SetByIndex(index2 - 1, op1)
                m_Operators.SetByIndex(index1 - 1, op2)
            End If
        End Sub

        Public Function GetByIndex(ByVal index As Integer) As IGroupableCriteria
            Return DirectCast(m_Criteria.GetByIndex(index), IGroupableCriteria)
        End Function

        ''' <summary>
        ''' Needs at least two criteria and refuses the last index, which has nothing below it to
        ''' swap with.
        ''' </summary>
        Public Sub MoveDown(ByVal index As Integer)
            If m_Criteria.Count < 2 Then
                Throw New InvalidOperationException(My.Resources.Exceptions.MustHave2OrMoreCriteria)
            End If
            If index < 0 Then
                Throw New ArgumentOutOfRangeException("index")
            End If
            If index = m_Criteria.Count - 1 Then
                Throw New ArgumentOutOfRangeException("index", My.Resources.Exceptions.CannotMoveLastCriterionDown)
            End If
            If index > m_Criteria.Count Then
                Throw New ArgumentOutOfRangeException("index")
            End If
            SwapCriteria(index, index + 1)
        End Sub

        ''' <summary>
        ''' Mirror of MoveDown: index 0 has nothing above it.
        ''' </summary>
        Public Sub MoveUp(ByVal index As Integer)
            If index < 0 Then
                Throw New ArgumentOutOfRangeException("index")
            End If
            If index = 0 Then
                Throw New ArgumentOutOfRangeException("index", My.Resources.Exceptions.CannotMoveFirstUp)
            End If
            If index > m_Criteria.Count Then
                Throw New ArgumentOutOfRangeException("index")
            End If
            If m_Criteria.Count < 2 Then
                Throw New InvalidOperationException(My.Resources.Exceptions.MustHave2OrMoreCriteria)
            End If
            SwapCriteria(index, index - 1)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Criteria.Count
            End Get
        End Property

        ''' <summary>
        ''' Default property, so group(i) returns an operator, not a criterion; index 0 is the
        ''' operator between criteria 0 and 1.
        ''' </summary>
        Default Public ReadOnly Property Operators(ByVal index As Integer) As BooleanOperator
            Get
                Return DirectCast(m_Operators.GetByIndex(index), BooleanOperator)
            End Get
        End Property

        ''' <summary>
        ''' Yields the criteria only, in positional order; operators are read through the default
        ''' property.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Criteria.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' Example: A op B gives "(", A, a newline, op, a space, B, a newline and ")".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim i As Integer
            Dim crit As Object
            Dim result As String = "("
            For i = 0 To m_Criteria.Count - 1
                If i > 0 AndAlso i <= m_Operators.Count Then
                    result = result & m_Operators.GetByIndex(i - 1).ToString() & " "
                End If
                crit = m_Criteria.GetByIndex(i)
                result &= crit.ToString()
                result &= Environment.NewLine
            Next
            Return result & ")"
        End Function

        ''' <summary>
        ''' Compares criteria and operators position by position, so reordered groups differ.
        ''' EntryType is not compared, and the type test is exact.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean Implements IGroupableCriteria.Equals
            If obj Is Nothing Then Return False
            If obj.GetType Is GetType(SelectedCriteriaGroup) Then
                Dim other As SelectedCriteriaGroup = DirectCast(obj, SelectedCriteriaGroup)
                If m_Criteria.Count = other.m_Criteria.Count Then
                    Dim i, j As Integer
                    For i = 0 To m_Criteria.Count - 1
                        If Not m_Criteria.GetByIndex(i).Equals(other.m_Criteria.GetByIndex(i)) Then
                            Return False
                        End If
                    Next
                    For j = 0 To m_Operators.Count - 1
                        If Not m_Operators.GetByIndex(j).Equals(other.m_Operators.GetByIndex(j)) Then
                            Return False
                        End If
                    Next
                Else
                    Return False
                End If
            Else
                Return False
            End If
            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer Implements IGroupableCriteria.GetHashCode
            ' XOR makes the hash independent of order, so a reordered group hashes the same.
            ' EntryType is left out, as Equals does not compare it.
            Dim hc As Integer = 0
            Dim crit As IGroupableCriteria
            For Each crit In m_Criteria.Values
                If crit IsNot Nothing Then
                    hc = hc Xor crit.GetHashCode()
                End If
            Next
            Return hc
        End Function

    End Class
End Namespace
