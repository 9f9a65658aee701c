' Shows a project data source in the tree as a placeholder node until its database info has been
' read. Actualizar cancels any pending read and starts a new one. RefreshChildrenAsync shows a
' loading icon and reads the info on a background task. On success the node removes itself and
' inserts a NodoBaseDatos at the same index in its parent. On failure it stays, switches to an
' error icon and keeps the exception for the error command. NodoCarpetaBasesDatos cancels the
' shared token source before removing these nodes, so a late read drops its result.
Imports System.Threading
Imports System.Threading.Tasks
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace View
Friend Class NodeDataSource
    Inherits Nodo

    Public ReadOnly Property Project As Proyecto
    Public ReadOnly Property DataSource As IDataSource
    ''' <summary>
    ''' SetError sets this and each refresh clears it, so the error command can run only between a
    ''' failed read and the next refresh.
    ''' </summary>
    Public Property LoadError As Exception
    Public ReadOnly Property IsCurrentEnvironment As Boolean
    ''' <summary>
    ''' Actualizar replaces this source on every refresh, and RefreshChildrenAsync discards a read
    ''' whose token no longer matches it.
    ''' </summary>
    Friend CancelateRefreshDataBase As New CancellationTokenSource

#Region "Commands"

    Private ReadOnly PropertiesCommand As New Comando(ValmeZo.Language.Literals.Properties, Sub() PanelDatabaseProperties.ShowDialog(DataSource))
    Private ReadOnly ShowErrorCommand As New Comando(ValmeZo.Language.Literals._Error, Sub() ShowError(), Function() LoadError IsNot Nothing) With {.BindVisibility = True}

#End Region 'Commands

    ''' <param name="ds"> Origen de datos </param>
    ''' <param name="name"> Nombre que se mostrará en el árbol. </param>
    Public Sub New(p As Proyecto, ds As IDataSource, name As String, isCurrentEnvironment As Boolean)
        Me._Project = p
        Me._DataSource = ds

        Texto = name
        Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/data.png")
        Comandos = {PropertiesCommand, ActualizarCommand, ShowErrorCommand}
        ' No children come from this node; the tables and routines appear under the NodoBaseDatos
        ' that replaces it.
        ObtenedorHijos = Function() {}
        Me._IsCurrentEnvironment = isCurrentEnvironment
        AutoLeerHijos = isCurrentEnvironment
    End Sub

    Public Overrides Sub Actualizar()
        ' Cancelling the old source makes an in-flight read stop at its cancellation check instead
        ' of replacing this node.
        If Not CancelateRefreshDataBase.IsCancellationRequested Then
            CancelateRefreshDataBase.Cancel()
        End If
        ' The new source gives this read a token unlike any earlier one, which is what the token
        ' comparisons test.
        CancelateRefreshDataBase = New CancellationTokenSource()
        Me.RefreshChildrenAsync(CancelateRefreshDataBase.Token)
    End Sub

    Private Sub ShowError()
        PanelTexto.Show(Me.LoadError.FullStackTrace(), True)
    End Sub

    Private Sub SetError(ex As Exception)
        Me.LoadError = ex
        Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/error.png")
    End Sub

    Private Sub ShowLoadingNode()
        Icono = ImagenesAnimadas.LoadingAnimado
    End Sub

    ''' <summary>
    ''' Async Sub, so the caller does not wait; read failures are caught inside the task and passed
    ''' back through ex rather than thrown.
    ''' </summary>
    Private Async Sub RefreshChildrenAsync(token As CancellationToken)
        ' A call whose token was already replaced before it started does nothing.
        If CancelateRefreshDataBase.Token <> token Then
            Exit Sub
        End If
        Me.ShowLoadingNode()
        Me.LoadError = Nothing ' Al actualizar ocultamos el error (Si lo hubiera)
        Dim ds = Me.DataSource
        Dim ex As Exception = Nothing
        Dim info As DbInfo = Nothing
        If ds IsNot Nothing Then
            ' Any exception from the read is stored in ex and the task returns Nothing, so the
            ' await does not throw it.
            info = Await Task.Run(Function()
                                      Try
                                          System.Threading.Thread.Sleep(5000)
                                          Return ValmeZo.ExtensionesDeDataSource.GetCurrentDbInfo(ds)
                                      Catch ex0 As Exception
                                          ex = ex0
                                          Return Nothing
                                      End Try
                                  End Function)
        End If

        ' If a newer refresh replaced the source or this one was cancelled, the result is dropped
        ' and the newer read owns the icon.
        If CancelateRefreshDataBase.Token <> token Then
            Exit Sub
        End If
        If token.IsCancellationRequested Then
            Exit Sub
        End If

        ' With no data source, ex stays Nothing and info stays Nothing, so the node is still
        ' replaced, with info Nothing.
        If ex Is Nothing Then
            Dim padre = PadreReal()
            If padre Is Nothing Then Exit Sub
            ' The node may have been removed from its parent during the read; then the result has
            ' nowhere to go.
            If Not padre.Items.Contains(Me) Then Exit Sub
            ' The index is taken before removal so the new node lands in the same place, e.g.
            ' third item stays third.
            Dim idx = padre.Items.IndexOf(Me)

            Me.RemoveNode()
            padre.Items.Insert(idx, New NodoBaseDatos(Me.Project, info, Me.DataSource, Me.Texto, Me.IsCurrentEnvironment))
        Else
            Me.SetError(ex)
        End If
    End Sub

End Class
End Namespace
