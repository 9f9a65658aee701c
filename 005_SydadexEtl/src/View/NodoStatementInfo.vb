' Base node that wraps a statement: it shows the statement's icon and name, opens it in an editor
' on Modify or double click, and reports warnings through the overridable Avisos.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Namespace View
Public Class NodoStatementInfo
    Inherits Nodo
    Public ReadOnly Property Instruccion As StatementInfo


    Protected ReadOnly ComandoModificar As New Wpf.Comando(Literals.Modify, Sub() Modificar())


    Sub New(i As StatementInfo)
        Instruccion = i
        ' The lambda calls the overridable Avisos, so a subclass override is what the node uses.
        ObtenedorAvisos = Function(nodo) Avisos()
        ' With a Nothing statement the node gets no icon, text or commands here; subclasses set
        ' their own.
        If Instruccion IsNot Nothing Then
            Icono = i.Icon.ToImageSource()
            Texto = Instruccion.Name
            ComandoDobleClick = ComandoModificar
            Comandos = {ComandoModificar}
        End If

    End Sub

    Sub Modificar()
        If Instruccion IsNot Nothing Then

            ExtensionesDeTabla.AbrirEnEditor(Me, Instruccion)
        End If
    End Sub

    Public Overridable Iterator Function Avisos() As IEnumerable(Of Aviso)
        ' With no statement, the null-conditional gives Nothing, which If treats as false, so no
        ' warning is yielded.
        If Instruccion?.EstaRepetido() Then
            Yield New Aviso(Literals.RepeatedInstruction)
        End If
    End Function
End Class
End Namespace
