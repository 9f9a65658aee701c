' Describes a cash-register entity keyed by a three-character code that is left-padded with zeros,
' with two display-only fields that are not stored in the database. It also has a shared helper
' that reports how many days a month has and whether that month is a leap-year February.
Imports ValmeZo.Language
Imports Sydadex.Sql

<PrimaryKey("CashCode", DisplayName:="Nro. Caja")>
Public Class Cash : Inherits Entity

    <Icon(Icon.Shop)>
    <PrimaryKey, Required, DisplayName("Nro. Caja")>
    <StringValidation(3, PadLeft:="0")>
    Public Property CashCode As String


    <DbIgnore>
    <DisplayName("Nro. Establecimiento")>
    Public Property ConnectionPointCode As String

    <DbIgnore>
    <IgnoreForSearch>
    <DisplayName("Fecha")>
    Public Property EntryDate As Date

#Region " Object Initializers "

    Public Shared Function midl_bisiesto_y_fin_de_mes_contable(anio As Integer, mes As Integer, mes_contable As Integer) As (cantidad_dias As Integer, midl_bisiesto As Boolean)
        Dim midl_bisiesto As Boolean
        Dim cantidad_dias As Integer

        midl_bisiesto = DateTime.IsLeapYear(anio) And mes = 2
        ' Goes to the first of the month, adds a month and steps back one day. For anio 2024 and
        ' mes 2, that is 1 Feb, then 1 Mar, then 29 Feb, which gives 29. A mes outside 1 to 12
        ' makes the Date constructor throw.
        cantidad_dias = New Date(anio, mes, 1).AddMonths(1).AddDays(-1).Day()

        Return (
            cantidad_dias,
            midl_bisiesto
        )
    End Function

#End Region

End Class
