' Names the column-properties views: general, format, column format and data input.
Namespace Reports
    Public Enum VistasPropiedadesColumna

        General
        Format
        ColumnFormat
        DataInput

    End Enum

End Namespace
