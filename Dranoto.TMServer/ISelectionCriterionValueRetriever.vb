' Contract for a source that returns selection-criterion values as a SortedValueDictionary keyed
' by TKey.
Option Explicit On
Option Strict On

Imports Zendaren.Components.Collections.Generic

Public Interface ISelectionCriterionValueRetriever(Of TKey, TValue)

    Function RetrieveValues() As SortedValueDictionary(Of TKey, TValue)

End Interface
