Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property GlobalSender As String
        Get
            Return ResourceManager.GetString("GlobalSender", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DefaultEnvironment As String
        Get
            Return ResourceManager.GetString("DefaultEnvironment", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ItIsNotAMarkdownMail As String
        Get
            Return ResourceManager.GetString("ItIsNotAMarkdownMail", resourceCulture)
        End Get
    End Property

End Class
End Namespace
