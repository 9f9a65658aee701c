' Column-properties module for the Format view. It holds the column's format in Format for editing
' and writes it back to the column on SaveChanges, which CanSaveChanges always allows.
Imports ValmeZo
Imports Crono.Sql

Namespace Reports
    Partial Public Class PanelColumnFormatModule
        Inherits PanelColumnModuleBase

        Public Overrides ReadOnly Property LinkedView As VistasPropiedadesColumna = VistasPropiedadesColumna.Format
        Property Format As IFormat

        Private ReadOnly Column As Common.QueryColumn

        Sub New(col As Common.QueryColumn)
            InitializeComponent()
            Me.Column = col
            Me.Format = col.Format
        End Sub

        Public Overrides Sub SaveChanges()
            Column.Format = Format
        End Sub

        Public Overrides Function CanSaveChanges() As Boolean
            Return True
        End Function
    End Class
End Namespace
