Imports System.Runtime.CompilerServices
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles
Imports DorsaVel.Reports
Imports System.Linq

Namespace Reports
''' <summary>
''' Módulo con métodos auxiliares para la gestión de columnas de las consultas.
''' </summary>
Public Module MetodosColumnas

#Region "Nombres de columnas e icono"

    ''' <summary>
    ''' Obtiene el NameWithIcon correspondiente a la columna. El icono se determina según la expresión de la columna.
    ''' </summary>
    ''' <param name="column">Columna de la que obtener los datos.</param>
    <Extension>
    Public Function ToNameWithIcon(column As QueryColumn) As NameWithIcon
        ' Uses the internal alias, not the display alias; the icon follows the column expression.
        Return New NameWithIcon With {
          .Name = column.AliasInterno,
          .Icon = column.SydadexExpression.Icon
        }
    End Function

#End Region

#Region "Nueva Columna"


    ''' <summary>
    ''' Ventana de asistente para crear una nueva columna manual de una consulta.
    ''' </summary>
    ''' <param name="columnas">Columnas a las que añadir una nueva columna.</param>
    Public Sub NuevaColumnaCalculada(columnas As QueryColumnCollection)
        ' Nothing means the dialog was cancelled, and then no column is added.
        Dim newcol As QueryColumn = NuevaColumnaCalculada(columnas.Query)
        If newcol IsNot Nothing Then columnas.AddColumna(newcol)

    End Sub

    Friend Function NuevaColumnaCalculada(c As Query) As QueryColumn

        Dim newCol As QueryColumn = c.NewColumn
        ' The first column of an empty query is never a final calculation; any later one is.
        newCol.EsCalculoFinal = c.Columns.Count > 0
        If VentanaBase.MostrarVentana(New PanelColumnProperties(newCol, c)) Then
            Return newCol
        Else
            Return Nothing
        End If

    End Function

#End Region

#Region "Añadir nueva operación"

    ''' <summary>
    ''' Añade a la consulta una columna calculada que corresponde a la operación especificada entre col1 y col2.
    ''' </summary>
    Public Sub NuevaColumnaOperacionAB(col1 As QueryColumn, col2 As QueryColumn, operador As OperadoresColumnaCalculada)

        Dim newCol As QueryColumn = col1.Query.NewColumn

        ' If the expression text matches an operation with its own name, the alias is generated.
        ' Otherwise it is built from the display aliases, with "*" shown as "x". For example, "{0}
        ' * {1}" with Sales and Units gives "Sales x Units".
        If String.Format(Pattern(operador), col1.AliasInterno.EncorchetaSiToca, col2.AliasInterno.EncorchetaSiToca).OperationWithCustomName().HasValue() Then

            newCol.AutomaticAlias = True

        Else

            newCol.Alias = String.Format(Pattern(operador), col1.Alias, col2.Alias).Replace("*", "x")

        End If

        ' The expression uses the internal aliases, bracketed where needed, while the name uses
        ' the display aliases.
        newCol.SydadexExpression.Value = String.Format(Pattern(operador), col1.AliasInterno.EncorchetaSiToca, col2.AliasInterno.EncorchetaSiToca).ToExpression(Nothing)

        ' Percentage operators get one decimal and ratio or margin operators two. Every other
        ' operator copies col1's format, or gets Nothing when col1 has none.
        If EsFormatoPorcentaje(operador) Then
            newCol.Format = New PercentageFormat(1)
        ElseIf IsNumericFormat(operador) Then
            newCol.Format = New NumberFormat(2)
        Else
            newCol.Format = col1.Format?.SydadexClone()
        End If

        ' The column is added to col1's collection; col2 is referenced only by its internal alias
        ' in the expression.
        col1.Columns.AddColumna(newCol)

    End Sub

    Private Function EsDivision(op As OperadoresColumnaCalculada) As Boolean
        Return {OperadoresColumnaCalculada.RestaPorcenjae, OperadoresColumnaCalculada.DivisionRatio, OperadoresColumnaCalculada.DivisionPorcentaje, OperadoresColumnaCalculada.Variacion, OperadoresColumnaCalculada.Margen}.Contains(op)
    End Function

    Private Function EsFormatoPorcentaje(op As OperadoresColumnaCalculada) As Boolean
        Return {OperadoresColumnaCalculada.RestaPorcenjae, OperadoresColumnaCalculada.DivisionPorcentaje, OperadoresColumnaCalculada.Variacion}.Contains(op)
    End Function

    Private Function IsNumericFormat(op As OperadoresColumnaCalculada) As Boolean
        Return {OperadoresColumnaCalculada.Margen, OperadoresColumnaCalculada.DivisionRatio}.Contains(op)
    End Function

    ''' <summary>
    ''' Every operator value must carry a PatternAttribute whose format string takes the two
    ''' operands as {0} and {1}.
    ''' </summary>
    Private Function Pattern(op As OperadoresColumnaCalculada) As String
        Return op.GetEnumAttribute(Of PatternAttribute).Pattern
    End Function

