' Models one ETL environment: a name, a list of variable replacements, a data source and a
' background colour, with events raised when the name or colour changes. An environment learns its
' owning collection through Entornos, which the collection sets on insertion. Active status,
' duplication, removal and the strategy file all go through that link.
Imports ValmeZo
Imports Crono.Sql

''' <summary>
''' One environment of an ETL project (Entorno is its old name).
''' </summary>
Partial Public Class EtlEnvironment
    Implements IEnvironment

    Public Entornos As EtlEnvironments
    Public ReadOnly Property EsEntornoActivo As Boolean
        Get
            ' Compares references with the collection's active environment, and is false when the
            ' environment belongs to no collection.
            Return Entornos?.EntornoActivo Is Me
        End Get
    End Property

    Public Event NameChanged(sender As Object, e As EventArgs)
    Public Property Name As String Implements IEnvironment.Name
        Set(value As String)
            _Name = value
            RaiseEvent NameChanged(Me, EventArgs.Empty)
        End Set
        Get
            Return _Name
        End Get
    End Property
    Private _Name As String

    Sub New()
        Me._Variables = New List(Of Sql.Replacement)
    End Sub

    Public Property Variables As List(Of Sql.Replacement)
    <NoSerialize>
    Property Replacements As List(Of Sql.IReplacement) Implements IEnvironment.Replacements
        Get
            ' The list is rebuilt on each get, so items added to the returned list never reach
            ' Variables. The setter replaces Variables, and DirectCast throws if an item is not a
            ' Sql.Replacement.
            Return Variables.Select(Function(v) DirectCast(v, Sql.IReplacement)).ToList
        End Get
        Set(value As List(Of Sql.IReplacement))
            Variables = value.Select(Function(v) DirectCast(v, Sql.Replacement)).ToList
        End Set
    End Property

    Public Property Datasource As Sql.IDataSource Implements IEnvironment.Datasource

    Public Event BackgroundColorChanged(newColor As Common.NamedColor)
    Private _BackgroundColor As Common.NamedColor
    Public Property BackgroundColor As Common.NamedColor Implements IEnvironment.BackgroundColor
        Get
            ' An unset or transparent colour reads as white. The setter raises the event with this
            ' read value, so setting a transparent colour announces white.
            If IsNothing(_BackgroundColor) OrElse _BackgroundColor.IsTransparent Then
                Return Common.NamedColors.White
            Else
                Return _BackgroundColor
            End If
        End Get
        Set(value As Common.NamedColor)
            _BackgroundColor = value
            RaiseEvent BackgroundColorChanged(BackgroundColor)
        End Set
    End Property


    Public Function Duplicar() As EtlEnvironment
        Dim duplicado As EtlEnvironment = New EtlEnvironment With {
            .BackgroundColor = Me.BackgroundColor,
            .Dialect = Me.Dialect
        }
        If Not IsNothing(Datasource) Then 'no se pueden copiar con lo que se rompe la referencia a variables
            duplicado.Datasource = Datasource.CronoSerialize.CronoDeserialize(Of Sql.IDataSource)
        End If

        duplicado.Variables = Variables.CronoSerialize.CronoDeserialize(Of List(Of Sql.Replacement))
        ' Needs the environment to belong to a collection. The duplicate is not added to it here;
        ' EtlEnvironments.Duplicar does that.
        duplicado.Name = Entornos.NextAvaliableName(Function(e As EtlEnvironment) e.Name, Me.Name)

        Return duplicado
    End Function


    Public Sub EliminarEntorno()
        If Me Is Entornos.EntornoActivo Then
            Entornos.EntornoActivo = Nothing
        End If

        Entornos.Remove(Me)

    End Sub

    <NoSerialize>
    Public ReadOnly Property StrategyFile As IO.FileInfo
        Get
            Return Entornos?.Proyecto?.StrategyFile
        End Get
    End Property

End Class

''' <summary>
''' Old name of EtlEnvironment.
''' </summary>
Public Class Entorno
    Inherits EtlEnvironment
End Class
