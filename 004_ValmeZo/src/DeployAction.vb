' Abstract base for deploy steps run by the engine. Invoke skips fake actions. Otherwise it first
' checks the environment for this action and for every nested sub-action that is itself a
' DeployAction, and only then calls the subclass's InvokeDeploy. The descriptive members read the
' environment from the shared DeployContext, so all instances see the same deploy database and
' test results directory.
Imports Sydadex
Imports Sydadex.Sql
Public MustInherit Class DeployAction : Inherits EngineAction
    Protected Sub New()
        MyBase.New()
    End Sub

    Public NotOverridable Overrides Sub Invoke(engine As EngineContext)
        If Me.IsFake Then Exit Sub
        ' Validation must come before InvokeDeploy so that an unprepared environment throws before
        ' any deploy work starts.
        Me.CheckAllStatus(engine)
        Me.InvokeDeploy(engine)
    End Sub

    ''' <summary>
    ''' Checked is only set after a full pass. If CheckStatus throws, the flag stays False and the
    ''' next call runs the checks again.
    ''' </summary>
    Private Checked As Boolean = False
    Sub CheckAllStatus(engine As EngineContext)

        If Not Me.Checked Then
            Me.CheckStatus(engine)

            If Me.SubActions IsNot Nothing Then
                For Each accion In Me.SubActions()
                    ' Sub-actions that are not DeployAction come back as Nothing here, so the
                    ' null-conditional call skips them.
                    Dim d = accion.TryCast(Of DeployAction)
                    d?.CheckAllStatus(engine)
                Next
            End If
        End If
        Me.Checked = True
    End Sub
    ''' <summary>
    ''' Genera una excepción si está mal preparado el entorno
    ''' </summary>
    ''' <param name="engine"></param>
    ''' <remarks></remarks>
    Overridable Sub CheckStatus(engine As EngineContext)
        'Implementación por defecto: no genera excepción
    End Sub

    Protected MustOverride Sub InvokeDeploy(engine As EngineContext)

    Overridable Function ShortDescription() As String
        Return Me.GetType.ToString
    End Function

    Public NotOverridable Overrides Function ToString() As String
        If Me.IsFake Then
            Return $"{Me.ShortDescription} (FAKE)"
        Else
            Return Me.ShortDescription
        End If

    End Function
    ''' <summary>
    ''' Indica que es para tests
    ''' </summary>
    Overridable Function IsFake() As Boolean
        Return False
    End Function
    Public Function DeployEnvironment() As DeployEnvironment
        ' The environment is static context, not per-action state.
        Return DeployContext.Enviroment
    End Function


    Public ReadOnly Property DeployDatabase As IDataSource
        Get
            Return Me.DeployEnvironment.DeployDatabase
        End Get
    End Property

    Public ReadOnly Property TestResultsDirectory As System.IO.DirectoryInfo
        Get
            Return Me.DeployEnvironment.TestResultsDirectory

        End Get
    End Property

End Class
