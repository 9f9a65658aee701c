Imports ValmeZo

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Implemented by items that carry an IFormat, which is read and replaced through Format.
    ''' </summary>
    Public Interface IFormatable
        Property Format As IFormat
    End Interface
End Namespace
