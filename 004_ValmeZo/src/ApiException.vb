' Exceptions for API errors: an abstract base over SydadexException that takes an optional
' message, and three concrete kinds. Only the method-not-allowed kind can put the endpoint into
' its message.
Imports Sydadex.Sql
Public MustInherit Class ApiException
    Inherits SydadexException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(msg As String)
        MyBase.New(msg)
    End Sub

End Class

Public Class MethodNotAllowedApiException
    Inherits ApiException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(endpoint As String)
        ' String.Format puts the endpoint into the placeholder of the localized template; the
        ' parameterless overload passes no message at all.
        MyBase.New(String.Format(Language.Literals.TheEndpointParameterDoesNotSupportThisMethod, endpoint))
    End Sub

End Class

Public Class MultipleRowsNotExpectedApiException
    Inherits ApiException

    Public Sub New()
        MyBase.New()
    End Sub

End Class

Public Class RouteNotFoundApiException
    Inherits ApiException

    Public Sub New()
        MyBase.New()
    End Sub

End Class
