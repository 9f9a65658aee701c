' Builds a numeric format string that displays currency the way a given NumberFormatInfo would.
' Its pattern indexes select templates from the two tables, where "n" marks the number and "$" the
' symbol.
Imports System.Globalization

Public Module ExtensionesDeNumberFormatInfo

	'http://msdn.microsoft.com/en-us/library/system.globalization.numberformatinfo.currencypositivepattern(v=vs.110).aspx
	Private ReadOnly NegativePatternStrings As String() = {"($n)", "-$n", "$-n", "$n-", "(n$)", "-n$", "n-$", "n$-", "-n $", "-$ n", "n $-", "$ n-", "$ -n", "n- $", "($ n)", "(n $)", "$- n", "(n $)", "(n $)", "(n $)", "(n $)"}
	Private ReadOnly PositivePatterns As String() = {"$n", "n$", "$ n", "n $"}

	''' <summary>
	'''  Devuelve el patrón de visualización del tipo monetario de <paramref name="nf"/>
	''' </summary>
	''' <param name="nf">El formato numérico de la cultura</param>
	<System.Runtime.CompilerServices.Extension()>
	Public Function DisplayCurrencyPattern(nf As NumberFormatInfo) As String

		' When the symbol matches the current thread culture, the standard "C" format with the
		' digit count is enough. For example, two digits give "C2".
		Dim ns As NumberFormatInfo = CurrentThread.CurrentCulture.NumberFormat
		If nf.CurrencySymbol = ns.CurrencySymbol Then
			Return String.Format("C{0}", nf.CurrencyDecimalDigits)
		Else
			' For example, two decimal digits give "#,0.00" and zero digits leave "#,0".
			Dim parte_entera As String = "#,0"
			If nf.CurrencyDecimalDigits > 0 Then
				Dim parte_decimal = New String("0"c, nf.CurrencyDecimalDigits)
				parte_entera += String.Format(".{0}", parte_decimal)
			End If
			' Dots in the symbol are escaped so the format does not read them as decimal points.
			Dim simbolo = nf.CurrencySymbol.Replace(".", "\.")
			Dim pos_format As String
			Dim neg_format As String
			pos_format = PositivePatterns.ElementAt(nf.CurrencyPositivePattern)
			neg_format = NegativePatternStrings.ElementAt(nf.CurrencyNegativePattern)
			' "n" is replaced before "$", so any letter n inside the symbol is not turned into the
			' number part.
			Dim positivo = pos_format.Replace("n", parte_entera).Replace("$", simbolo)
			' A second section for negatives is added only when the negative template, with "-n"
			' removed, differs from the positive template. For example, a symbol "€" with positive
			' index 3 and negative index 8 gives "#,0.00 €;-#,0.00 €".
			If neg_format.Replace("-n", String.Empty) <> pos_format Then
				Dim negativo = neg_format.Replace("n", parte_entera).Replace("$", simbolo)
				Return String.Format("{0};{1}", positivo, negativo)
			End If
			Return positivo
		End If

	End Function

End Module
