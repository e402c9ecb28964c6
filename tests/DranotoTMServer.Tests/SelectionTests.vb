Imports Dranoto.TMServer.Selection
Imports Xunit

''' <summary>
''' Selection criteria and groups of them.
''' </summary>
Public Class SelectionTests

    ''' <summary>
    ''' Builds a criterion for translation-memory entries that allows only Equals. Its display name
    ''' is derived from the name, so the two always differ.
    ''' </summary>
    Private Shared Function NewCriterion(ByVal name As String, ByVal type As DataType) As Criterion
        Return New Criterion(name, name & " shown", type, EntryType.TranslationMemory, {ComparisonOperatorEnum.Equals})
    End Function

    ''' <summary>
    ''' Wraps a string-typed criterion in a condition using Equals and the given value. Two calls
    ''' with the same name and value build distinct objects with identical content, which the
    ''' duplicate check relies on.
    ''' </summary>
    Private Shared Function Condition(ByVal name As String, ByVal value As String) As SelectedCriterion
        Return New SelectedCriterion(NewCriterion(name, DataType.String)) With {.[Operator] = ComparisonOperatorEnum.Equals, .Value = value}
    End Function

    <Fact>
    Public Sub GroupKeepsConditionsAndOperatorsInStep()
        Dim group As New SelectedCriteriaGroup()
        Dim client = Condition("Client", "ACME"), subject = Condition("Subject", "Law"), user = Condition("UserNick", "ann")
        ' The first condition is added without an operator. Each later one carries the operator
        ' that joins it to its predecessor, so operators start as [And, Or].
        group.Add(client)
        group.Add(subject, BooleanOperator.And)
        group.Add(user, BooleanOperator.Or)

        ' Moving the third condition up makes the order client, user, subject. Its Or travels with
        ' it, which gives operators [Or, And].
        group.MoveUp(2)
        Assert.Same(user, group.GetByIndex(1))
        Assert.Equal(BooleanOperator.Or, group(0))
        Assert.Equal(BooleanOperator.And, group(1))

        ' Moving the first condition down swaps user and client. Operator slot 0 keeps Or, because
        ' the first condition has no operator of its own to carry.
        group.MoveDown(0)
        Assert.Same(user, group.GetByIndex(0))
        Assert.Same(client, group.GetByIndex(1))
        Assert.Equal(BooleanOperator.Or, group(0))

        ' Removing the first condition drops user together with the Or after it. That leaves
        ' client and subject still joined by And.
        group.RemoveAt(0)
        Assert.Equal(2, group.Count)
        Assert.Same(client, group.GetByIndex(0))
        Assert.Equal(BooleanOperator.And, group(0))
        ' ToString wraps the group in parentheses and writes each condition as "Name As Type
        ' Operator Value". Every line after the first is prefixed by its joining operator, and
        ' each line ends with a newline.
        Assert.Equal("(Client As String Equals ACME" & Environment.NewLine & "And Subject As String Equals Law" & Environment.NewLine & ")", group.ToString())
    End Sub

    <Fact>
    Public Sub AddRefusesMissingOperatorsSelfAndDuplicates()
        Dim group As New SelectedCriteriaGroup()
        group.Add(Condition("Client", "ACME"))

        ' Every Add after the first needs a real operator. Both the one-argument overload and
        ' BooleanOperator.None throw, and the message reports the new position as (1).
        Assert.Throws(Of InvalidOperationException)(Sub() group.Add(Condition("Subject", "Law")))
        Assert.Equal("You must specify an operator for search criterion (1).",
                     Assert.Throws(Of InvalidOperationException)(Sub() group.Add(Condition("Subject", "Law"), BooleanOperator.None)).Message)
        ' A group can be added as a node of another group, but adding a group to itself is
        ' refused.
        Assert.Equal("Cannot add a criterion node to itself.",
                     Assert.Throws(Of ArgumentException)(Sub() group.Add(group, BooleanOperator.And)).Message)
        ' Duplicates are detected by content. A newly built condition with the same name and value
        ' counts as the one already present, even under a different operator.
        Assert.Equal("Cannot add a search criterion that is identical to one that is already present.",
                     Assert.Throws(Of ArgumentException)(Sub() group.Add(Condition("Client", "ACME"), BooleanOperator.Or)).Message)
        Assert.Throws(Of ArgumentNullException)(Sub() group.Add(Nothing, BooleanOperator.Or))
        ' A count of 1 shows that none of the refused Add calls left an entry behind.
        Assert.Equal(1, group.Count)
    End Sub

    <Fact>
    Public Sub MovesAndRemovalsOutsideTheGroupAreRefused()
        Dim group As New SelectedCriteriaGroup()
        group.Add(Condition("Client", "ACME"))
        ' With a single condition, MoveDown fails before any index check, with a message about
        ' needing two or more criteria.
        Assert.Equal("The extraction requires two or more search criteria.",
                     Assert.Throws(Of InvalidOperationException)(Sub() group.MoveDown(0)).Message)
        group.Add(Condition("Subject", "Law"), BooleanOperator.And)

        ' StartsWith is used because ArgumentOutOfRangeException appends the parameter name to the
        ' message.
        Assert.StartsWith("Cannot move a search criterion that is first to the top.",
                          Assert.Throws(Of ArgumentOutOfRangeException)(Sub() group.MoveUp(0)).Message)
        Assert.StartsWith("Cannot move a search criterion that is last to the bottom.",
                          Assert.Throws(Of ArgumentOutOfRangeException)(Sub() group.MoveDown(1)).Message)
        ' A negative index is refused with the same exception type as the end positions.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() group.MoveDown(-1))
        ' RemoveAt past the end throws IndexOutOfRangeException, not ArgumentOutOfRangeException
        ' as the moves do.
        Assert.Equal("Index out of range!", Assert.Throws(Of IndexOutOfRangeException)(Sub() group.RemoveAt(2)).Message)
    End Sub

    <Fact>
    Public Sub ConstructedCriterionIsReadOnlyButItsCloneIsNot()
        Dim crit As Criterion = NewCriterion("Client", DataType.String)
        ' Every settable property of a criterion built through the constructor throws. The loop
        ' runs each setter once and checks the same message.
        For Each change As Action In New Action() {Sub() crit.Name = "x", Sub() crit.DisplayName = "x", Sub() crit.ValueDataType = DataType.Date,
                                                  Sub() crit.AppliesTo = EntryType.Shared, Sub() crit.Operators = {}, Sub() crit.IsLanguageCriterion = True}
            Assert.Equal("Criterion is read only.", Assert.Throws(Of InvalidOperationException)(change).Message)
        Next
        ' AttributeTokens is refused with its own message, because tokens are only allowed on a
        ' terminology criterion.
        Assert.Equal("Terminology tokens are only valid for use in conjunction with a Terminology search attribute.",
                     Assert.Throws(Of InvalidOperationException)(Sub() crit.AttributeTokens = {}).Message)

        ' Clone returns a writable copy that compares equal by value. Changing Name on the copy
        ' breaks equality, so Name takes part in Equals.
        Dim copy = DirectCast(crit.Clone(), Criterion)
        Assert.Equal(crit, copy)
        copy.Name = "Subject"
        Assert.NotEqual(crit, copy)
    End Sub

    <Fact>
    Public Sub ConditionValueMustMatchTheCriterionType()
        Dim text As New SelectedCriterion(NewCriterion("Client", DataType.String))
        ' A string criterion refuses an Integer value, and the exception names "value" as the
        ' parameter.
        Assert.Equal("value", Assert.Throws(Of ArgumentException)(Sub() text.Value = 5).ParamName)
        Dim number As New SelectedCriterion(NewCriterion("ProjectId", DataType.Integer))
        ' An Integer criterion refuses a Short, so the value's type must match exactly and is not
        ' widened.
        Assert.Throws(Of ArgumentException)(Sub() number.Value = CShort(5))
        number.Value = 5
        ' Once an integer is set, GetValueAsString yields "" while DisplayValue yields "5". The
        ' test records both results.
        Assert.Equal("", number.GetValueAsString())
        Assert.Equal("5", number.DisplayValue)
    End Sub

End Class
