Partial Public Class LogMessage

    ''' <summary>
    ''' Written in the important style: a message the user should notice (a partial result ...).
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property IsImportant As Boolean
        Get
            Return TextStyle = MessageStyleEnum.Important
        End Get
    End Property

End Class
