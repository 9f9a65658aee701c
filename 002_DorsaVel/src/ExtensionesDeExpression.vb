' Extension helpers for expressions. One checks that each SQL variable an expression uses is
' declared as a parameter of its owner and offers to define the missing ones. Another finds the
' expression's business item in the nearest catalog view up the visual tree, and a third picks an
' icon for the expression. Missing parameters are handled in order: one confirmation prompt, then
' one editing panel per variable, and each parameter accepted in its panel is appended to the
' owner's list.
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Paneles
Imports DorsaVel.Reports

Public Module ExtensionesDeExpression
    <Runtime.CompilerServices.Extension()>
    Public Function CheckExpressionParameters(expresion As IExpression, pf As Common.IParameterDependent, cat As ICommonCatalog) As Boolean
        ' Keeps variables that start with @, are not @user, and have no parameter in pf with an
        ' EsEquivalente key. For example, SQL using @from, @user and an already declared @to
        ' yields only @from.
        Dim vars = expresion.SqlVariables.Where(Function(v) v.StartsWith("@") And Not "@user".EsEquivalente(v) AndAlso (pf.Parameters.FirstOrDefault(Function(p) p.Key.EsEquivalente(v)) Is Nothing)).ToList
        If vars.Count > 0 Then
            Dim msj As String
            If vars.Count = 1 Then
                msj = String.Format(Language.Literals.TheParameterParameterHasNotBeenDefined, vars.Single) & vbNewLine & vbNewLine & Language.Literals.WouldYouLikeToDefineItNow
            Else
                msj = String.Format(Language.Literals.TheParametersParametersHaveNotBeenDefined, String.Join(", ", vars)) & vbNewLine & vbNewLine & Language.Literals.WouldYouLikeToDefineThemNow
            End If
            ' Declining returns False so the caller can stop. Accepting leads to True even when
            ' some panels are cancelled, because each parameter is appended only when its panel
            ' reports success.
            If UserInteraction.PreguntaCancelable(msj, False) Then
                For Each Variable In vars
                    Dim parameter As New Parameter With {.Key = Variable, .Description = Variable.NormalizarLiteral(Globalization.CultureInfo.CurrentCulture)}
                    ' If the catalog already holds a parameter with an equivalent key, its
                    ' settings are copied into the new one before the panel opens.
                    Dim taken = cat.Parameters.FirstOrDefault(Function(p) p.Key.EsEquivalente(Variable))
                    If taken IsNot Nothing Then
                        parameter.CopyAllFrom(taken)
                    End If
                    If VentanaBase.MostrarVentana(New PanelParametro(parameter, pf.Parameters, pf, cat)) Then pf.Parameters = pf.Parameters.Concat({parameter})
                Next
            Else
                Return False
            End If
        End If
        Return True
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub LocalizeBusinessItemOnCatalog(exp As CronoExpression, view As DependencyObject)
        Dim control = view.VisualTreeAncestor(Of IControlWithCatalogView)()
        If Not control Is Nothing Then
            ExtensionesDeIControlWithCatalogView.FindBusinessItem(control, exp.BusinessItem)
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function Icon(exp As CronoExpression) As Media.Imaging.BitmapImage
        ' The checks run in order. A business item shows its own icon, a sub-expression with no
        ' catalog is green, an indicator is red and anything else is blue. An indicator whose
        ' value is such a sub-expression therefore shows green.
        If TypeOf exp.Value Is ICommonBusinessItem Then
            Return DirectCast(exp.Value, ICommonBusinessItem).Icono
        ElseIf TypeOf exp.Value Is IExpression AndAlso exp.ExpressionCatalog Is Nothing Then
            Return BitmapImage("/Resources/img/16x16/bullet_ball_green.png")
        ElseIf exp.EsIndicador Then
            Return BitmapImage("/Resources/img/16x16/bullet_ball_red.png")
        Else
            Return BitmapImage("/Resources/img/16x16/bullet_ball_blue.png")
        End If
    End Function

End Module
