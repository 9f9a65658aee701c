' Receiver of business items that also accepts expressions, and business items paired with a
' custom SQL function.
Imports Crono.Sql
Imports ValmeZo

Namespace Reports

    Public Interface IExpressionReceiver
        Inherits IBusinessItemReceiver

        Sub RecibirExpresion(exp As IExpression)
        Sub ReceiveFunction(bi As ICommonBusinessItem, op As CustomSqlFunctions)

    End Interface

End Namespace
