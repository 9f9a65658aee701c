Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Helpers every part of the product uses without naming the module.
    ''' </summary>
    Public Module CoreModule

        ''' <summary>
        ''' The function's result, or the default value when it throws.
        ''' </summary>
        Public Function [Try](Of T)(f As Func(Of T), defaultValue As T) As T
            Try
                Return f()
            Catch ex As Exception
                Diagnostics.Trace.WriteLine(ex.Message, NameOf([Try]))
                Return defaultValue
            End Try
        End Function

        ''' <summary>
        ''' The function's result, or Nothing when it throws.
        ''' </summary>
        Public Function [Try](Of T)(f As Func(Of T)) As T
            Return [Try](f, Nothing)
        End Function

        ''' <summary>
        ''' Runs the action ignoring any exception; False when it threw.
        ''' </summary>
        Public Function [Try](action As Action) As Boolean
            Try
                action()
                Return True
            Catch ex As Exception
                Diagnostics.Trace.WriteLine(ex.Message, NameOf([Try]))
                Return False
            End Try
        End Function

    End Module

End Namespace