#End Region

#Region "ViewModels"

    ''' <summary>
    ''' Colección de QueryColumnCollection -> constructor de QueryColumnViewModelCollection
    ''' </summary>
    Private ReadOnly QueryColumnsCollectionsConstructors As Dictionary(Of Type, Func(Of QueryColumnCollection, QueryColumnViewModelCollection)) = New Dictionary(Of Type, Func(Of QueryColumnCollection, QueryColumnViewModelCollection))()

    ''' <summary>
    ''' Registering the base type means any QueryColumnCollection subclass resolves at least to this
    ''' factory.
    ''' </summary>
    Sub New()
        RegisterViewModelsConstructor(Of QueryColumnCollection)(Function(cols As QueryColumnCollection) New QueryColumnViewModelCollection(cols))
    End Sub

    ''' <summary>
    ''' Diccionario de QueryColumnCollection - QueryColumnViewModelCollection
    ''' </summary>
    Private ColumnsViewModels As New Dictionary(Of QueryColumnCollection, QueryColumnViewModelCollection)

    ''' <summary>
    ''' Registra el método pasado como parámetro como constructor de los viewmodels de columnas para el tipo de colección de columnas pasado como genérico.
    ''' </summary>
    ''' <typeparam name="T">Tipo de colección para el que vincular los viewmodels que invoca <paramref name="fabric"/>.</typeparam>
    ''' <param name="fabric">Método que construye los viewmodels.</param>
    Public Sub RegisterViewModelsConstructor(Of T As QueryColumnCollection)(fabric As Func(Of QueryColumnCollection, QueryColumnViewModelCollection))
        ' Dictionary.Add throws if the type is already registered, so each collection type can be
        ' registered only once, the base type included.
        QueryColumnsCollectionsConstructors.Add(GetType(T), fabric)
    End Sub

    ''' <summary>
    ''' Obtiene el constructor de los viewmodels de columna vinculado con el tipo de la colección de columnas.
    ''' </summary>
    Private Function GetCollectionViewModelConstructor(columns As QueryColumnCollection) As Func(Of QueryColumnCollection, QueryColumnViewModelCollection)

        Dim columnsType As Type = columns.GetType()
        Dim fabric As Func(Of QueryColumnCollection, QueryColumnViewModelCollection) = Nothing
        ' Walks up the base types until a factory is found, so an exact registration wins over a
        ' base one. A subclass with no registration of its own uses the base factory.
        While (fabric Is Nothing AndAlso GetType(QueryColumnCollection).IsAssignableFrom(columnsType))
            fabric = QueryColumnsCollectionsConstructors.GetIfExists(columnsType, Nothing)
            If fabric Is Nothing Then
                columnsType = columnsType.BaseType
            End If
        End While

        Return fabric

    End Function

    ''' <summary>
    ''' Devuelve (crea y registra si es necesario) el ViewModel de tipo QueryColumnViewModelCollection para la coleccion de columnas pasada como parámetro.
    ''' </summary>
    ''' <param name="columnas">Colección de la que obtener su ViewModel.</param>
    <Extension>
    Public Function ViewModels(columnas As QueryColumnCollection) As QueryColumnViewModelCollection

        ' One view model collection is cached per column collection and reused until DesVincular
        ' removes it.
        If ColumnsViewModels.ContainsKey(columnas) Then

            Return ColumnsViewModels(columnas)

        Else

            Dim fabric As Func(Of QueryColumnCollection, QueryColumnViewModelCollection) = GetCollectionViewModelConstructor(columnas)
            Dim kk = fabric.Invoke(columnas)

            ColumnsViewModels(columnas) = kk

            Return kk

        End If

    End Function

    ''' <summary>
    ''' Devuelve la <see cref="QueryColumnCollection"/> vinculada con los ViewModels pasados como parámetro.
    ''' </summary>
    ''' <param name="viewModels">ViewModels de los que obtener la <see cref="QueryColumnCollection"/> correspondiente.</param>
    <Extension>
    Public Function Columns(viewModels As QueryColumnViewModelCollection) As QueryColumnCollection

        ' The reverse lookup scans every entry. Single throws if one view model instance is stored
        ' under two collections.
        If ColumnsViewModels.ContainsValue(viewModels) Then

            Return ColumnsViewModels.Single(Function(kv As KeyValuePair(Of QueryColumnCollection, QueryColumnViewModelCollection)) kv.Value Is viewModels).Key

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Desvincula la colección de columnas de su viewmodel.
    ''' </summary>
    ''' <param name="columnas">Colección de columnas a desvincular.</param>
    <Extension>
    Public Sub DesVincular(columnas As QueryColumnCollection)
        ' Disposes before removing. A later ViewModels call builds a fresh instance, and an
        ' unlinked collection is ignored.
        If ColumnsViewModels.ContainsKey(columnas) Then
            ColumnsViewModels(columnas).Dispose()
            ColumnsViewModels.Remove(columnas)
        End If
    End Sub

#End Region

End Module
End Namespace
