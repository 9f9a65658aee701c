' Resolves expression variables through a stack of scopes. Every lookup walks a lazily built
' security dictionary first and then the pushed dictionaries from the top of the stack down, and
' the first scope containing the key wins. This means CurrentUser always resolves to the security
' entry and shadows any pushed variable of that name, and inner scopes shadow outer ones.
Imports Sydadex.Sql

Public Class ExpressionStack
    Inherits Stack(Of ExpressionDictionary)

    Public Const GlobalVariablesCount As Integer = 1

    Public ReadOnly Property Engine As EngineContext

    Public Sub New(context As EngineContext)
        _Engine = context
    End Sub

    Public Function Item(key As String) As IExpression
        For Each d In StackedDictionaries()
            If d.ContainsKey(key) Then Return d(key)
        Next

        ' A missing variable is an error here. Use GetIfExists to get Nothing instead.
        Throw New SydadexException(String.Format(Language.Literals.UndefinedVariableInDictionaryKeyColonParameterBetweenParentheses, key))
    End Function

    Public ReadOnly Property Keys As IEnumerable(Of String)
        Get
            ' The merge is rebuilt on every access, because Dictionary combines the current stack
            ' each time it is called.
            Return Dictionary.Keys
        End Get
    End Property

    Public Function ContainsKey(key As String) As Boolean
        For Each d In StackedDictionaries()
            If d.ContainsKey(key) Then Return True
        Next

        Return False
    End Function

    Public Function GetIfExists(key As String) As IExpression
        ' A Nothing key returns Nothing instead of throwing. A found key is searched twice, once
        ' by ContainsKey and once by Item.
        If key IsNot Nothing AndAlso ContainsKey(key) Then
            Return Me.Item(key)
        Else
            Return Nothing
        End If
    End Function

    Public Function Dictionary() As ExpressionDictionary
        Return StackedDictionaries.Combine
    End Function

    Private Const CurrentUserKey = "CurrentUser"
    Private _SecurityDictionary As ExpressionDictionary
    Public ReadOnly Property SecurityDictionary As ExpressionDictionary
        Get
            ' The dictionary is built on first access and kept, so the user name is fixed from
            ' that moment even if the current request changes later.
            If _SecurityDictionary Is Nothing Then
                _SecurityDictionary = New ExpressionDictionary

                Dim user = Engine?.CurrentRequest?.CurrentUser

                ' IfIsNull is given the Windows user name as the alternative for when there is no
                ' request user or the user has no name.
                _SecurityDictionary.Add(CurrentUserKey, CronoConvert.CreateExpression(ExtensionesDeObject_Common.IfIsNull(user?.Username, CurrentDomain.WindowsUserName)))
            End If

            Return _SecurityDictionary
        End Get
    End Property

    Private Iterator Function StackedDictionaries() As IEnumerable(Of ExpressionDictionary)
        ' Yielding the security dictionary before the stack's own top-to-bottom enumeration is
        ' what gives it priority in every lookup.
        Yield SecurityDictionary

        For Each d In Me
            Yield d
        Next
    End Function

End Class
