Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeAuthenticatedUser

    <Extension> Public Function DefaultParseOptions(user As AuthenticatedUser) As ParseOptions
        Return New ParseOptions() With {
                .AllowCrossJoins = True,
                .Variables = {user.UserVariable}.ToList
            }
    End Function

    <Extension> Public Function UserVariable(user As AuthenticatedUser) As ISqlVariable
        ' A null user or null username is bound as a database null, so @USER is always defined.
        Return New SqlVariable("@USER", SydadexConvert.CreateExpression((user?.Username).DbNullIfNull))
    End Function

    ''' <summary>
    ''' Passes AuthenticatedUser.DefaultAnonymous to IfIsNull as the fallback for a null user.
    ''' </summary>
    <Extension> Public Function AnonymousIfNull(user As AuthenticatedUser) As AuthenticatedUser
        Return user.IfIsNull(AuthenticatedUser.DefaultAnonymous)
    End Function

    <Extension> Public Function IsAnonymous(user As AuthenticatedUser) As Boolean
        ' A null user, a null username and the username "?" all count as anonymous; OrElse stops
        ' after the null-conditional test, so user.Username is read directly only when user is not
        ' null.
        Return user?.Username Is Nothing OrElse user.Username = "?"
    End Function

End Module
