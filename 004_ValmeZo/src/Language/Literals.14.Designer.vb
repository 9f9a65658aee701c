Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property GlobalSender As String
        Get
            Return ResourceManager.GetString("GlobalSender", resourceCulture)
        End Get
    End Property

End Class
End Namespace
