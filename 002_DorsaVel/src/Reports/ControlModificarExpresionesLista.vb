' Edits a bound Expresiones list using the ListView named ListaSeleccionados from the template. It
' removes the selected entries and adds chosen values as new SydadexExpression items, skipping any
' already present. A manual editor shows the values one per line; the edited lines may be
' converted to Objeto's data type before they replace the whole list.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace Reports
Partial Public Class ControlModificarExpresionesLista
    Inherits ControlModificarExpresionesConListaValores

    Public Shared ReadOnly ExpresionesProperty As DependencyProperty = DependencyProperty.Register("Expresiones", GetType(Expresiones), GetType(ControlModificarExpresionesLista))
    Public Property Expresiones As Expresiones
        Get
            Return GetValue(ExpresionesProperty)
        End Get
        Set(value As Expresiones)
            SetValue(ExpresionesProperty, value)
        End Set
    End Property

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' QuitarValores needs this field, so the template must be applied before values are
        ' removed.
        ListaSeleccionados = Template.FindName("ListaSeleccionados", Me)
    End Sub

    Private ListaSeleccionados As ListView

    Friend Overrides Sub QuitarValores()
        ' The selection is copied first, because removing items from Expresiones can change
        ' SelectedItems while the loop is running.
        Dim lista As List(Of Object) = ListaSeleccionados.SelectedItems.Cast(Of Object).ToList
        For Each item In lista
            Expresiones.Remove(item)
        Next
    End Sub

    Friend Overrides Sub AnadirValores(valores As IEnumerable)
        For Each value In valores
            ' Duplicates are checked against Valores, not against expression objects, so adding 5
            ' when 5 is already listed changes nothing.
            If Not Expresiones.Valores.Contains(value) Then Expresiones.Add(New SydadexExpression(value))
        Next

    End Sub

    Private Sub EditarManualmente(sender As Object, e As RoutedEventArgs)
        Dim panel As New PanelTexto(String.Join(vbNewLine, Expresiones.Valores), New PanelTextOptions With {.Title = ValmeZo.Language.Literals.Values, .Size = New Size(350, 400)})
        If VentanaBase.MostrarVentana(panel) Then
            ' Empty lines are dropped, so blank lines in the text add no values.
            Dim valores As IEnumerable(Of Object) = panel.Texto.Lineas.Where(Function(linea) Not linea.IsNullOrEmpty())
            Dim tipo = Objeto?.GetDataType()
            ' For an Integer type, the lines "1" and "2" become 1 and 2; for String or an unknown
            ' type, they stay as text.
            If tipo IsNot Nothing AndAlso Not tipo Is GetType(String) Then
                Try
                    ' If any line fails to convert, the exception is caught and every value stays
                    ' as its original string.
                    valores = (From v In valores Select Convert.ChangeType(v, tipo)).ToList
                Catch ex As Exception

                End Try
            End If
            Expresiones.AsignarExpresiones(valores)
        End If

    End Sub

End Class
End Namespace
