' Rewrites DevExpress filter criteria so that text searches for numeric strings also match the
' number in its culture-formatted form. Patch builds a fresh instance for each call and visits the
' whole criteria tree with it.
Imports DevExpress.Data.Filtering

Friend Class GridSearchPatcher
    Inherits CriteriaPatcherBase

#Region "Constructor"
    Private Sub New()
        'su uso es de manera static
    End Sub
#End Region

#Region "Métodos públicos"
    Public Shared Function Patch(source As CriteriaOperator) As CriteriaOperator

        Dim processor = New GridSearchPatcher()
        Dim patched = processor.AcceptOperator(source)

        Return patched
    End Function
#End Region

#Region "Métodos protegidos"
    ''' <summary>
    ''' A Contains, StartsWith or EndsWith call whose second operand is a numeric string constant
    ''' becomes an Or of the original call and a copy that searches the N-formatted number, which
    ''' adds current-culture group separators. A failed conversion falls back to Double.MinValue.
    ''' Other calls go through the base visitor.
    ''' </summary>
    Protected Overrides Function VisitFunction(theOperator As FunctionOperator) As CriteriaOperator
        If theOperator.Operands.Count > 1 Then
            Dim o As CriteriaOperator = theOperator.Operands(1)
            If TypeOf o Is OperandValue Then
                Dim v = DirectCast(o, OperandValue).Value
                If TypeOf v Is String AndAlso
                   CStr(v).IsNumericString Then
                    Select Case theOperator.OperatorType
                        Case FunctionOperatorType.Contains, FunctionOperatorType.EndsWith, FunctionOperatorType.StartsWith
                            Dim result = [Try](Function() CDbl(v), Double.MinValue)
                            Dim newSearchValue = ExtensionesDeObject_Sql.SydadexSerialize(result.ToString(String.Format("N{0}", result.NumberOfDecimals), CurrentThread.CurrentCulture.NumberFormat))
                            Return New GroupOperator(GroupOperatorType.Or, theOperator, New FunctionOperator(theOperator.OperatorType, theOperator.Operands(0), CriteriaOperator.Parse(newSearchValue)))
                    End Select
                End If
            End If
        End If
        Return MyBase.VisitFunction(theOperator)
    End Function
#End Region

End Class
