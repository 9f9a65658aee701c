Namespace Global.Sydadex.Sql
''' <summary>
''' How a class (its SDL attribute) or a call is serialized. Economy leaves out default and empty
''' values; OneLine writes everything on one line; CustomSerialization writes ICustomSerialize.SerializeAs
''' after the keyword; Text writes the keyword and its content only; Deserialize classes are read but
''' written as their content. XML, Attributes, FromJson and Change keep the full clause form.
''' </summary>
<Flags>
Public Enum SerializationModes
    [Default] = 0
    Economy = 1
    OneLine = 2
    CustomSerialization = 4
    Text = 8
    Deserialize = 16
    XML = 32
    Attributes = 64
    FromJson = 128
    Change = 256
End Enum
End Namespace
