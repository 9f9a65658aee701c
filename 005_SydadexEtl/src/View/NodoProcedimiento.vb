' Builds a node for a procedure statement, or for a called name that matches no procedure in the
' project. A workflow procedure shown in workflow view mode expands into one child per call from
' Procedimiento.Llamadas. Each child keeps this procedure as its parent. A child with a parent
' gets an extra command that runs the parent's child procedures starting from that child. A
' name-only node shows a package icon, and a double click tries to open a matching .sql file in
' the project folder.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Namespace View
Public Class NodoProcedimiento
    Inherits NodoStatementInfo

    Public ReadOnly Property Procedimiento As ProcedureStatementInfo

    Public ReadOnly ParentProcedure As ProcedureStatementInfo

    ''' <summary>
    ''' Re-reads the procedure from the project by name and then refreshes the node.
    ''' </summary>
    Private ReadOnly ActualizarProcedimientoCommand As Wpf.Comando = New Comando(Literals.Update, Sub() ActualizarProcedimiento())

    Private ReadOnly TryOpenByNameCommand As New Comando(Sub() TryOpenByName())

    Sub New([proc] As ProcedureStatementInfo, Optional parent As ProcedureStatementInfo = Nothing)
        MyBase.New([proc])
        Me.Procedimiento = [proc]
        Me.ParentProcedure = parent
        ' The update command is appended after the procedure's own commands.
        Comandos = Procedimiento.Comandos.Concat({ActualizarProcedimientoCommand})
        ComandoDobleClick = ComandoModificar
        ' Children are wired up only for workflows in workflow view mode; otherwise this
        ' constructor sets no child provider.
        If ([proc].EsWorkflow AndAlso [proc].Project.ProceduresViewMode = ProceduresViewMode.Workflow) Then
            ObtenedorHijos = Function(nodo) Me.Nodos()
            ' Nodos already yields NodoProcedimiento, so building a node from a child only needs a
            ' cast.
            ConstructorNodos = Function(n) DirectCast(n, Nodo)
            AutoExpandir = True
            Comandos = Comandos.Concat({Nothing, CollapseAllCommand, CollapseChildrenCommand})
        End If

        If parent IsNot Nothing Then
            Dim comandos_proc = Comandos.ToList()
            Dim comando_ejecutar = comandos_proc.FindCommandById("EXECUTE")
            ' The new command is inserted right after the EXECUTE command so the two appear
            ' together. Running it asks the parent to execute its child procedures from this one.
            comandos_proc.Insert(comandos_proc.IndexOf(comando_ejecutar) + 1, New Comando(Literals.ExecuteFromHere, Sub() parent.ExecuteChildrenProceduresFrom([proc])) With {.Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/media_play.png")})
            Comandos = comandos_proc
        End If
    End Sub


    ''' <summary>
    ''' Used for a call whose name matches no procedure. The base gets Nothing, so Procedimiento
    ''' stays Nothing and Avisos reports that the procedure does not exist.
    ''' </summary>
    Sub New([nombre] As String, parent As ProcedureStatementInfo)
        MyBase.New(Nothing)
        Me.ParentProcedure = parent
        Icono = ImagenesArbol.IcoPackage
        Texto = [nombre]
        ComandoDobleClick = TryOpenByNameCommand
    End Sub

    ''' <summary>
    ''' If the name lookup fails, Procedimiento becomes Nothing and the node then reports the
    ''' missing procedure instead of keeping a stale object.
    ''' </summary>
    Public Sub ActualizarProcedimiento()
        If Procedimiento Is Nothing Then
            Actualizar()
            Return
        End If
        Dim pyto = Procedimiento.Project
        ' Writes the backing field because the property is ReadOnly.
        _Procedimiento = pyto.BuscarProcedimiento(Procedimiento.Name)
        Actualizar()
    End Sub

    Private Sub TryOpenByName()


        Dim pyto = ParentProcedure?.Project
        If pyto Is Nothing Then Return
        ' Reads the first value that the "[LOAD {0}]" pattern pulls from the text. For example,
        ' "[LOAD Clientes]" leads to a search for "Clientes.sql".
        Dim fs = Texto.UnFormat("[LOAD {0}]".NoTranslate(), True).FirstOrDefault
        If fs.IsNotNullOrEmpty Then
            Dim fichero = pyto.Carpeta.FindFile($"{fs}.sql".NoTranslate())
            If fichero IsNot Nothing AndAlso fichero.Exists Then
                ExtensionesDeTabla.AbrirEnEditor(Me, fichero)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Yields children in the order of the calls: a call that resolves becomes a full procedure
    ''' node, and one that does not becomes a name-only node. With no procedure, a warning is shown
    ''' and no children are yielded.
    ''' </summary>
    Iterator Function Nodos() As IEnumerable(Of NodoProcedimiento)
        Dim pyto = Procedimiento?.Project
        If Procedimiento IsNot Nothing Then
            For Each n In Procedimiento.Llamadas()
                Dim proc = pyto.BuscarProcedimiento(n)
                If proc IsNot Nothing Then
                    Yield New NodoProcedimiento(proc, Procedimiento)
                Else
                    Yield New NodoProcedimiento(n, Procedimiento)
                End If

            Next
        Else
            UserInteraction.BoxWarning(String.Format(Literals.TheProcedureParameterBetweenQuotesNotFoundProbablyHasBeenDeletedOrRenamedUpdateOneLevelAboveElipsis, Instruccion?.Name))

        End If
    End Function

    ''' <summary>
    ''' Replaces the base repeated-instruction check: this node warns only when its procedure is
    ''' missing.
    ''' </summary>
    Public Overrides Iterator Function Avisos() As IEnumerable(Of Aviso)
        If Procedimiento Is Nothing Then
            Yield New Aviso(Literals.TheProcedureDoesNotExist)
        End If
    End Function
End Class
End Namespace
