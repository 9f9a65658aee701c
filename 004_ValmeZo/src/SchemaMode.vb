''' <summary>
''' What a schema operation covers: the schema, the data, or both.
''' </summary>
Public Enum SchemaMode
    OnlySchema
    OnlyData
    Both
End Enum
