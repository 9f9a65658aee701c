' Two XML-serialized contracts with SDL names: IAmazonKey adds an access key pair and an
' anonymous-access switch to drive credentials, and IAmazonS3Bucket adds a bucket name and region
' to a drive.
Imports Sydadex.Sql

<SDL("AMAZON KEY", SerializationModes.XML)>
Public Interface IAmazonKey
    Inherits IDriveCredentials

    <DontSerializeDefaultValue>
    <DefaultValue(False)>
    Property UseAnonymousAccess As Boolean

    Property Name As String

    Property AccessKey As String

    Property SecretKey As String
End Interface


<SDL("AMAZON BUCKET", SerializationModes.XML)>
Public Interface IAmazonS3Bucket
    Inherits IDrive

    Property BucketName As String
    Property Region As String

End Interface
