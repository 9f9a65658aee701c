''' <summary>
''' Wraps an image as a raw byte array.
''' </summary>
<Sql.SDL("IMAGE BYTES", Sql.SerializationModes.Economy)>
Public Interface IImageBytes
    Property Data As Byte()
End Interface
