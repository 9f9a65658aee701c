' Edits CronoSQL text in a modal panel and validates it before it is used. The constructor stores
' the text, an optional parameter dependent and an optional catalog. The Verify command and
' GuardarCambios both run SqlCorrecta, which shows its own message for each failure. The
' EditarExpresion overloads open the panel and parse the accepted text into an expression. They
' return Nothing for empty text, or the original expression when the window was not confirmed.
Imports ValmeZo
Imports Crono.Sql
Namespace Paneles
    Partial Public Class PanelEditorDeExpresiones
        Inherits PanelBase

        Public Property SQL As String

        Public Property Catalogo As ICommonCatalog

        Public Sub New(ByVal cronosql As String, ByVal pd As IParameterDependent, ByVal cat As ICommonCatalog)
            MyBase.New(ValmeZo.Language.Literals.ExpressionEditor)

            ' Llamada necesaria por el diseñador.
            InitializeComponent()

            SQL = cronosql
            Catalogo = cat
            Me.ParameterDependant = pd
            DataContext = New Clon(Me)
            AcceptIconVisible = False
        End Sub
        Private ReadOnly ParameterDependant As IParameterDependent
        ''' <summary>
        ''' Exposed through VerifyCommand so the view can bind the check without saving.
        ''' </summary>
        Private _VerifyCommand As New Comando(Sub() Verify())
        Public ReadOnly Property VerifyCommand As Comando
            Get
                Return _VerifyCommand
            End Get
        End Property

        Private Sub Verify()
            ' Only success needs a message here, because SqlCorrecta already reports each failure.
            If SqlCorrecta() Then UserInteraction.Box(ValmeZo.Language.Literals.SyntaxCorrect)
        End Sub
        Private Function SqlCorrecta() As Boolean
            ' The parameter check runs before the syntax parse, and only when a parameter
            ' dependent was supplied.
            If ParameterDependant IsNot Nothing AndAlso Not CheckExpressionParameters(SQL.TryToExpression(Catalogo), ParameterDependant, Catalogo) Then
                UserInteraction.Box(ValmeZo.Language.Literals.YouMustDefinieVariableToUseThem)
                Return False
            End If
            Try
                ' Null or empty text passes without parsing. The parse result is discarded, so
                ' only a thrown exception makes the text invalid.
                If SQL.NotIsNullOrEmpty() Then SQL.ToExpression(Catalogo)
                Return True
            Catch ex As Exception
                UserInteraction.Box(ValmeZo.Language.Literals.TheExpressionIsNotCorrect, ex)
                Return False
            End Try
        End Function


        Public Shared Function EditarExpresion(ByVal exp As CronoExpression, ByVal pd As IParameterDependent, ByVal cat As ICommonCatalog) As IExpression
            Dim pa As New PanelEditorDeExpresiones(exp?.CronoSql(), pd, cat)
            Dim mostrado = VentanaBase.MostrarVentana(pa)
            If mostrado Then
                ' Accepting empty text clears the expression instead of parsing it.
                If pa.SQL.IsNullOrEmpty Then Return Nothing
                Return pa.SQL.ToExpression(cat)
            End If
            Return exp
        End Function

        Public Shared Function EditarExpresion(ByVal exp As IExpression) As IExpression
            ' With no parameter dependent or catalog, validation skips the parameter check and
            ' parses without a catalog.
            Dim pa As New PanelEditorDeExpresiones(exp?.CronoSql(), Nothing, Nothing)
            Dim mostrado = VentanaBase.MostrarVentana(pa)
            If mostrado Then
                If pa.SQL.IsNullOrEmpty Then Return Nothing
                Return pa.SQL.ToExpression
            End If
            Return exp
        End Function

        ''' <summary>
        ''' Saving uses the same check as Verify, so invalid text shows its error and returns False.
        ''' </summary>
        Public Overrides Function GuardarCambios() As Boolean
            Return SqlCorrecta()
        End Function
    End Class
End Namespace
