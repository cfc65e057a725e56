' Stand-in for DevExpress.Data.Filtering (DevExpress, not served by any registry): the registry of custom
' functions that report expressions may call. The stand-in's report renderer calls a registered function when a
' text placeholder reads [Name(arg, ...)]. Written from the callers; only the members they use.
Namespace DevExpress.Data.Filtering

    Public Interface ICustomFunctionOperator
        ReadOnly Property Name As String
        Function Evaluate(ParamArray operands As Object()) As Object
        Function ResultType(ParamArray operands As Type()) As Type
    End Interface

    Public MustInherit Class CriteriaOperator
        Private Shared ReadOnly customFunctions As New Dictionary(Of String, ICustomFunctionOperator)(StringComparer.OrdinalIgnoreCase)

        Public Shared Sub RegisterCustomFunction(customFunction As ICustomFunctionOperator)
            SyncLock customFunctions
                customFunctions(customFunction.Name) = customFunction
            End SyncLock
        End Sub

        Public Shared Function UnregisterCustomFunction(customFunction As ICustomFunctionOperator) As Boolean
            SyncLock customFunctions
                Return customFunctions.Remove(customFunction.Name)
            End SyncLock
        End Function

        Public Shared Function GetCustomFunction(functionName As String) As ICustomFunctionOperator
            SyncLock customFunctions
                Dim f As ICustomFunctionOperator = Nothing
                customFunctions.TryGetValue(functionName, f)
                Return f
            End SyncLock
        End Function
    End Class

End Namespace
