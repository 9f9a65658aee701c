' Edits a single value in a modal panel and reports whether the user confirmed the edit. The typed
' Show returns either the edited value or the original one, so callers can assign the result
' unconditionally. The engine overload sends statement-execution actions to the CronoSQL
' expression editor and every other value to this panel. ShowAction deserializes an XML element
' into an action, edits it through that overload, and on success writes the result back into the
' same element.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Crono.Sql
Namespace Paneles
    Partial Public Class PanelEditValue
        Inherits PanelBase

        Public Property Label As String

        Public Property Value As Object


        Public Property ValueType As Type

        Private Sub New(ByVal tipoValor As Type, ByVal instance As Object, ByVal etiqueta As String)
            MyBase.New("CRONO")

            ' Llamada necesaria por el diseñador.
            InitializeComponent()

            Me.Value = instance
            Me.ValueType = tipoValor
            Me.Label = etiqueta
            ' Actions get a 450-wide panel and other values 360, and the height stays fixed at
            ' MinHeight.
            StartSize = New Size(If(TypeOf instance Is EngineAction, 450, 360), MinHeight)
            IsHeightSizable = False
            AcceptIconVisible = False
            DataContext = New Clon(Me)
        End Sub

        Public Shared Function Show(ByVal type As Type, ByVal value As Object, ByVal label As String) As Object
            Dim pa As New PanelEditValue(type, value, label)
            Dim mostrado = VentanaBase.MostrarVentana(pa)
            ' A window that was not confirmed yields the value passed in, not Nothing.
            Return If(mostrado, pa.Value, value)
        End Function

        Public Shared Function Show(ByVal value As Object, ByVal engine As EngineContext) As Boolean
            If TypeOf value Is ExecuteStatementsAction Then
                Dim act = CType(value, ExecuteStatementsAction)
                Dim exp = act.Sentences.ToExpression
                Dim expresult = PanelEditorCronoSQL.EditExpression(exp, engine)
                ' Only a different instance from the editor counts as an edit. The statements are
                ' then rebuilt by serializing the expression and deserializing it as statements.
                If expresult IsNot exp Then
                    act.Sentences = expresult.CronoSerialize.CronoDeserialize(Of IEnumerable(Of IStatement))()

                    Return True

                End If
                Return False
            End If

            ' A Nothing value gives a Nothing type and the panel has no label.
            Dim pa As New PanelEditValue(value?.GetType, value, Nothing)
            Return VentanaBase.MostrarVentana(pa)
        End Function

        Public Shared Function ShowAction(element As ICmlElement, ByVal engine As EngineContext) As Boolean
            Dim act = element.CronoXml().CronoDeserialize(Of EngineAction)()
            If Show(act, engine) Then
                Dim editedElement = act.CronoSerialize().ToCronoXml()
                ' The element is changed in place, copying its name, attributes and items, so
                ' references the caller already holds see the edit.
                element.Name = editedElement.Name
                element.Attributes = editedElement.Attributes
                element.Items = editedElement.Items
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace
