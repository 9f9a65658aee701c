Imports ValmeZo

Namespace Controls
''' <summary>
''' The CronoSQL editor of an expression: an <see cref="EditorCronoSQL"/> (its Text can be bound)
''' with the dialect of the text ("Crono" for the CronoSQL expressions of a catalog, otherwise
''' T-SQL) and the catalog whose business items the expressions name.
''' </summary>
Public Class CronoSqlEditor
    Inherits EditorCronoSQL

    Public Shared ReadOnly DialectProperty As DependencyProperty = DependencyProperty.Register("Dialect", GetType(String), GetType(CronoSqlEditor), New FrameworkPropertyMetadata("Crono"))
    Public Shared ReadOnly CatalogoProperty As DependencyProperty = DependencyProperty.Register("Catalogo", GetType(ICommonCatalog), GetType(CronoSqlEditor), New FrameworkPropertyMetadata(Nothing))

    Public Property Dialect As String
        Get
            Return GetValue(DialectProperty)
        End Get
        Set(value As String)
            SetValue(DialectProperty, value)
        End Set
    End Property

    Public Property Catalogo As ICommonCatalog
        Get
            Return GetValue(CatalogoProperty)
        End Get
        Set(value As ICommonCatalog)
            SetValue(CatalogoProperty, value)
        End Set
    End Property

    ''' <summary>True when the text is CronoSQL (expressions over <see cref="Catalogo"/>).</summary>
    Public ReadOnly Property IsCronoSql As Boolean
        Get
            Return String.Equals(Dialect, "Crono", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property
End Class
End Namespace
