' Multi-value converter that builds a tooltip describing which report sheets a filter applies to.
' The report comes from the first binding and the affected sheet Guids from the second, and each
' Guid is turned into a sheet name through the report.
Imports System.Globalization
Imports ValmeZo
Imports ValmeZo.Language
Imports System.Windows.Data
Imports System.Linq
Imports System.Windows

Namespace Reports
Public Class PredicateToAffectedSheetsToolTipConverter
    Implements IMultiValueConverter

    Public Function Convert(values As Object(), targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

        Dim report As IReport = CType(values.ElementAt(0), IReport)
        Dim affectedSheets As IEnumerable(Of String) = CType(values.ElementAt(1), IEnumerable(Of String))

        If report Is Nothing Then
            Return Nothing
        ElseIf affectedSheets Is Nothing Then
            Return Literals.ThisFilterAppliesAllSheets
        ElseIf affectedSheets.Count = 0 Then
            Return Literals.ThisFilterDoesNotApplyAnySheet
        ElseIf affectedSheets.Count = 1 Then
            Return String.Format(Literals.ThisFilterAppliesOnlyThisSheetColonParameter, report.SheetNameFromGuid(affectedSheets.Single()))
        Else
            ' Two or more Guids become a comma-separated list of sheet names, so sheets named A
            ' and B produce "A, B" inside the message.
            Return String.Format(Literals.ThisFilterAppliesToTheFollowingSheetsColonParameter, String.Join(", ", affectedSheets.Select(Function(sheetGuid As String) report.SheetNameFromGuid(sheetGuid))))
        End If

    End Function

    Public Function ConvertBack(value As Object, targetTypes As Type(), parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
