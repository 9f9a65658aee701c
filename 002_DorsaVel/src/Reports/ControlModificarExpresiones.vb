' Shows the editor for a filter expression and swaps the whole control template whenever the
' operator changes. The Operador change callback picks a template from the control's resources by
' operator kind. It applies the template only if it differs from the current one, and first
' detaches the current visual root from its data. Objeto and Expresiones carry what the templates
' edit, and Query exposes the first expression when it is a query.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Crono.Sql

Namespace Reports
Public Class ControlModificarExpresiones
    Inherits Control

    Public Sub New()
        MyBase.New
        InitializeComponent()
    End Sub
    Public Shared ReadOnly ObjetoProperty As DependencyProperty = DependencyProperty.Register(NameOf(Objeto), GetType(ICommonBusinessItem), GetType(ControlModificarExpresiones))

    Public Shadows Property Objeto As ICommonBusinessItem
        Get
            Return GetValue(ObjetoProperty)
        End Get
        Set(value As ICommonBusinessItem)
            SetValue(ObjetoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExpresionesProperty As DependencyProperty = DependencyProperty.Register(NameOf(Expresiones), GetType(Expresiones), GetType(ControlModificarExpresiones))

    Public Shadows Property Expresiones As Expresiones
        Get
            Return GetValue(ExpresionesProperty)
        End Get
        Set(value As Expresiones)
            SetValue(ExpresionesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly OperadorProperty As DependencyProperty = DependencyProperty.Register(NameOf(Operador), GetType(OperatorType), GetType(ControlModificarExpresiones), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OperadorCambiado)))
    Public Shadows Property Operador As OperatorType
        Get
            Return GetValue(OperadorProperty)
        End Get
        Set(value As OperatorType)
            SetValue(OperadorProperty, value)
        End Set
    End Property

    Private Shared Sub OperadorCambiado(cme As ControlModificarExpresiones, e As DependencyPropertyChangedEventArgs)
        ' Only the new operator decides the template, so switching between two single-value
        ' operators keeps the same template and its visual tree.
        Dim t = cme.TemplateParaOperador(e.NewValue)
        If cme.Template IsNot t Then
            Dim f As FrameworkElement = Nothing
            ' GetVisualChild(0) throws when no template child exists yet, or after a Nothing
            ' template. The failure is ignored, and nothing is detached.
            Try
                f = cme.GetVisualChild(0)
            Catch
            End Try
            If f IsNot Nothing Then f.DataContext = Nothing
            cme.Template = t
        End If
    End Sub

    Private Function TemplateParaOperador(op As OperatorType) As ControlTemplate
        If op.EsLista() Then
            Return Resources("Listas")
        ElseIf op.EsEntre() Then
            Return Resources("Entre")
        Else
            ' IsNull and IsNotNull take no value, so they get no template and the control shows
            ' nothing.
            Select Case op
                Case _
                    OperatorType.IsNotNull,
                    OperatorType.IsNull
                    Return Nothing
                Case Else
                    Return Resources("Single")
            End Select
        End If
    End Function

    Public ReadOnly Property Query As Query
        Get
            If TypeOf Expresiones.FirstOrDefault() Is Query Then
                Return Expresiones.FirstOrDefault()
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class

End Namespace
