Namespace Global.Sydadex.Sql
''' <summary>
''' The value of the property (or of every property of the class or interface) is written
''' encrypted, as ENCRYPTED 'base64', and decrypted when read.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Property)>
Public Class SerializeEncryptedAttrribute
    Inherits Attribute
End Class
End Namespace
